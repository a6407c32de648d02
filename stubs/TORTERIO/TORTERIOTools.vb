' Replaces the maker's library TORTERIO.TORTERIOTools (not available): only what the plug-in calls.
' The parts live in their own files: TORTERIOMessaging.vb, TORTERIOString.vb, TORTERIOTypeDescriptor.vb.
Namespace TORTERIO.TORTERIOTools
End Namespace
