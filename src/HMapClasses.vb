Imports TORTERIO.Oracle.DataAccess.Client
Imports TORTERIOTools
Imports TORTERIOTools.TORTERIOMessaging
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HMapTools
Imports HMapDGM
Imports HMapDGM.DGM

Imports TORTERIO.HMap.HMapObjects
Imports TORTERIO.HMap.HMapObjectsVerk
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects

Partial Public Class HMapVerkParkplatzFlaeche
    Inherits HMapVerkBase

#Region "Member Declarations HMap"

    ''' <summary>Typekonverter (popup Dialog in der Eigenschaft)'''</summary>
    Private Class CalcTypeConverter_TYP : Inherits System.ComponentModel.StringConverter
        '# REPLACE FUNCTION BY AREAS: ->
        ''' <summary>CalcType Popups für die Wertzuweisung in der Eigenschaft (unabhängig von Objektdaten)</summary>
        Private Shared pArr As ArrayList = New ArrayList(New CalcTypeConverter_TYPs(Nothing))

        ''' <summary>
        ''' Returns the shared list that is built once when the class is first used. The context is
        ''' ignored, so every property grid gets the same entries whatever object is being edited.
        ''' </summary>
        Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            '# REPLACE FUNCTION BY AREAS: <-
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)
        End Function
    End Class

#End Region
End Class

End Class
