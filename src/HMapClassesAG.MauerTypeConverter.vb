' Gives the MauerDefBy option a fixed drop-down in a property grid, mapping between stored keys
' and the texts shown to the user. Two parallel arrays hold the pairs: GetStandardValues offers
' the keys, ConvertTo turns a key into its text for display, and ConvertFrom turns a chosen text
' back into its key. The keys are the ones AGMauerDetail.startCommand switches on.
#Region "Imports"

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports IISHMessaging = TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.HMapObjects
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Drawing.Design

#End Region

Partial Public Class HMapClassesAG

    Partial Public Class AGMauer : Inherits HMapClassesAG.HMapClassBaseAG

        Partial Public Class AGMauerDetail : Inherits HMapObjects.HMapSigMauer

#Region "Member Declarations HMap"

            Public Class MauerTypeConverter : Inherits System.ComponentModel.StringConverter

                ''' <summary>
                ''' Index i of this array pairs with index i of pValuesToShow, so both arrays must
                ''' keep the same length and order.
                ''' </summary>
                Private pValuesToUse As String() _
            = New String() {"DefByWidth", "DefByBorders"}
                Private pValuesToShow As String() _
            = New String() {"Mittels Breitenangabe", "Mittels 2 Grenzen/Polylinien"}

                Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                ''' <summary>Without this override (or if it returned false), the drop-down would be an editbox.</summary>
                Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                ''' <summary>Tells the runtime what values to allow.</summary>
                Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                    ' The keys are returned, not the texts; the grid displays each one through
                    ' ConvertTo.
                    Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pValuesToUse)
                End Function

                Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                    ''Nach anklicken eines Eintrages uebernimmt der Wrapper den angezeigten Text.
                    ''Diesen hier so konvertieren, dass der unterliegende String zurueckgegeben wird.

                    Dim returnValue As String = Nothing
                    ' Fallback: any text not found in pValuesToShow yields "DefByWidth".
                    returnValue = "DefByWidth"
                    Dim TypeDefFound As Boolean = False
                    For ii As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        ' Compares against the display texts only: "Mittels 2 Grenzen/Polylinien"
                        ' gives "DefByBorders", while the key "DefByBorders" itself, or any other
                        ' string, falls back to "DefByWidth".
                        If pValuesToShow(ii) = CStr(value) Then
                            returnValue = pValuesToUse(ii).ToString
                            TypeDefFound = True
                            Exit For
                        End If
                    Next
                    Return returnValue
                End Function

                Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                    ''Fuer das anzeigen von angeführten Typen "Langtext" zurückgeben

                    Dim returnValue As String = ""
                    Dim TypeDefFound As Boolean = False
                    For ii As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        ' Matches the stored key and returns its paired text; an unknown key
                        ' leaves the empty string as the result.
                        If pValuesToUse(ii) = value Then
                            returnValue = pValuesToShow(ii)
                            TypeDefFound = True
                            Exit For
                        End If
                    Next

                    ' destinationType is never consulted, so the result is always a String,
                    ' whatever type was asked for.
                    Return returnValue
                End Function

            End Class

#End Region

        End Class

    End Class

End Class
    
