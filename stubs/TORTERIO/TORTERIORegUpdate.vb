' Stand-in for the maker's licence service TORTERIO.RegUpdate.Registration (not available): only what the plug-in calls.
' TORTERIO_isregistered ALWAYS returns False (licence refused), whatever the arguments, the machine name or any
' setting. There is no switch, setting or argument that makes it return True.
Namespace TORTERIO.RegUpdate.Registration

    Public Class Registration

        ''' <summary>Licence check of a module (name, id, version, release date yyyyMMdd, flags, host product
        ''' "name$$version"). The stand-in has no licence service behind it, so the answer is always "not registered".</summary>
        Public Shared Function TORTERIO_isregistered(ModuleName As String, ModuleId As String, ModuleVersion As String,
                                                     ModuleRelDate As String, Flag1 As Boolean, Flag2 As Boolean,
                                                     HostProductVersion As String, Flag3 As Boolean) As Boolean
            Console.WriteLine("TORTERIO licence check (stand-in): module '" & ModuleName & "' (" & ModuleId & ", v" &
                              ModuleVersion & ", " & ModuleRelDate & ", host " & HostProductVersion & ") is not registered.")
            Return False
        End Function

    End Class

End Namespace
