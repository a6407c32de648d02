' Offers the wall signature's calculation types in a property grid as three German texts for codes
' 0 to 2. A chosen text is converted to its code, and a code back to its text, by pairing the two
' arrays by position. The first two variants draw four closely spaced lines with the rotation
' offset by +15 or −15 from perpendicular; the third draws a single line perpendicular.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors

Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging


Partial Public Class HMapObjects

    ''' <summary>
    ''' Signatur - Mauer
    ''' </summary>
    ''' <remarks></remarks>
    Public Class HMapSigMauer
        Inherits HMapSigBase

        ''' <summary>
        ''' Calc-Type Converter für die Mauer-Signatur
        ''' </summary>
        ''' <remarks></remarks>
        Private Class CalcTypeConverter
            Inherits System.ComponentModel.StringConverter

            ''' <summary>
            ''' Each code equals its position, so reordering the texts changes what a stored code
            ''' means.
            ''' </summary>
            Private pID() As Integer = {0, 1, 2}
            Private pArr() As String = {"Drehung senkrecht+15 / 4 Linien kurze Abstände",
                                        "Drehung senkrecht-15 / 4 Linien kurze Abstände",
                                        "Drehung senkrecht / 1 Line"}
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
                    ' The text must match exactly, including case and spaces; otherwise -1 is
                    ' returned.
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
                    ' Compares the code's string form, so both an Integer 2 and a string "2" give
                    ' the single-line text. Other codes go to the base StringConverter.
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
