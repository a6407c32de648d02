' Offers the fence signature's drawing styles in a property grid: a tick on the left, on the right
' or on both sides, or a V on the left or the right, as codes 0 to 4. The texts appear as standard
' values, and ConvertFrom and ConvertTo translate between a text and its code by array position.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors

Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging


Partial Public Class HMapObjects

    ''' <summary>
    ''' Signatur - Zaun
    ''' </summary>
    ''' <remarks></remarks>
    Public Class HMapSigZaun
        Inherits HMapSigBase

        ''' <summary>
        ''' Calc-Type Converter für die Zaun-Signatur
        ''' </summary>
        ''' <remarks></remarks>
        Private Class CalcTypeConverter
            Inherits System.ComponentModel.StringConverter

            ''' <summary>
            ''' The five codes equal their positions, so the text at index 3 is code 3.
            ''' </summary>
            Private pID() As Integer = {0, 1, 2, 3, 4}
            Private pArr() As String = {"Strich links",
                                        "Strich rechts",
                                        "Striche beidseitig",
                                        "V links",
                                        "V rechts"}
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
                    ' Only an exact, case-sensitive text match returns a code; anything else gives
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
                    ' The code is compared as a string, so 4 and "4" both give "V rechts"; codes
                    ' outside 0 to 4 are passed to the base StringConverter.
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
