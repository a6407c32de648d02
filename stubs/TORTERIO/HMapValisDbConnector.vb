' Replaces the maker's library TORTERIO.HMapValisDbConnector (not available): only what the plug-in calls.
' TORTERIOOraDefs.SdoGeometry is Oracle Spatial's MDSYS.SDO_GEOMETRY as a custom type of the Oracle client
' (stubs/Oracle, over PostgreSQL: src/Database/oracle_compat.sql): an SDO column is read as a SdoGeometry (the code
' knows the column by its type name "SdoGeometry"). VARRAY columns (VARRAY_LONG) need no mapping there: they are
' read as Integer() directly.
Imports Oracle.DataAccess.Client
Imports Oracle.DataAccess.Types

Namespace TORTERIO.HMapValisDbConnector

    Public NotInheritable Class TORTERIOOraDefs

        ' SDO_POINT_TYPE (x, y, z)
        <OracleCustomTypeMapping("MDSYS.SDO_POINT_TYPE")>
        Public Class SdoPoint
            Implements IOracleCustomType, IOracleCustomTypeFactory

            Public Property X As Decimal?
            Public Property Y As Decimal?
            Public Property Z As Decimal?

            Public Function CreateObject() As IOracleCustomType Implements IOracleCustomTypeFactory.CreateObject
                Return New SdoPoint
            End Function

            Public Sub ToCustomObject(con As OracleConnection, pUdt As IntPtr) Implements IOracleCustomType.ToCustomObject
                X = Num(OracleUdt.GetValue(con, pUdt, "X"))
                Y = Num(OracleUdt.GetValue(con, pUdt, "Y"))
                Z = Num(OracleUdt.GetValue(con, pUdt, "Z"))
            End Sub

            Public Overrides Function ToString() As String
                Return "SDO_POINT_TYPE(" & Txt(X) & ", " & Txt(Y) & ", " & Txt(Z) & ")"
            End Function
        End Class

        ' SDO_GEOMETRY (gtype, srid, point, element info, ordinates)
        <OracleCustomTypeMapping("MDSYS.SDO_GEOMETRY")>
        Public Class SdoGeometry
            Implements IOracleCustomType, IOracleCustomTypeFactory

            Public Property SdoGtype As Decimal?
            Public Property SdoSrid As Decimal?
            Public Property Point As SdoPoint
            Public Property ElemInfo As Decimal()
            Public Property Ordinates As Decimal()

            Public Function CreateObject() As IOracleCustomType Implements IOracleCustomTypeFactory.CreateObject
                Return New SdoGeometry
            End Function

            Public Sub ToCustomObject(con As OracleConnection, pUdt As IntPtr) Implements IOracleCustomType.ToCustomObject
                SdoGtype = Num(OracleUdt.GetValue(con, pUdt, "SDO_GTYPE"))
                SdoSrid = Num(OracleUdt.GetValue(con, pUdt, "SDO_SRID"))
                Point = TryCast(OracleUdt.GetValue(con, pUdt, "SDO_POINT"), SdoPoint)
                ElemInfo = TryCast(OracleUdt.GetValue(con, pUdt, "SDO_ELEM_INFO"), Decimal())
                Ordinates = TryCast(OracleUdt.GetValue(con, pUdt, "SDO_ORDINATES"), Decimal())
            End Sub

            ' Oracle's notation, e.g. SDO_GEOMETRY(2001, NULL, SDO_POINT_TYPE(1000, 2000, NULL), NULL, NULL)
            Public Overrides Function ToString() As String
                Return "SDO_GEOMETRY(" & Txt(SdoGtype) & ", " & Txt(SdoSrid) & ", " & If(Point Is Nothing, "NULL", Point.ToString()) &
                       ", " & Arr("SDO_ELEM_INFO_ARRAY", ElemInfo) & ", " & Arr("SDO_ORDINATE_ARRAY", Ordinates) & ")"
            End Function
        End Class

        Private Shared Function Num(v As Object) As Decimal?
            Return If(v Is Nothing OrElse IsDBNull(v), CType(Nothing, Decimal?), Convert.ToDecimal(v))
        End Function

        Private Shared Function Txt(v As Decimal?) As String
            Return If(v.HasValue, v.Value.ToString(Globalization.CultureInfo.InvariantCulture), "NULL")
        End Function

        Private Shared Function Arr(name As String, a As Decimal()) As String
            Return If(a Is Nothing, "NULL", name & "(" & String.Join(", ", a.Select(Function(d) Txt(d))) & ")")
        End Function
    End Class

End Namespace
