Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Partial Public Class HMapLoad

    Partial Public Class HMapCommands

        ''' <summary>
        ''' Shows the palette set and brings the palette at Index to the front (e.g. the ASCII
        ''' import/export palette for the Autograf actions AG_POINTSIMPORT/AG_POINTSEXPORT). An index
        ''' below 0 (palette not added) does nothing.
        ''' </summary>
        Friend Shared Sub activatePaletteTab(ByVal Index As Integer)
            If pHMapPaletteSet Is Nothing OrElse pHMapPaletteSet.IsDisposed Then Exit Sub
            If Index < 0 OrElse Index >= pHMapPaletteSet.Count Then Exit Sub
            pHMapPaletteSet.Visible = True
            pHMapPaletteSet.Activate(Index)
        End Sub

        ''' <summary>
        ''' Inserts the symbol file BlockFile (full path of the DWG) on the layer LayerName at every
        ''' vertex of the picked curves (Autograf action "HMapPointAlongCurve"). The point numbers
        ''' start with Pnr and count up through the point number preset (My.Settings.AppForm_Point_VorgabePNR,
        ''' advanced by each insert); without HMapAG_BlockInsert_PnrCount every symbol gets Pnr.
        ''' </summary>
        Friend Shared Sub HMapPointAlongCurveInternal(ByVal BlockFile As String, ByVal LayerName As String, ByVal Pnr As String)
            Dim msgID As Long = MessagesLastID(MsgTypes.All)
            Dim AcadDoc As Document = Nothing
            Dim InsertPnts As New List(Of Point3d)

            Try
                AcadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                ' The vertices are collected first; the inserts run as commands afterwards, with no
                ' transaction open.
                Using DocLock As DocumentLock = AcadDoc.LockDocument(), Tr As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()
                    Dim SelectedIDs As ObjectIdCollection = TORTERIOAcTools.selectMultipleCurves(AcadDoc, "Linienzüge selektieren: ", "*", True, False, False, True, False, False)
                    If SelectedIDs IsNot Nothing Then
                        For Each idAct As ObjectId In SelectedIDs
                            If Not idAct.IsValid OrElse idAct.IsErased Then Continue For
                            Dim crv As Curve = TryCast(Tr.GetObject(idAct, OpenMode.ForRead), Curve)
                            If crv Is Nothing Then Continue For
                            Dim stretchPnts As New Point3dCollection()
                            crv.GetStretchPoints(stretchPnts)
                            For Each p As Point3d In stretchPnts
                                InsertPnts.Add(p)
                            Next
                        Next
                    End If
                End Using

                If InsertPnts.Count = 0 Then
                    TORTERIOAcConn.AcSendMessage("Keine Linienzüge selektiert", True, False, True)
                Else
                    If Not String.IsNullOrEmpty(Pnr) Then My.Settings.AppForm_Point_VorgabePNR = Pnr
                    For Each p As Point3d In InsertPnts
                        AppGlobal.AcadInsertSimulate(BlockFile, False, p, False, LayerName)
                        If Not My.Settings.HMapAG_BlockInsert_PnrCount Then My.Settings.AppForm_Point_VorgabePNR = Pnr
                    Next
                    My.Settings.Save()
                End If
            Catch ex As System.Exception
                MessageAdd2("Unbekannter Fehler", ex, MsgTypes.All, False, Nothing)
            End Try

            If MessagesLastID(MsgTypes.All) > msgID Then MessagesShow(msgID, MsgTypes.All, Nothing, False, False, False)
        End Sub

    End Class

End Class
