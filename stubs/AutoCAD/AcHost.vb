' Host side of the AutoCAD stand-in (not AutoCAD API): the command line that the host program (stubs/Host) and the tests
' drive: an input queue, the registered commands and LISP functions, and running a command by name.
Imports System.Reflection
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.Internal

    Public NotInheritable Class CommandLine

        Private Sub New()
        End Sub

        Private Class Entry
            Public Method As MethodInfo
            Public Flags As CommandFlags
            Public Action As Action
        End Class

        Private Shared ReadOnly s_lock As New Object
        Private Shared ReadOnly s_queue As New LinkedList(Of String)
        ' Lines before the user's (sent by the program, or the rest of a line after its first word); shown when read.
        Private Shared ReadOnly s_front As New List(Of String)
        Private Shared s_ended As Boolean
        Private Shared ReadOnly s_signal As New AutoResetEvent(False)
        Private Shared ReadOnly s_commands As New Dictionary(Of String, Entry)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly s_lisp As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly s_instances As New Dictionary(Of Type, Object)
        Private Shared ReadOnly s_apps As New List(Of IExtensionApplication)

        ''' <summary>Pump window messages (Application.DoEvents) while waiting for input; set by a host with a display.</summary>
        Public Shared Property PumpMessages As Boolean

        ''' <summary>Echo each line read (for input that comes from a file or pipe, so the transcript shows it).</summary>
        Public Shared Property EchoInput As Boolean

        ''' <summary>Set by QUIT: the command loop ends.</summary>
        Public Shared Property QuitRequested As Boolean

        ''' <summary>Flags of the running command (Modal when none runs).</summary>
        Friend Shared ReadOnly Property CurrentFlags As CommandFlags
            Get
                Return s_currentFlags
            End Get
        End Property
        Private Shared s_currentFlags As CommandFlags

#Region "Input queue"

        ''' <summary>Adds a line typed by the user (thread-safe; the reader thread calls it).</summary>
        Public Shared Sub Feed(ByVal line As String)
            SyncLock s_lock
                s_queue.AddLast(line)
            End SyncLock
            s_signal.Set()
        End Sub

        ''' <summary>No more lines will come: a prompt that finds the queue empty is cancelled, the command loop ends.</summary>
        Public Shared Sub EndInput()
            SyncLock s_lock
                s_ended = True
            End SyncLock
            s_signal.Set()
        End Sub

        ''' <summary>Drops every waiting line and accepts new ones again (after EndInput).</summary>
        Public Shared Sub ClearInput()
            SyncLock s_lock
                s_queue.Clear() : s_front.Clear() : s_ended = False
            End SyncLock
        End Sub

        ''' <summary>Queues text before the user's lines, after text queued earlier (SendStringToExecute); CR/LF end lines,
        ''' as Enter does.</summary>
        Public Shared Sub FeedFront(ByVal text As String)
            AddFront(text, False)
        End Sub

        ''' <summary>Puts text at the very front: it answers the next prompt (the rest of a typed line, Command's input).</summary>
        Friend Shared Sub PushFront(ByVal text As String)
            AddFront(text, True)
        End Sub

        Private Shared Sub AddFront(ByVal text As String, ByVal atStart As Boolean)
            Dim lines As String() = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf)
            Dim count As Integer = If(lines.Length > 1 AndAlso lines(lines.Length - 1) = "", lines.Length - 1, lines.Length)
            SyncLock s_lock
                s_front.InsertRange(If(atStart, 0, s_front.Count), lines.Take(count))
            End SyncLock
            s_signal.Set()
        End Sub

        Private Shared s_atLineStart As Boolean = True

        ''' <summary>Prints on the command line. As on AutoCAD's, a text that starts with a line feed starts a new line only
        ''' when the current one is not empty.</summary>
        Public Shared Sub Write(ByVal text As String)
            If String.IsNullOrEmpty(text) Then Return
            text = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            If s_atLineStart AndAlso text.StartsWith(vbLf) Then text = text.Substring(1)
            If text = "" Then Return
            Console.Write(text)
            s_atLineStart = text.EndsWith(vbLf)
        End Sub

        ''' <summary>Prints the prompt and waits for the next line (pumping window messages meanwhile); Nothing when the
        ''' input has ended. Unless the whole line is asked for, a space ends the answer as Enter does on AutoCAD's command
        ''' line, and the rest of the line answers the next prompt (a LISP call "(…)" is always one answer).</summary>
        Public Shared Function ReadLine(ByVal prompt As String, Optional ByVal wholeLine As Boolean = True) As String
            If Not String.IsNullOrEmpty(prompt) Then
                If Not s_atLineStart AndAlso Not prompt.StartsWith(vbLf) AndAlso Not prompt.StartsWith(vbCr) Then prompt = vbLf & prompt
                Write(prompt)
            End If
            Do
                Dim line As String = Nothing, ended As Boolean, sent As Boolean
                SyncLock s_lock
                    If s_front.Count > 0 Then
                        line = s_front(0) : s_front.RemoveAt(0) : sent = True
                    ElseIf s_queue.Count > 0 Then
                        line = s_queue.First.Value : s_queue.RemoveFirst()
                    End If
                    ended = s_ended
                End SyncLock
                If line IsNot Nothing Then
                    Dim t As String = line.Trim()
                    Dim sp As Integer = t.IndexOfAny(New Char() {" "c, ControlChars.Tab})
                    If Not wholeLine AndAlso sp >= 0 AndAlso Not t.StartsWith("(") Then
                        PushFront(t.Substring(sp + 1).Trim())
                        line = t.Substring(0, sp)
                    End If
                    ' What the program sent was never typed, so it is always shown; typed lines only when they come from a
                    ' file or pipe.
                    If EchoInput OrElse sent Then Console.WriteLine(line)
                    s_atLineStart = True
                    Return line
                End If
                If ended Then
                    If EchoInput Then Console.WriteLine()
                    s_atLineStart = True
                    Return Nothing
                End If
                If PumpMessages Then
                    System.Windows.Forms.Application.DoEvents()
                    s_signal.WaitOne(20)
                Else
                    s_signal.WaitOne(200)
                End If
            Loop
        End Function

        ''' <summary>Reads a line for a prompt: a transparent command typed as 'NAME runs first and the prompt reads on.</summary>
        Friend Shared Function ReadPromptLine(ByVal prompt As String, ByVal wholeLine As Boolean) As String
            Do
                Dim line As String = ReadLine(prompt, wholeLine)
                If line Is Nothing Then Return Nothing
                Dim t As String = line.Trim()
                If t.StartsWith("'") Then
                    Dim sp As Integer = t.IndexOfAny(New Char() {" "c, ControlChars.Tab})
                    Dim name As String = StripPrefix(If(sp < 0, t, t.Substring(0, sp)))
                    Dim e As Entry = Nothing
                    If s_commands.TryGetValue(name, e) AndAlso (e.Flags And CommandFlags.Transparent) <> 0 Then
                        If sp >= 0 Then PushFront(t.Substring(sp + 1).Trim())
                        Invoke(name, e, True)
                        Continue Do
                    End If
                End If
                Return line
            Loop
        End Function

