Namespace Oracle.DataAccess.Client
End Namespace
