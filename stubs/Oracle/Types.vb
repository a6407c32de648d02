' Replaces Oracle's client Oracle.DataAccess.Types (ODP.NET, not available): only what is called (the custom type
' mapping the maker's connector uses for SDO_GEOMETRY). As in ODP.NET, a class marked with
' OracleCustomTypeMappingAttribute("SCHEMA.TYPE") that is an IOracleCustomTypeFactory is found in the loaded
' assemblies; a PostgreSQL composite value of that type (name without schema, case-insensitive) is handed to the
' new object's ToCustomObject, which reads its attributes with OracleUdt.GetValue.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Npgsql.PostgresTypes
Imports Oracle.DataAccess.Client

Namespace Oracle.DataAccess.Types

    <AttributeUsage(AttributeTargets.Class)>
    Public Class OracleCustomTypeMappingAttribute
        Inherits Attribute

        Public ReadOnly Property UdtTypeName As String

        Public Sub New(udtTypeName As String)
            Me.UdtTypeName = udtTypeName
        End Sub
    End Class

    Public Interface IOracleCustomTypeFactory
        Function CreateObject() As IOracleCustomType
    End Interface

    Public Interface IOracleCustomType
        Sub ToCustomObject(con As OracleConnection, pUdt As IntPtr)
    End Interface

    Public NotInheritable Class OracleUdt

        ' A composite value as read by Npgsql (attribute name -> value) with its PostgreSQL type.
        Private Class UdtValue
            Public Values As IDictionary(Of String, Object)
            Public Type As PostgresCompositeType
        End Class

        Private Shared ReadOnly pFactories As New Dictionary(Of String, IOracleCustomTypeFactory)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly pScanned As New HashSet(Of Assembly)

        ' Value of attribute attrName (case-insensitive) of the UDT passed to ToCustomObject; NULL gives DBNull.
        Public Shared Function GetValue(con As OracleConnection, pUdt As IntPtr, attrName As String) As Object
            Dim udt = CType(GCHandle.FromIntPtr(pUdt).Target, UdtValue)
            Dim field = udt.Type.Fields.FirstOrDefault(Function(f) String.Equals(f.Name, attrName, StringComparison.OrdinalIgnoreCase))
            If field Is Nothing Then Throw New ArgumentException("Attribute '" & attrName & "' not found in " & udt.Type.Name)
            Dim v As Object = Nothing   ' Npgsql leaves NULL attributes out
            For Each kv In udt.Values
                If String.Equals(kv.Key, field.Name, StringComparison.OrdinalIgnoreCase) Then v = kv.Value
            Next
            Return FromPostgres(con, If(v, DBNull.Value), field.Type)
        End Function

        ' The factory registered for a PostgreSQL composite type, Nothing when the type is not mapped.
        Private Shared Function FindFactory(pgType As PostgresType) As IOracleCustomTypeFactory
            If Not TypeOf pgType Is PostgresCompositeType Then Return Nothing
            SyncLock pFactories
                If Not pFactories.ContainsKey(pgType.Name) Then
                    For Each asm In AppDomain.CurrentDomain.GetAssemblies().Where(Function(a) pScanned.Add(a))
                        Dim types As Type()
                        Try
                            types = asm.GetTypes()
                        Catch ex As ReflectionTypeLoadException
                            types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                        End Try
                        For Each t In types
                            Dim a = t.GetCustomAttribute(Of OracleCustomTypeMappingAttribute)()
                            If a IsNot Nothing AndAlso GetType(IOracleCustomTypeFactory).IsAssignableFrom(t) Then
                                pFactories(a.UdtTypeName.Substring(a.UdtTypeName.LastIndexOf("."c) + 1)) = CType(Activator.CreateInstance(t), IOracleCustomTypeFactory)
                            End If
                        Next
                    Next
                End If
                Return If(pFactories.ContainsKey(pgType.Name), pFactories(pgType.Name), Nothing)
            End SyncLock
        End Function

        ' The .NET type a column of this PostgreSQL type is read as, Nothing when not a mapped UDT.
        Friend Shared Function MappedType(pgType As PostgresType) As Type
            Return FindFactory(pgType)?.CreateObject().GetType()
        End Function

        ' A value read by Npgsql, turned into the mapped custom type when it is a composite of a mapped type.
        Friend Shared Function FromPostgres(con As OracleConnection, v As Object, pgType As PostgresType) As Object
            Dim values = TryCast(v, IDictionary(Of String, Object))
            Dim factory = If(values Is Nothing, Nothing, FindFactory(pgType))
            If factory Is Nothing Then Return v
            Dim obj = factory.CreateObject()
            Dim h = GCHandle.Alloc(New UdtValue With {.Values = values, .Type = CType(pgType, PostgresCompositeType)})
            Try
                obj.ToCustomObject(con, GCHandle.ToIntPtr(h))
            Finally
                h.Free()
            End Try
            Return obj
        End Function
    End Class

End Namespace