#End Region

#Region "Commands"

        Private Shared Function StripPrefix(ByVal name As String) As String
            Return name.TrimStart("_"c, "."c, "'"c)
        End Function

        ''' <summary>Registers a command of the host itself.</summary>
        Public Shared Sub Register(ByVal name As String, ByVal action As Action)
            s_commands(name) = New Entry With {.Action = action}
        End Sub

        Public Shared Function IsCommand(ByVal name As String) As Boolean
            Return s_commands.ContainsKey(StripPrefix(name))
        End Function

        ''' <summary>Loads a plug-in as AutoCAD does: each IExtensionApplication is created and initialized (a failure is
        ''' printed and loading goes on), then every CommandMethod and LispFunction is registered.</summary>
        Public Shared Sub LoadPlugin(ByVal asm As Assembly)
            Dim types As Type()
            Try
                types = asm.GetTypes()
            Catch ex As ReflectionTypeLoadException
                types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
            For Each t As Type In types
                If t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(IExtensionApplication).IsAssignableFrom(t) Then
                    Try
                        Dim app As IExtensionApplication = CType(Activator.CreateInstance(t), IExtensionApplication)
                        s_apps.Add(app)
                        app.Initialize()
                    Catch ex As System.Exception
                        Write(vbLf & "Initialize of " & t.FullName & " failed: " & Unwrap(ex).Message & vbLf)
                    End Try
                End If
            Next
            For Each t As Type In types
                For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                    For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        s_commands(a.GlobalName) = New Entry With {.Method = m, .Flags = a.Flags}
                    Next
                    For Each a As LispFunctionAttribute In m.GetCustomAttributes(GetType(LispFunctionAttribute), False)
                        s_lisp(a.GlobalName) = m
                    Next
                Next
            Next
        End Sub

        ''' <summary>Calls Terminate of every loaded IExtensionApplication (host shutdown); failures are printed.</summary>
        Public Shared Sub TerminatePlugins()
            For Each app As IExtensionApplication In s_apps
                Try
                    app.Terminate()
                Catch ex As System.Exception
                    Write(vbLf & "Terminate of " & app.GetType().FullName & " failed: " & ex.Message & vbLf)
                End Try
            Next
            s_apps.Clear()
        End Sub

        ''' <summary>Runs one command line: "(name args…)" calls a LISP function, otherwise the first word names a command
        ''' (leading _ . ' ignored) and the rest of the line is its first input. An empty line does nothing.</summary>
        Public Shared Sub Execute(ByVal line As String)
            Dim t As String = If(line, "").Trim()
            If t = "" Then Return
            If t.StartsWith("(") Then
                CallLisp(t)
                Return
            End If
            Dim sp As Integer = t.IndexOfAny(New Char() {" "c, ControlChars.Tab})
            Dim name As String = StripPrefix(If(sp < 0, t, t.Substring(0, sp)))
            Dim e As Entry = Nothing
            If Not s_commands.TryGetValue(name, e) Then
                Write(vbLf & "Unknown command """ & name.ToUpperInvariant() & """." & vbLf)
                Return
            End If
            If sp >= 0 Then PushFront(t.Substring(sp + 1).Trim())
            Invoke(name, e, False)
        End Sub

        Private Shared Sub Invoke(ByVal name As String, ByVal e As Entry, ByVal transparent As Boolean)
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim globalName As String = name.ToUpperInvariant()
            Dim oldFlags As CommandFlags = s_currentFlags
            If Not transparent Then s_currentFlags = e.Flags
            If doc IsNot Nothing AndAlso Not transparent Then doc.OnCommandWillStart(globalName)
            Try
                If e.Action IsNot Nothing Then
                    e.Action()
                Else
                    e.Method.Invoke(Target(e.Method), Nothing)
                End If
            Catch ex As System.Exception
                Write(vbLf & "Command " & globalName & " failed: " & Unwrap(ex).GetType().Name & ": " & Unwrap(ex).Message & vbLf)
            Finally
                s_currentFlags = oldFlags
                If doc IsNot Nothing AndAlso Not transparent Then
                    doc.OnCommandEnded(globalName)
                    doc.Editor.EndForeignCommand()
                    doc.Editor.OnEnteringQuiescentState()
                End If
            End Try
        End Sub

        ''' <summary>"(Name)": the plug-in's LISP functions take no arguments (they get Nothing); the result is printed.</summary>
        Private Shared Sub CallLisp(ByVal text As String)
            Dim name As String = text.Trim().TrimStart("("c).Trim().Split(" "c, ControlChars.Tab, ")"c)(0)
            If name = "" Then Return
            Dim fn As MethodInfo = Nothing
            If Not s_lisp.TryGetValue(name, fn) Then
                Write(vbLf & "; error: no function definition: " & name.ToUpperInvariant() & vbLf)
                Return
            End If
            Try
                Dim result As Object = fn.Invoke(Target(fn), If(fn.GetParameters().Length = 0, Nothing, New Object() {Nothing}))
                Write(vbLf & LispText(result) & vbLf)
            Catch ex As System.Exception
                Write(vbLf & "; error: " & Unwrap(ex).Message & vbLf)
            End Try
        End Sub

        ''' <summary>Object an instance method runs on: one per class, as AutoCAD keeps one per document.</summary>
        Private Shared Function Target(ByVal m As MethodInfo) As Object
            If m.IsStatic Then Return Nothing
            Dim o As Object = Nothing
            If Not s_instances.TryGetValue(m.DeclaringType, o) Then
                o = Activator.CreateInstance(m.DeclaringType, True)
                s_instances(m.DeclaringType) = o
            End If
            Return o
        End Function

        Private Shared Function Unwrap(ByVal ex As System.Exception) As System.Exception
            Return If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
        End Function

        Private Shared Function LispText(ByVal value As Object) As String
            If value Is Nothing Then Return "nil"
            If TypeOf value Is ResultBuffer Then
                Dim parts As New List(Of String)
                For Each tv As TypedValue In CType(value, ResultBuffer)
                    parts.Add(If(tv.TypeCode = LispDataType.Nil, "nil", Convert.ToString(tv.Value, Globalization.CultureInfo.InvariantCulture)))
                Next
                Return If(parts.Count = 1, parts(0), "(" & String.Join(" ", parts) & ")")
            End If
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The command loop: "Command:" prompt, one command per line, until QUIT or the end of the input.</summary>
        Public Shared Sub Run()
            Do Until QuitRequested
                Dim line As String = ReadLine(vbLf & "Command: ", False)
                If line Is Nothing Then Exit Do
                Execute(line)
            Loop
        End Sub

#End Region

#Region "Documents"

        ''' <summary>Opens a drawing file (read through Database.ReadDwgFile) as the active document.</summary>
        Public Shared Function OpenDocument(ByVal fileName As String) As Document
            Return Core.Application.DocumentManager.Open(fileName)
        End Function

        ''' <summary>Closes every document (DocumentToBeDestroyed), raises BeginQuit and terminates the plug-ins.</summary>
        Public Shared Sub Quit()
            QuitRequested = True
            Core.Application.OnBeginQuit()
            For Each d As Document In Core.Application.DocumentManager
                Core.Application.DocumentManager.Close(d)
            Next
            TerminatePlugins()
        End Sub

#End Region

    End Class

End Namespace
