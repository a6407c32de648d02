Imports System.ComponentModel

''' <summary>
''' Palette "Einstellungen": the program settings (symbol folders, template, config files, modules,
''' traffic-DB interface, mount/view scales) in a property grid; "Speichern" keeps them. Paths may
''' contain the placeholder &lt;TORTERIOAcadAppsPath&gt;. Its width gives the palette set width.
''' </summary>
Public Class UC_HMapConfig

    Public Sub New()
        InitializeComponent()
        ' The grid gets a fresh HMapSettings wrapper that holds no values of its own. Every
        ' property reads and writes My.Settings or the shared interface object directly, so edits
        ' in the grid take effect in memory at once, before Speichern is pressed.
        PG_Settings.SelectedObject = New HMapSettings
    End Sub

    Public Sub setOwnCombos(ByRef PalSet As Autodesk.AutoCAD.Windows.PaletteSet)
    End Sub

    Private Sub CMD_Save_Click(sender As Object, e As EventArgs) Handles CMD_Save.Click
        ' My.Settings and the interface XML are saved separately. An XML failure only adds a
        ' message and does not undo the My.Settings save that already happened.
        My.Settings.Save()
        HMapSettings_VerkehrDBInterface.SharedRef.Save()
    End Sub

    Private Sub CMD_Reload_Click(sender As Object, e As EventArgs) Handles CMD_Reload.Click
        ' Reload drops unsaved grid edits to My.Settings. If the XML file does not exist, Load
        ' below returns early, so unsaved edits to the interface values stay in memory.
        My.Settings.Reload()
        HMapSettings_VerkehrDBInterface.SharedRef.Load()
        ' The grid redraws from the reloaded values, because both stores changed underneath it.
        PG_Settings.Refresh()
    End Sub

    ''' <summary>
    ''' Disposes the control. It must not be used afterwards.
    ''' </summary>
    Public Sub myFinalize()
        MyBase.Dispose()
    End Sub

    ''' <summary>The settings shown in the grid (read and written straight through My.Settings).</summary>
    Public Class HMapSettings
        ''' <summary>
        ''' The leading digits make the grid's alphabetical category sort show the groups in the
        ''' order 1 to 5.
        ''' </summary>
        Private Const catPath As String = "1 Pfade"
        Private Const catSymb As String = "2 Symbole"
        Private Const catConf As String = "3 Konfigurationsdateien"
        Private Const catMod As String = "4 Module (wirken beim nächsten Start)"
        Private Const catVerk As String = "5 Verkehr"

        ''' <summary>
        ''' The editor attribute gives the grid row a browse button that opens a folder dialog. The
        ''' file-path rows below use FileNameEditor to get a file dialog instead.
        ''' </summary>
        <Category(catPath), DisplayName("Programmdaten (Apps-Pfad)"), Description("Wurzel der Programmdaten (<TORTERIOAcadAppsPath>): HMapNET\HMapCodeLists, HMapNET\HMapDrawFunctions, Symbols …"),
         Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(Drawing.Design.UITypeEditor))>
        Public Property TORTERIOAcadAppsPath As String
            Get
                Return My.Settings.TORTERIOAcadAppsPath
            End Get
            Set(value As String)
                My.Settings.TORTERIOAcadAppsPath = value
            End Set
        End Property
        <Category(catPath), DisplayName("Vorlage (DWG)"), Description("Vorlagezeichnung für Blöcke, Layer und Stile"),
         Editor(GetType(System.Windows.Forms.Design.FileNameEditor), GetType(Drawing.Design.UITypeEditor))>
        Public Property HMapTemplateFile As String
            Get
                Return My.Settings.HMapTemplateFile
            End Get
            Set(value As String)
                My.Settings.HMapTemplateFile = value
            End Set
        End Property

        <Category(catSymb), DisplayName("Symbolverzeichnis"), Description("Symbol-DWGs mit .cfg (Unterverzeichnisse = Gruppen)"),
         Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(Drawing.Design.UITypeEditor))>
        Public Property HMapSymbolDir As String
            Get
                Return My.Settings.HMapSymbolDir
            End Get
            Set(value As String)
                My.Settings.HMapSymbolDir = value
            End Set
        End Property
        <Category(catSymb), DisplayName("Symbolverzeichnis (bevorzugt)"), Description("Symbole hier gehen denen des Symbolverzeichnisses vor"),
         Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(Drawing.Design.UITypeEditor))>
        Public Property HMapSymbolDirPreferred As String
            Get
                Return My.Settings.HMapSymbolDirPreferred
            End Get
            Set(value As String)
                My.Settings.HMapSymbolDirPreferred = value
            End Set
        End Property

        <Category(catConf), DisplayName("Automatisch drehen"), Description("Regeldatei für das automatische Drehen der Symbole"),
         Editor(GetType(System.Windows.Forms.Design.FileNameEditor), GetType(Drawing.Design.UITypeEditor))>
        Public Property HMapConfigFile_AutoRotate As String
            Get
                Return My.Settings.HMapConfigFile_AutoRotate
            End Get
            Set(value As String)
                My.Settings.HMapConfigFile_AutoRotate = value
            End Set
        End Property
        <Category(catConf), DisplayName("Symbole zur Ansicht drehen"), Description("Regeldatei (NAME;ROTTYPE;WINKEL) für HMapBlRotToVIEW/UCS/WCS"),
         Editor(GetType(System.Windows.Forms.Design.FileNameEditor), GetType(Drawing.Design.UITypeEditor))>
        Public Property HMapConfigFile_SymbViewRotate As String
            Get
                Return My.Settings.HMapConfigFile_SymbViewRotate
            End Get
            Set(value As String)
                My.Settings.HMapConfigFile_SymbViewRotate = value
            End Set
        End Property
        <Category(catConf), DisplayName("Text lesbar"), Description("Konfiguration für 'Texte lesbar drehen'"),
         Editor(GetType(System.Windows.Forms.Design.FileNameEditor), GetType(Drawing.Design.UITypeEditor))>
        Public Property HMapConfigFile_Textlesbar As String
            Get
                Return My.Settings.HMapConfigFile_Textlesbar
            End Get
            Set(value As String)
                My.Settings.HMapConfigFile_Textlesbar = value
            End Set
        End Property

        <Category(catMod), DisplayName("Autograf"), Description("Autograf-Palette und Produktname 'Autograf'")>
        Public Property ModuleUse_Autograf As Boolean
            Get
                Return My.Settings.ModuleUse_Autograf
            End Get
            Set(value As Boolean)
                My.Settings.ModuleUse_Autograf = value
            End Set
        End Property
        <Category(catMod), DisplayName("Valis"), Description("Valis-Palette (Datenbank)")>
        Public Property ModuleUse_Valis As Boolean
            Get
                Return My.Settings.ModuleUse_Valis
            End Get
            Set(value As Boolean)
                My.Settings.ModuleUse_Valis = value
            End Set
        End Property
        <Category(catMod), DisplayName("Querprofil-Ansichten"), Description("Bereich Querprofil-Ansichten der HMap-Palette")>
        Public Property HMapCrossSectionView_Enabled As Boolean
            Get
                Return My.Settings.HMapCrossSectionView_Enabled
            End Get
            Set(value As Boolean)
                My.Settings.HMapCrossSectionView_Enabled = value
            End Set
        End Property

        <Category(catVerk), DisplayName("Programmversion"), Description("1 = Verkehrs-DB-Schnittstelle (Version 1), 2 = Verkehrsobjekte Version 2")>
        Public Property HMapVerk_UseProgVersion As Integer
            Get
                Return My.Settings.HMapVerk_UseProgVersion
            End Get
            Set(value As Integer)
                ' Only 1 and 2 are stored. Any other value, for example 3, is dropped without a
                ' message, and the grid shows the previous version again.
                If value = 1 OrElse value = 2 Then My.Settings.HMapVerk_UseProgVersion = value
            End Set
        End Property
        <Category(catVerk), DisplayName("Symbolgröße aus Maßstab"), Description("Verkehrssymbole mit dem Zeichnungsmaßstab skalieren (sonst Skalierung Befestigung/Betrachtung)")>
        Public Property HMapVerk_VZScaleFromMassstab As Boolean
            Get
                Return My.Settings.HMapVerk_VZScaleFromMassstab
            End Get
            Set(value As Boolean)
                My.Settings.HMapVerk_VZScaleFromMassstab = value
            End Set
        End Property
        <Category(catVerk), DisplayName("Segmentabstand Umgrenzung"), Description("Segmentabstand für Bögen der Umgrenzungen")>
        Public Property HMapVerk_BoundarySegDist As Double
            Get
                Return My.Settings.HMapVerk_BoundarySegDist
            End Get
            Set(value As Double)
                ' A zero or negative distance is ignored, so the stored segment distance only
                ' changes to positive values.
                If value > 0 Then My.Settings.HMapVerk_BoundarySegDist = value
            End Set
        End Property
        ''' <summary>
        ''' ExpandableObjectConverter lets the grid expand this row and edit IsInstalled, ScaleBef
        ''' and ScaleBetr in place. The collapsed row shows the text from ToString.
        ''' </summary>
        <Category(catVerk), DisplayName("Verkehrs-DB-Schnittstelle"), Description("Installation und Skalierung der Verkehrs-DB-Schnittstelle"),
         TypeConverter(GetType(ExpandableObjectConverter))>
        Public ReadOnly Property VerkehrDBInterface As HMapSettings_VerkehrDBInterface
            Get
                ' The same shared object that CMD_Save_Click and CMD_Reload_Click save and reload,
                ' so edits here reach the XML file only through Speichern.
                Return HMapSettings_VerkehrDBInterface.SharedRef
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Settings of the traffic-DB interface: whether it is installed and the scale factors of the
    ''' mount (Befestigung) and view (Betrachtung) symbols. One shared instance, kept as XML in the
    ''' user's application data (TORTERIO\HMap\HMapSettings_VerkehrDBInterface.xml).
    ''' </summary>
    Public Class HMapSettings_VerkehrDBInterface
        ''' <summary>
        ''' Created and loaded on the first access to SharedRef. Every later access returns this
        ''' same object, so the grid and all other callers see the same values.
        ''' </summary>
        Private Shared pSharedRef As HMapSettings_VerkehrDBInterface = Nothing

        Private pIsInstalled As Boolean = False
        Private pScaleBef As Double = 1.0
        Private pScaleBetr As Double = 1.0

        Public Shared ReadOnly Property SharedRef As HMapSettings_VerkehrDBInterface
            Get
                ' The file is read only this once. After that, values change only through the
                ' setters or an explicit Load, as the Reload button does.
                If pSharedRef Is Nothing Then
                    pSharedRef = New HMapSettings_VerkehrDBInterface
                    pSharedRef.Load()
                End If
                Return pSharedRef
            End Get
        End Property

        ''' <summary>True when the traffic-DB interface (version 1) is installed for this user.</summary>
        Public Shared Function HMapVerkDB_IsInstalled() As Boolean
            Return SharedRef.IsInstalled
        End Function

        <DisplayName("installiert"), Description("Verkehrs-DB-Schnittstelle (Version 1) ist installiert")>
        Public Property IsInstalled As Boolean
            Get
                Return pIsInstalled
            End Get
            Set(value As Boolean)
                pIsInstalled = value
            End Set
        End Property
        <DisplayName("Skalierung Befestigung"), Description("Faktor der Befestigungssymbole (× Maßstab/1000)")>
        Public Property ScaleBef As Double
            Get
                Return pScaleBef
            End Get
            Set(value As Double)
                ' Non-positive factors are ignored, so setting 0 or -1 keeps the previous factor.
                If value > 0 Then pScaleBef = value
            End Set
        End Property
        <DisplayName("Skalierung Betrachtung"), Description("Faktor der Betrachtungssymbole (× Maßstab/1000)")>
        Public Property ScaleBetr As Double
            Get
                Return pScaleBetr
            End Get
            Set(value As Double)
                If value > 0 Then pScaleBetr = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' Numbers use the current culture. For example, defaults give "nicht installiert; 1 /
            ' 1", and under a German culture a factor of 1.5 shows as "1,5".
            Return If(pIsInstalled, "installiert", "nicht installiert") & "; " & pScaleBef.ToString & " / " & pScaleBetr.ToString
        End Function

        Private Shared ReadOnly Property FileName As String
            Get
                ' The per-user roaming ApplicationData folder. The file goes into its
                ' TORTERIO\HMap subfolder, which Save creates if needed.
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TORTERIO", "HMap", "HMapSettings_VerkehrDBInterface.xml")
            End Get
        End Property

        ''' <summary>Reads the stored values; without a file the defaults (not installed, 1, 1) stay.</summary>
        Friend Sub Load()
            Try
                If Not IO.File.Exists(FileName) Then Exit Sub
                ' Any XML parse error jumps to the Catch. The fields keep the values they had
                ' before, because nothing is assigned before this load succeeds.
                Dim x As XElement = XElement.Load(FileName)
                ' A missing element falls back to the default text. CBool accepts the
                ' "True"/"False" text that Boolean.ToString writes in Save. Other text such as
                ' "yes" throws, and the fields after it are then not read.
                pIsInstalled = CBool(If(x.Element("IsInstalled")?.Value, "False"))
                ' Val always reads a period as the decimal point, matching the invariant-culture
                ' text Save writes. For example, "1.5" gives 1.5. Val stops at the first character
                ' it cannot read and returns 0 for text with no leading number.
                pScaleBef = Val(If(x.Element("ScaleBef")?.Value, "1"))
                pScaleBetr = Val(If(x.Element("ScaleBetr")?.Value, "1"))
            Catch ex As System.Exception
                ' Failures are reported as a message rather than thrown. That way SharedRef and
                ' the Reload button still work when the file is damaged.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Einstellungen der Verkehrs-DB-Schnittstelle nicht lesbar: " & FileName, ex)
            End Try
        End Sub

        Friend Sub Save()
            Try
                ' CreateDirectory does nothing when the folders already exist. It creates any
                ' missing TORTERIO and HMap folders, because XElement.Save does not create them.
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileName))
                ' The invariant culture always writes a period, for example "1.5" and never "1,5",
                ' so that Val in Load reads the value back the same way on any machine.
                Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                ' The whole file is rewritten each time with exactly these three elements. Any
                ' other elements from an earlier file are lost.
                Call New XElement("HMapSettings_VerkehrDBInterface",
                                  New XElement("IsInstalled", pIsInstalled.ToString),
                                  New XElement("ScaleBef", pScaleBef.ToString(inv)),
                                  New XElement("ScaleBetr", pScaleBetr.ToString(inv))).Save(FileName)
            Catch ex As System.Exception
                ' Save errors, for example a read-only folder, are reported and not thrown, so
                ' CMD_Save_Click finishes normally.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Einstellungen der Verkehrs-DB-Schnittstelle nicht gespeichert: " & FileName, ex)
            End Try
        End Sub
    End Class

End Class
