' Offers the stair signature's rotation modes in a property grid: perpendicular to the first edge,
' perpendicular to the second edge, or along the middle between the edges, as codes 0 to 2. The
' texts are shown as standard values, and ConvertFrom and ConvertTo translate between a text and
' its code by array position.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors

Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging


Partial Public Class HMapObjects

    ''' <summary>
    ''' Signatur - Treppe
    ''' </summary>
    ''' <remarks></remarks>
    Public Class HMapSigTreppe
        Inherits HMapSigBase

        ''' <summary>
        ''' Calc-Type Converter für die Treppe-Signatur
        ''' </summary>
        ''' <remarks></remarks>
        Private Class CalcTypeConverter
            Inherits System.ComponentModel.StringConverter

            ''' <summary>
            ''' Each code equals its position; a stored code keeps its meaning only as long as this
            ''' order stays the same.
            ''' </summary>
            Private pID() As Integer = {0, 1, 2}
            Private pArr() As String = {"Drehung senkrecht zu erster Kante",
                                        "Drehung senkrecht zu zweiter Kante",
                                        "Drehung entlang Mitte zwischen Kanten"}
            Public Sub New()
                MyBase.New()
            End Sub

            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)
            End Function

            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim RetID As Integer = -1
                Dim DoRet As Boolean = False
                For i As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    ' Case-sensitive exact match on the display text; text not in the list gives
                    ' -1.
                    If pArr(i) = CStr(value) Then
                        RetID = pID(i)
                        DoRet = True
                        Exit For
                    End If
                Next
                Return RetID
            End Function

            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                Dim RetStr As String = ""
                Dim DoRet As Boolean = False
                For i As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    ' Matches on the code's string form, so 1 and "1" both give the second-edge
                    ' text, while unknown codes fall back to the base conversion.
                    If pID(i).ToString = CStr(value) Then
                        RetStr = pArr(i)
                        DoRet = True
                        Exit For
                    End If
                Next
                If DoRet = False Then RetStr = CStr(MyBase.ConvertTo(context, culture, value, destinationType))
                Return RetStr
            End Function

        End Class
    End Class

End Class
