''' <summary>
''' Dialog of the command HMap_GstEigentuemer: reads the parcel list (Grundstück → EZ) and the owner
''' list (EZ → Eigentümer), shows the parcels with their owners to choose from, and takes layer,
''' label block and its offset from the parcel number block.
''' File formats (text, ";"-separated, lines starting with "#" and a header line starting with "KG;"
''' are skipped):
'''   Grundstück → EZ:  KG;GSTNR;EZ;BA;NU      BA/NU = usage parts, "," between parts, each "code=text"
'''   EZ → Eigentümer:  KG;EZ;FAMNAME;VORNAME;TITELVOR;TITELNACH;GEBDATUM;PLZ;STRASSE
''' </summary>
Public Class F_Eigentuemer

    Private pGSTitems As New List(Of GSTitem)
    Private pEZitems As New List(Of EZitem)
    Private pClosedWithOK As Boolean = False

    Public Sub New()
        InitializeComponent()
        TXT_LayerName.Text = My.Settings.HMap_GstBeschriftung_LayerName
        TXT_BlockName.Text = My.Settings.HMap_GstBeschriftung_BlockName
        TXT_BlockPosRelative.Text = My.Settings.HMap_GstBeschriftung_BlockPosRelative
        CHK_BlockPosReassign.Checked = My.Settings.HMap_GstBeschriftung_BlockPosReassign
    End Sub

#Region "Properties"
    Public Property FileName_GstToEZ As String
        Get
            Return TXT_GstToEZ.Text.Trim
        End Get
        Set(value As String)
            TXT_GstToEZ.Text = value
        End Set
    End Property
    Public Property FileName_EzToEigentuemer As String
        Get
            Return TXT_EzToEigentuemer.Text.Trim
        End Get
        Set(value As String)
            TXT_EzToEigentuemer.Text = value
        End Set
    End Property
    Public ReadOnly Property LayerName As String
        Get
            Return TXT_LayerName.Text.Trim
        End Get
    End Property
    Public ReadOnly Property BlockName As String
        Get
            Return TXT_BlockName.Text.Trim
        End Get
    End Property
    Public ReadOnly Property BlockPosReassign As Boolean
        Get
            Return CHK_BlockPosReassign.Checked
        End Get
    End Property
    ''' <summary>Offset of the label from the parcel number block as typed, "dX,dY" or "dX;dY".</summary>
    Public ReadOnly Property BlockPosRelativeStr As String
        Get
            Return TXT_BlockPosRelative.Text.Trim
        End Get
    End Property
    ''' <summary>The offset as {dX, dY} (decimal point or comma inside "dX;dY"); missing values are 0.</summary>
    Public ReadOnly Property BlockPosRelative As Double()
        Get
            Dim ret As Double() = {0, 0}
            Dim s As String = BlockPosRelativeStr
            Dim parts As String() = If(s.Contains(";"), s.Split(";"c), s.Split(","c))
            For i As Integer = 0 To Math.Min(1, parts.Length - 1)
                ret(i) = Val(parts(i).Trim.Replace(",", "."))
            Next
            Return ret
        End Get
    End Property
    ''' <summary>Both files read and at least one parcel with an owner found, layer and block given.</summary>
    Public ReadOnly Property isOK As Boolean
        Get
            Return pGSTitems.Count > 0 AndAlso pEZitems.Count > 0 AndAlso LayerName <> "" AndAlso BlockName <> ""
        End Get
    End Property
    Public ReadOnly Property closedWithOK As Boolean
        Get
            Return pClosedWithOK
        End Get
    End Property
    ''' <summary>Owners, one item per owner and parcel of the owner's EZ.</summary>
    Public ReadOnly Property EZitems As List(Of EZitem)
        Get
            Return pEZitems
        End Get
    End Property
    ''' <summary>The parcels ticked in the list.</summary>
    Public Function getItemsToLabel() As List(Of GSTitem)
        Dim ret As New List(Of GSTitem)
        For Each nd As TreeNode In TREE_Items.Nodes
            If nd.Checked AndAlso TypeOf nd.Tag Is GSTitem Then ret.Add(CType(nd.Tag, GSTitem))
        Next
        Return ret
    End Function
#End Region

