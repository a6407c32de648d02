' The start program: does AutoCAD's part for the plug-in and no more. It opens one document (empty, or the drawing
' named on the command line), loads TORTERIOHMap.dll from its own folder as AutoCAD loads a .NET plug-in
' (IExtensionApplication.Initialize, then every CommandMethod and LispFunction), and runs the command line: one command
' per line of standard input at the "Command:" prompt; prompts inside a command read the next lines.
' Its own commands: SAVEAS <file> (text DXF of the stand-in) and QUIT.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Internal

Public Module AcadHost

    ''' <summary>Usage: AcadHost.exe [drawing.dxf] [--plugin path.dll]</summary>
    <STAThread>
    Public Function Main(ByVal args As String()) As Integer
        Dim plugin As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TORTERIOHMap.dll")
        Dim drawing As String = Nothing
        Dim i As Integer = 0
        While i < args.Length
            If args(i) = "--plugin" AndAlso i + 1 < args.Length Then
                plugin = args(i + 1) : i += 1
            Else
                drawing = args(i)
            End If
            i += 1
        End While

        ' Windows exist (and their messages are pumped while the command line waits) only where there is a display.
        CommandLine.PumpMessages = Environment.OSVersion.Platform = PlatformID.Win32NT OrElse Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY"))
        CommandLine.EchoInput = Console.IsInputRedirected
        If CommandLine.PumpMessages Then System.Windows.Forms.Application.EnableVisualStyles()

        ' Civil 3D's own commands, as the vertical product loads them before any plug-in and before a drawing (its objects are read with it).
        Dim civil As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CivilStandIn.dll")
        If File.Exists(civil) Then CommandLine.LoadPlugin(Assembly.LoadFrom(civil))
        Try
            If String.IsNullOrEmpty(drawing) Then
                Application.DocumentManager.Add("")
            Else
                CommandLine.OpenDocument(drawing)
            End If
        Catch ex As Exception
            Console.WriteLine("Cannot open " & drawing & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("Drawing: " & Application.DocumentManager.MdiActiveDocument.Name)

        Dim reader As New Thread(AddressOf ReadInput) With {.IsBackground = True, .Name = "stdin"}
        reader.Start()

        Try
            CommandLine.LoadPlugin(Assembly.LoadFrom(plugin))
        Catch ex As Exception
            Console.WriteLine("Cannot load " & plugin & ": " & ex.Message)
        End Try
        CommandLine.Register("SAVEAS", AddressOf SaveAs)
        CommandLine.Register("QUIT", AddressOf CommandLine.Quit)

        CommandLine.Run()
        ' The end of the input shuts the host down as QUIT does.
        If Not CommandLine.QuitRequested Then CommandLine.Quit()
        Console.WriteLine()
        Return 0
    End Function

    Private Sub ReadInput()
        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Exit Do
            CommandLine.Feed(line)
        Loop
        CommandLine.EndInput()
    End Sub

    Private Sub SaveAs()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim name As String = CommandLine.ReadLine("File name: ")
        If String.IsNullOrWhiteSpace(name) Then Return
        name = name.Trim().Trim(""""c)
        doc.Database.SaveAs(name, DwgVersion.Current)
        Console.WriteLine("Saved " & Path.GetFullPath(name))
    End Sub

End Module
