Namespace TORTERIO.TORTERIOTools
End Namespace
