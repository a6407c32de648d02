' Provides property-grid drop-downs for the slope signature. CalcTypeConverter maps the
' calculation type codes 0, 1 and 4 to German display texts, and LenTypeConverter maps the length
' modes 0 and 1. Both converters offer their texts as standard values, turn a chosen text back
' into its code with ConvertFrom, and turn a code into its text with ConvertTo, pairing the two by
' array position.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors

Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging


Partial Public Class HMapObjects

    ''' <summary>
    ''' Signatur - Böschung
    ''' </summary>
    ''' <remarks></remarks>
    Public Class HMapSigBoesch
        Inherits HMapSigBase

        ''' <summary>
        ''' Calc-Type Converter für die Böschungs-Signatur
        ''' </summary>
        ''' <remarks></remarks>
        Private Class CalcTypeConverter
            Inherits System.ComponentModel.StringConverter

            ''' <summary>
            ''' Codes and texts are paired by position. The codes skip 2 and 3, so position is not
            ''' the code: the text at index 2 stands for code 4.
            ''' </summary>
            Private pID() As Integer = {0, 1, 4}
            Private pArr() As String = {"Senkrecht",
                                        "Winkelausgleich",
                                        "Abstandsausgleich"}
            Public Sub New()
                MyBase.New()
            End Sub

            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)
            End Function

            ''' <summary>
            ''' Needs an exact, case-sensitive text match, and any other text yields -1. The
            ''' standard values are not marked exclusive, so typed text can arrive here.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim RetID As Integer = -1
                Dim DoRet As Boolean = False
                For i As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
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
                    ' The code is compared as text, so both 4 and "4" find "Abstandsausgleich"; an
                    ' unknown code falls back to the StringConverter's own conversion.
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

        ''' <summary>
        ''' Längen-Type Converter für die Böschungs-Signatur
        ''' </summary>
        ''' <remarks></remarks>
        Private Class LenTypeConverter
            Inherits System.ComponentModel.StringConverter

            ''' <summary>
            ''' Here each code equals its position: 0 for limited length and 1 for unlimited length.
            ''' </summary>
            Private pID() As Integer = {0, 1}
            Private pArr() As String = {"begrenzte Länge",
                                        "unbegrenzte Länge"}
            Public Sub New()
                MyBase.New()
            End Sub

            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)
            End Function

            ''' <summary>
            ''' Unknown text gives -1, which is neither length mode.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim RetID As Integer = -1
                Dim DoRet As Boolean = False
                For i As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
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
                    ' An unknown code such as 2 is shown by the base conversion as its plain
                    ' string form.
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