#Region "Handlers"
    Private Sub F_Eigentuemer_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If My.Computer.FileSystem.FileExists(FileName_GstToEZ) AndAlso My.Computer.FileSystem.FileExists(FileName_EzToEigentuemer) Then readFiles()
    End Sub

    Private Sub CMD_GstToEZ_Click(sender As Object, e As EventArgs) Handles CMD_GstToEZ.Click
        If FDLG_Open.ShowDialog(Me) = DialogResult.OK Then TXT_GstToEZ.Text = FDLG_Open.FileName
    End Sub

    Private Sub CMD_EzToEigentuemer_Click(sender As Object, e As EventArgs) Handles CMD_EzToEigentuemer.Click
        If FDLG_Open.ShowDialog(Me) = DialogResult.OK Then TXT_EzToEigentuemer.Text = FDLG_Open.FileName
    End Sub

    Private Sub CMD_Read_Click(sender As Object, e As EventArgs) Handles CMD_Read.Click
        readFiles()
    End Sub

    Private Sub CMD_OK_Click(sender As Object, e As EventArgs) Handles CMD_OK.Click
        If pGSTitems.Count = 0 Then readFiles()
        If Not isOK Then
            MsgBox("Dateien, Layer und Block angeben (Dateien mit Grundstücken und Eigentümern)", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' OK closes the dialog only here: a DialogResult of the button closes it (under Mono) before this handler runs.
        pClosedWithOK = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub TREE_Items_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TREE_Items.AfterCheck
        ' Owner nodes follow their parcel node.
        If e.Action <> TreeViewAction.Unknown Then
            For Each ch As TreeNode In e.Node.Nodes
                ch.Checked = e.Node.Checked
            Next
        End If
    End Sub
#End Region

#Region "Files"
    Private Shared Function readLines(ByVal FileName As String) As List(Of String())
        Dim ret As New List(Of String())
        For Each ln As String In IO.File.ReadAllLines(FileName, System.Text.Encoding.Default)
            Dim l As String = ln.Trim
            If l = "" OrElse l.StartsWith("#") OrElse l.ToUpper.StartsWith("KG;") Then Continue For
            ret.Add(l.Split(";"c).Select(Function(f) f.Trim.Trim(""""c)).ToArray)
        Next
        Return ret
    End Function

    Private Shared Function field(ByVal f As String(), ByVal i As Integer) As String
        Return If(i < f.Length, f(i), "")
    End Function

    Private Sub readFiles()
        pGSTitems.Clear() : pEZitems.Clear() : TREE_Items.Nodes.Clear()
        Try
            For Each f As String() In readLines(FileName_GstToEZ)
                If f.Length >= 3 Then pGSTitems.Add(New GSTitem(field(f, 0), field(f, 1), field(f, 2), field(f, 3), field(f, 4)))
            Next
            ' A parcel listed more than once (several EZ) is not unique; its labels are placed by hand.
            For Each g As GSTitem In pGSTitems
                g.isUnique = pGSTitems.Where(Function(x) x.FullIDStr = g.FullIDStr).Count = 1
            Next
            Dim lfd As New Dictionary(Of String, Integer)
            For Each f As String() In readLines(FileName_EzToEigentuemer)
                If f.Length < 3 Then Continue For
                Dim ezKg As String = field(f, 1) & "@" & field(f, 0)
                lfd(ezKg) = If(lfd.ContainsKey(ezKg), lfd(ezKg), 0) + 1
                For Each g As GSTitem In pGSTitems.Where(Function(x) x.EZKGFULL = ezKg)
                    pEZitems.Add(New EZitem(f, g.GstNrFull_LINZ, lfd(ezKg)))
                Next
            Next
        Catch ex As System.Exception
            MsgBox("Fehler beim Lesen der Dateien: " & ex.Message, MsgBoxStyle.Exclamation)
        End Try
        For Each g As GSTitem In pGSTitems
            Dim nd As TreeNode = TREE_Items.Nodes.Add("GST " & g.GstNrFull & "  KG " & g.KGNR & "  EZ " & g.EZ)
            nd.Tag = g
            For Each ez As EZitem In pEZitems.Where(Function(x) x.EZKGFULL = g.EZKGFULL AndAlso x.GstNrFull_LINZ = g.GstNrFull_LINZ).OrderBy(Function(x) x.NodeStr)
                nd.Nodes.Add(Trim(ez.ET_TitelVor & " " & ez.ET_VorName & " " & ez.ET_FamName & " " & ez.ET_TitelNach) & ", " & ez.ET_Plz & " " & ez.ET_Strasse)
            Next
            ' Parcels with owners are ticked.
            nd.Checked = nd.Nodes.Count > 0
            For Each ch As TreeNode In nd.Nodes
                ch.Checked = nd.Checked
            Next
        Next
    End Sub
#End Region

#Region "Items"
    ''' <summary>A parcel (Grundstück) of the parcel list.</summary>
    Public Class GSTitem
        Public KGNR As String
        Public GstNrFull As String
        Public EZ As String
        Public isUnique As Boolean = True
        Private pBA As String()
        Private pNU As String()

        Public Sub New(ByVal KG As String, ByVal GstNr As String, ByVal EZnr As String, ByVal BA As String, ByVal NU As String)
            KGNR = KG : GstNrFull = GstNr : EZ = EZnr
            pBA = If(BA = "", New String() {}, BA.Split(","c))
            pNU = If(NU = "", New String() {}, NU.Split(","c))
        End Sub

        ''' <summary>Parcel number in a comparable form: no blanks, no leading zeros ("0123/04" → "123/4").</summary>
        Public ReadOnly Property GstNrFull_LINZ As String
            Get
                Return String.Join("/", GstNrFull.Replace(" ", "").Split("/"c).Select(Function(p) If(p.TrimStart("0"c) = "", p, p.TrimStart("0"c))))
            End Get
        End Property
        ''' <summary>Key of the parcel number blocks in the drawing: "GNR/UNR@KG".</summary>
        Public ReadOnly Property FullIDStr As String
            Get
                Return GstNrFull_LINZ & "@" & KGNR
            End Get
        End Property
        Public ReadOnly Property EZKGFULL As String
            Get
                Return EZ & "@" & KGNR
            End Get
        End Property

        Private Shared Function codePart(ByVal entry As String, ByVal getText As Boolean) As String
            Dim i As Integer = entry.IndexOf("="c)
            If i < 0 Then Return If(getText, "", entry.Trim)
            Return If(getText, entry.Substring(i + 1).Trim, entry.Substring(0, i).Trim)
        End Function

        ''' <summary>
        ''' Usage of the parcel: (0) Benützungsart codes, (1) their texts, (2) Nutzung codes, (3) their
        ''' texts, each ", "-joined. Version 1 (before the Nutzung was kept) gives no Nutzung.
        ''' </summary>
        Public Function getBaNuCode(ByVal BaNuVersion As Integer) As String()
            Dim nu As String() = If(BaNuVersion >= 2, pNU, New String() {})
            Return {String.Join(", ", pBA.Select(Function(x) codePart(x, False))),
                    String.Join(", ", pBA.Select(Function(x) codePart(x, True))),
                    String.Join(", ", nu.Select(Function(x) codePart(x, False))),
                    String.Join(", ", nu.Select(Function(x) codePart(x, True)))}
        End Function

        ''' <summary>
        ''' One line per usage part, Benützungsart and Nutzung joined by PairSep, the lines joined by
        ''' LineSep: (0) codes, (1) texts.
        ''' </summary>
        Public Function getBaNuMixedCodes(ByVal BaNuVersion As Integer, ByVal PairSep As String, ByVal LineSep As String) As String()
            Dim codes As New List(Of String), texts As New List(Of String)
            For i As Integer = 0 To pBA.Length - 1
                Dim c As String = codePart(pBA(i), False), t As String = codePart(pBA(i), True)
                If BaNuVersion >= 2 AndAlso i < pNU.Length Then
                    c &= PairSep & codePart(pNU(i), False) : t &= PairSep & codePart(pNU(i), True)
                End If
                codes.Add(c) : texts.Add(t)
            Next
            Return {String.Join(LineSep, codes), String.Join(LineSep, texts)}
        End Function
    End Class

    ''' <summary>An owner of an EZ, for one parcel of that EZ.</summary>
    Public Class EZitem
        Public ET_KG2, EZ, ET_FamName, ET_VorName, ET_TitelVor, ET_TitelNach, ET_GebDatum, ET_Plz, ET_Strasse As String
        Public GstNrFull_LINZ As String
        ''' <summary>Sort key: EZ and the owner's place in the file.</summary>
        Public NodeStr As String

        Public Sub New(ByVal f As String(), ByVal GstNr As String, ByVal OwnerNo As Integer)
            ET_KG2 = field(f, 0) : EZ = field(f, 1) : ET_FamName = field(f, 2) : ET_VorName = field(f, 3)
            ET_TitelVor = field(f, 4) : ET_TitelNach = field(f, 5) : ET_GebDatum = field(f, 6)
            ET_Plz = field(f, 7) : ET_Strasse = field(f, 8)
            GstNrFull_LINZ = GstNr
            NodeStr = EZ & "#" & OwnerNo.ToString("000")
        End Sub

        Public ReadOnly Property EZKGFULL As String
            Get
                Return EZ & "@" & ET_KG2
            End Get
        End Property
    End Class
#End Region

End Class
