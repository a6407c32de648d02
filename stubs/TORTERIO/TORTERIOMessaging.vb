' Replaces the maker's library TORTERIO.TORTERIOTools.TORTERIOMessaging (not available): only what the plug-in calls.
' A process-wide message list (id, type, text, source, exception). Ids grow by one per message and never repeat,
' so callers take MessagesLastID before a step and show/check what came after it. MessagesShow always prints to
' the console; a window is shown only when a display exists and the caller asks, and never modally (no blocking).
Imports System.Windows.Forms

Namespace TORTERIO.TORTERIOTools

    Public Module TORTERIOMessaging

        ''' <summary>Message kinds, combinable as a filter. All/Any/ShowAll/last select every message.</summary>
        <Flags>
        Public Enum MsgTypes As Long
            Undefined = &H1L
            [Default] = Undefined
            Standard = Undefined
            [Error] = &H2L
            Err = [Error]
            Errors = [Error]
            MsgError = [Error]
            eErr = [Error]
            Fehler = [Error]
            Failure = [Error]
            Exception = &H4L
            Err_Exception = Exception
            Err_unexp_exc = &H8L
            Critical = &H10L
            fatal_error = Critical
            PrtError = &H20L
            ErrMessageBoxNow = &H40L
            ErrMessageBoxNowAppEnd = &H80L
            PartOfComplexError = &H100L
            Error_DbConnectionManagement = &H400000L
            Error_GuiDimension = &H800000L
            AutoErase = &H200L
            Initializing = &H400L
            Force = &H800L
            Warning = &H1000L
            MsgWarning = Warning
            Alarmlevel2 = &H2000L
            WarningCAD = &H4000L
            Info = &H8000L
            strInfo = Info
            MessageInfo = Info
            Customermessage = &H10000L
            Assistant = &H20000L
            TempStatus = &H40000L
            LogFile = &H80000L
            Valis = &H100000L
            constOrangeBlue = &H200000L
            All = &HFFFFFFL And Not AutoErase ' every kind; a message added with All stays listed once shown
            Any = All
            ShowAll = All
            last = All
        End Enum

        ''' <summary>Kinds that are notes, not errors (MessagesErrOccured ignores them unless an exception is attached).</summary>
        Private Const NonErrorTypes As MsgTypes = MsgTypes.Warning Or MsgTypes.Alarmlevel2 Or MsgTypes.WarningCAD Or
            MsgTypes.Info Or MsgTypes.Customermessage Or MsgTypes.Assistant Or MsgTypes.TempStatus Or MsgTypes.LogFile

        Friend Class MessageItem
            Public ID As Long
            Public MsgType As MsgTypes
            Public Text As String
            Public Source As String
            Public Ex As Exception
            Public Time As DateTime
            Public Shown As Boolean ' shown at once by MessageAdd

            Public ReadOnly Property IsError As Boolean
                Get
                    Return Ex IsNot Nothing OrElse (MsgType And Not NonErrorTypes) <> 0
                End Get
            End Property

            Public Overrides Function ToString() As String
                Dim kind As String = If(IsError, "Fehler", If((MsgType And (MsgTypes.Warning Or MsgTypes.Alarmlevel2 Or MsgTypes.WarningCAD)) <> 0, "Warnung", "Hinweis"))
                Dim s As String = "[" & ID & "] " & Time.ToString("HH:mm:ss") & " " & kind & ": " & Text
                If Not String.IsNullOrEmpty(Source) Then s &= vbCrLf & "    Quelle: " & Source
                If Ex IsNot Nothing Then s &= vbCrLf & "    " & Ex.GetType.Name & ": " & Ex.Message
                Return s
            End Function
        End Class

        Private ReadOnly pMessages As New List(Of MessageItem)
        Private ReadOnly pLock As New Object
        Private pLastID As Long = 0

        ''' <summary>Adds a message with an explicit source (e.g. "TORTERIO.HMap.AppGlobal.xyz").
        ''' ShowNow (or a type ErrMessageBoxNow/ErrMessageBoxNowAppEnd) shows it at once.</summary>
        Public Sub MessageAdd(Text As String, Source As String, Optional ex As Exception = Nothing,
                              Optional MsgType As MsgTypes = MsgTypes.Undefined, Optional ShowNow As Boolean = False,
                              Optional Data As Object = Nothing)
            Dim item As New MessageItem With {.MsgType = MsgType, .Text = If(Text, ""), .Source = Source, .Ex = ex, .Time = DateTime.Now}
            SyncLock pLock
                pLastID += 1
                item.ID = pLastID
                pMessages.Add(item)
            End SyncLock
            If ShowNow OrElse (MsgType And (MsgTypes.ErrMessageBoxNow Or MsgTypes.ErrMessageBoxNowAppEnd)) <> 0 Then
                MessagesShow(item.ID - 1, MsgTypes.All)
                item.Shown = True
            End If
        End Sub

        ''' <summary>Adds a message; the source is the calling method (type.method).</summary>
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Sub MessageAdd2(Text As String, Optional ex As Exception = Nothing,
                               Optional MsgType As MsgTypes = MsgTypes.Undefined, Optional ShowNow As Boolean = False,
                               Optional Data As Object = Nothing)
            MessageAdd(Text, CallerName(), ex, MsgType, ShowNow, Data)
        End Sub

        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Private Function CallerName() As String
            Try
                Dim m = New StackFrame(2, False).GetMethod()
                If m Is Nothing Then Return ""
                Return If(m.DeclaringType Is Nothing, "", m.DeclaringType.FullName & ".") & m.Name
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>Id of the newest message of the given kinds (0 if there is none); for All the newest id ever given.</summary>
        Public Function MessagesLastID(Optional Types As MsgTypes = MsgTypes.All) As Long
            SyncLock pLock
                If (Types And MsgTypes.All) = MsgTypes.All Then Return pLastID
                For i As Integer = pMessages.Count - 1 To 0 Step -1
                    If Matches(pMessages(i), Types) Then Return pMessages(i).ID
                Next
            End SyncLock
            Return 0
        End Function

        ''' <summary>True if an error message (not a warning/note) was added after FromID.</summary>
        Public Function MessagesErrOccured(FromID As Long, Optional Types As MsgTypes = MsgTypes.All) As Boolean
            Return getMessages(FromID, Types).Any(Function(m) m.IsError)
        End Function

        ''' <summary>Messages with an id above FromID and of the given kinds, oldest first.</summary>
        Private Function getMessages(FromID As Long, Optional Types As MsgTypes = MsgTypes.All) As List(Of MessageItem)
            SyncLock pLock
                Return pMessages.Where(Function(m) m.ID > FromID AndAlso Matches(m, Types)).ToList
            End SyncLock
        End Function

        Private Function Matches(m As MessageItem, Types As MsgTypes) As Boolean
            Return (Types And MsgTypes.All) = MsgTypes.All OrElse (m.MsgType And Types) <> 0
        End Function

        ''' <summary>Shows the messages after FromID of the given kinds: always printed to the console; also listed in a
        ''' window (not modal, so nothing waits for a click) if ShowWindow and a display exists. OnlyErrors leaves out
        ''' warnings and notes; RemoveShown takes the shown messages out of the list (ids are not reused), as happens
        ''' anyway to messages of type AutoErase. After an id above 0, messages MessageAdd showed at once are left out;
        ''' from 0 every listed message is shown.</summary>
        Public Sub MessagesShow(FromID As Long, Optional Types As MsgTypes = MsgTypes.All, Optional Owner As IWin32Window = Nothing,
                                Optional ShowWindow As Boolean = True, Optional RemoveShown As Boolean = False,
                                Optional OnlyErrors As Boolean = False)
            Dim items = getMessages(FromID, Types)
            items = items.Where(Function(m) (Not OnlyErrors OrElse m.IsError) AndAlso (FromID = 0 OrElse Not m.Shown)).ToList
            If items.Count = 0 Then Return
            Dim text As String = String.Join(vbCrLf, items.Select(Function(m) m.ToString))
            Console.WriteLine("---- Meldungen (" & items.Count & ") ----" & vbCrLf & text)
            SyncLock pLock
                pMessages.RemoveAll(Function(m) items.Contains(m) AndAlso (RemoveShown OrElse (m.MsgType And MsgTypes.AutoErase) <> 0))
            End SyncLock
            If ShowWindow AndAlso DisplayAvailable() Then
                Try
                    Dim frm As New Form With {.Text = "Meldungen", .Width = 700, .Height = 400,
                                              .StartPosition = FormStartPosition.CenterScreen, .ShowInTaskbar = False}
                    frm.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill,
                                                       .ScrollBars = ScrollBars.Both, .WordWrap = False, .Text = text})
                    If Owner IsNot Nothing Then frm.Show(Owner) Else frm.Show()
                Catch ex As Exception
                    Console.WriteLine("(Meldungsfenster nicht möglich: " & ex.Message & ")")
                End Try
            End If
        End Sub

        Private Function DisplayAvailable() As Boolean
            ' Mono reports UserInteractive = False even on a desktop, so there the X display decides.
            If Environment.OSVersion.Platform = PlatformID.Unix OrElse Environment.OSVersion.Platform = PlatformID.MacOSX Then
                Return Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY"))
            End If
            Return Environment.UserInteractive
        End Function

    End Module

End Namespace
