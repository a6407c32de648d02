' Prepares the drawing for digitizing break lines in one of three modes. Each setValues method
' does four things: it sets StartCommandName to the polyline command to run, sets the running
' object snaps through the shared COM document, activates the first saved UCS if one exists, and
' ensures the mode's target layer exists with the shared default color, linetype and lineweight.
' The returned layer name is empty when layer creation did not yield a usable layer, so callers
' can tell whether to go on. AchsStationInfo pairs a distance along a curve with a station value.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIOAcC = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIOAcT = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Partial Public Class AppGlobal

    Partial Private Class createBreakLines_DwgValues
        ''' <summary>
        ''' COM document used by all three setValues methods for system variables and the UCS
        ''' collection; it has to be assigned before any of them is called.
        ''' </summary>
        Private Shared pAcadDocCOM As Autodesk.AutoCAD.Interop.IAcadDocument

        ''' <summary>
        ''' 2D mode: the plain polyline command with running object snaps switched off (OSMODE 0),
        ''' drawn on the layer named by BreakLines2DCreateLayer.
        ''' </summary>
        Friend Shared Function setValues2D(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database) As String
            Dim retVal As String = ""
            StartCommandName = "_PLINE"
            pAcadDocCOM.SetVariable("OSMODE", 0)
            ' Only the first entry of the UCS collection is used; with no saved UCS the current
            ' coordinate system stays active.
            If pAcadDocCOM.UserCoordinateSystems.Count > 0 Then pAcadDocCOM.ActiveUCS = pAcadDocCOM.UserCoordinateSystems.Item(0)

            Dim layerName As String = New HMapDGM.HMapDGM_Properties().BreakLines2DCreateLayer
            Dim lyrObjID As ObjectId
            lyrObjID = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, layerName, LayerDefColor, LayerDefLinetypeObjID, LayerDefLineweight,
                                                              "", True, True, 0)
            ' The layer name is returned only for a valid, non-erased layer id; otherwise the
            ' empty string signals failure to the caller.
            If lyrObjID.IsValid AndAlso Not lyrObjID.IsErased Then retVal = layerName

            Return retVal
        End Function

        ''' <summary>
        ''' 3D mode: the 3D polyline command with OSMODE 1, which limits running snaps to endpoints,
        ''' drawn on the BreakLines3DCreateLayer layer.
        ''' </summary>
        Friend Shared Function setValues3D(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database) As String
            Dim retVal As String = ""
            StartCommandName = "_3DPOLY"
            pAcadDocCOM.SetVariable("OSMODE", 1)
            If pAcadDocCOM.UserCoordinateSystems.Count > 0 Then pAcadDocCOM.ActiveUCS = pAcadDocCOM.UserCoordinateSystems.Item(0)
            Dim layerName As String = New HMapDGM.HMapDGM_Properties().BreakLines3DCreateLayer
            Dim lyrObjID As ObjectId
            lyrObjID = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, layerName, LayerDefColor, LayerDefLinetypeObjID, LayerDefLineweight,
                                                              "", True, True, 0)
            If lyrObjID.IsValid AndAlso Not lyrObjID.IsErased Then retVal = layerName

            Return retVal
        End Function
        ''' <summary>
        ''' Same steps as setValues3D, except that the target layer is
        ''' BreakLinesContourBreakLayerCreateLayer.
        ''' </summary>
        Friend Shared Function setValues3DHL(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database) As String
            Dim retVal As String = ""
            StartCommandName = "_3DPOLY"
            pAcadDocCOM.SetVariable("OSMODE", 1)
            If pAcadDocCOM.UserCoordinateSystems.Count > 0 Then pAcadDocCOM.ActiveUCS = pAcadDocCOM.UserCoordinateSystems.Item(0)
            Dim layerName As String = New HMapDGM.HMapDGM_Properties().BreakLinesContourBreakLayerCreateLayer
            Dim lyrObjID As ObjectId
            lyrObjID = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, layerName, LayerDefColor, LayerDefLinetypeObjID, LayerDefLineweight,
                                                              "", True, True, 0)
            If lyrObjID.IsValid AndAlso Not lyrObjID.IsErased Then retVal = layerName

            Return retVal
        End Function

    End Class

    Private Class AchsStationInfo
        Public Sub New(ByVal NewDistOnCurve As Double, ByVal NewStation As Double)
            MyClass.DistOnCurve = NewDistOnCurve
            MyClass.Station = NewStation
        End Sub
        Friend DistOnCurve As Double = 0.0
        Friend Station As Double = 0.0

    End Class

End Class
