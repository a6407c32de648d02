Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Internal

''' <summary>
''' Drives the plug-in as the host program does: the plug-in is loaded once (Initialize with its licence
''' check, then its commands); a test opens a drawing, types commands and answers at the command line,
''' and reads the result in the drawing or in what the command line printed.
''' </summary>
Public Module TestHost

    Public ReadOnly OutDir As String = Path.GetDirectoryName(GetType(TestHost).Assembly.Location)
    Public ReadOnly DataDir As String = Path.Combine(OutDir, "TestData")
    Private s_loadOutput As String

    ''' <summary>The settings (user.config) of this run are kept in a new folder of its own next to the dll: test runs at
    ''' the same time (other copies) or earlier runs would otherwise write, reload or break the same file.</summary>
    Sub New()
        Dim dir As String = Path.Combine(OutDir, "UserSettings")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", dir)
    End Sub

    ''' <summary>What the host printed while loading the plug-in.</summary>
    Public ReadOnly Property LoadOutput As String
        Get
            EnsureLoaded()
            Return s_loadOutput
        End Get
    End Property

    ''' <summary>The plug-in's settings (My.Settings), by name.</summary>
    Public Property Setting(ByVal name As String) As Object
        Get
            Return Settings()(name)
        End Get
        Set(value As Object)
            Settings()(name) = value
        End Set
    End Property

    Private Function Settings() As System.Configuration.ApplicationSettingsBase
        Dim t As Type = GetType(TORTERIO.HMap.AppGlobal).Assembly.GetType("TORTERIO.HMap.My.MySettings")
        Return CType(t.GetProperty("Default").GetValue(Nothing), System.Configuration.ApplicationSettingsBase)
    End Function

    Private ReadOnly s_dialogsSeen As New Dictionary(Of System.Windows.Forms.Form, Date)
    Private s_watchdog As System.Windows.Forms.Timer

    ''' <summary>
    ''' A modal dialog that is still open after a few seconds (no test answers it) is closed and its text printed,
    ''' so that the test fails on its output instead of waiting for a click.
    ''' </summary>
    Private Sub CloseForgottenDialogs()
        For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
            If Not f.Modal Then Continue For
            If Not s_dialogsSeen.ContainsKey(f) Then s_dialogsSeen(f) = Date.Now : Continue For
            If (Date.Now - s_dialogsSeen(f)).TotalSeconds < 4 Then Continue For
            Console.WriteLine("[Dialog] " & f.Text & " " & MessageText(f))
            s_dialogsSeen.Remove(f)
            f.Close()
        Next
    End Sub

    ''' <summary>The text of a message box ("" for other dialogs).</summary>
    Public Function MessageText(ByVal f As System.Windows.Forms.Form) As String
        Dim msg = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(msg Is Nothing, "", CStr(msg.GetValue(f)))
    End Function

    Private Sub EnsureLoaded()
        If s_loadOutput IsNot Nothing Then Return
        s_watchdog = New System.Windows.Forms.Timer With {.Interval = 500}
        AddHandler s_watchdog.Tick, Sub() CloseForgottenDialogs()
        s_watchdog.Start()
        ' Every setting to its default (user.config of earlier runs may hold other values).
        Dim st = Settings()
        For Each p As System.Configuration.SettingsProperty In st.Properties
            st(p.Name) = New System.Configuration.SettingsPropertyValue(p).PropertyValue
        Next
        Setting("TORTERIOAcadAppsPath") = OutDir & "/"
        If Application.DocumentManager.MdiActiveDocument Is Nothing Then Application.DocumentManager.Add("")
        s_loadOutput = Capture(Sub()
                                   CommandLine.LoadPlugin(GetType(Autodesk.Civil.ApplicationServices.CivilCommands).Assembly)
                                   CommandLine.LoadPlugin(GetType(TORTERIO.HMap.AppGlobal).Assembly)
                               End Sub)
    End Sub

    ''' <summary>Opens a drawing of TestData (or an empty one) as the active document.</summary>
    Public Function Open(Optional ByVal drawing As String = Nothing) As Document
        EnsureLoaded()
        If drawing Is Nothing Then Return Application.DocumentManager.Add("")
        Return CommandLine.OpenDocument(Path.Combine(DataDir, drawing))
    End Function

    ''' <summary>Types the lines (commands and the answers to their prompts) and returns what was printed.</summary>
    Public Function Type(ParamArray lines As String()) As String
        EnsureLoaded()
        Return Answer(Nothing, lines)
    End Function

    ''' <summary>Puts the answers on the command line, does the action (a click, a drop; with clickFirst before the
    ''' answers are put) and runs the command loop (unless run is False); returns what was printed.</summary>
    Public Function Answer(ByVal action As Action, ByVal answers As String(), Optional ByVal clickFirst As Boolean = False, Optional ByVal run As Boolean = True) As String
        Return Capture(Sub()
                           CommandLine.ClearInput()
                           If clickFirst Then action()
                           For Each l As String In answers
                               CommandLine.Feed(l)
                           Next
                           CommandLine.EndInput()
                           If Not clickFirst AndAlso action IsNot Nothing Then action()
                           If run Then CommandLine.Run()
                           CommandLine.ClearInput()
                       End Sub)
    End Function

    ''' <summary>Answer with HMapCommand (refused without a licence) running the routine as after a good check, with the
    ''' flags of its CommandMethod; the command is put back afterwards.</summary>
    Public Function Licensed(ByVal click As Action, ByVal answers As String(), Optional ByVal clickFirst As Boolean = False) As String
        Dim commands = CType(GetType(CommandLine).GetField("s_commands", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), System.Collections.IDictionary)
        Dim own As Object = commands("HMapCommand")
        Dim good As Object = own.GetType().GetMethod("MemberwiseClone", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(own, Nothing)
        good.GetType().GetField("Action").SetValue(good, New Action(Sub() TORTERIO.HMap.AppGlobal.HMapCommandStartFromCommandLine()))
        commands("HMapCommand") = good
        Try
            Return Answer(click, answers, clickFirst)
        Finally
            commands("HMapCommand") = own
        End Try
    End Function

    Private Function Capture(ByVal action As Action) As String
        Dim old As TextWriter = Console.Out
        Dim sw As New StringWriter
        Console.SetOut(sw)
        Try
            action()
        Finally
            Console.SetOut(old)
        End Try
        Return sw.ToString()
    End Function

    ''' <summary>Block references of model space with their attributes (tag → text).</summary>
    Public Function BlockAttributes(ByVal doc As Document) As List(Of Dictionary(Of String, String))
        Dim result As New List(Of Dictionary(Of String, String))
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(doc.Database), OpenMode.ForRead), BlockTableRecord)
            For Each id As ObjectId In ms
                Dim br As BlockReference = TryCast(tr.GetObject(id, OpenMode.ForRead), BlockReference)
                If br Is Nothing Then Continue For
                Dim atts As New Dictionary(Of String, String)
                For Each attId As ObjectId In br.AttributeCollection
                    Dim att As AttributeReference = CType(tr.GetObject(attId, OpenMode.ForRead), AttributeReference)
                    atts(att.Tag) = att.TextString
                Next
                result.Add(atts)
            Next
        End Using
        Return result
    End Function

End Module
