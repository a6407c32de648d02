' Stand-in for the maker's older messaging name ISHMessaging (library not available): only what the plug-in calls.
' src/ValisEnvironmentContent.6.vb calls ishmessaging.messageadd2(...) with no import or alias (other files alias the
' same library as IISHMessaging = TORTERIO.TORTERIOTools.TORTERIOMessaging); it adds to the same message list.
Public NotInheritable Class ISHMessaging
    ' A class with Shared members, not a Module: a global Module would put MessageAdd2 in scope everywhere.

    Private Sub New()
    End Sub


    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Shared Sub MessageAdd2(Text As String, Optional ex As Exception = Nothing,
                           Optional MsgType As TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes = TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined)
        Dim m = New StackFrame(1, False).GetMethod()
        Dim source As String = If(m Is Nothing, "", If(m.DeclaringType Is Nothing, "", m.DeclaringType.FullName & ".") & m.Name)
        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd(Text, source, ex, MsgType)
    End Sub

End Class
