' Creates aligned dimensions in the drawing's model space. The segments come from points the user
' picks one after another, or from the stretch points of a selected curve. A helper also builds an
' ordinate dimension inside a caller's transaction. Both commands lock the document, look up the
' configured dimension style, and stop with a message if that style is missing. Each segment goes
' to createBemSperrmassSingle, which builds, scales, appends and registers the dimension. The
' interactive command commits one transaction per segment, while the curve command commits
' everything in one transaction at the end.
Option Strict Off
Option Explicit On

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.HMapVerkDB
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports TORTERIO.HMap.HMapVerkDB.FileHandling

Partial Public Class AppGlobal

    Public Shared Sub createBemSperrmass()

        ' Remembers the last message ID before any work, so the Finally block can show only
        ' messages added during this run.
        Dim lngLaufIndex As Long = MessagesLastID(MsgTypes.All)
        Dim docAcadDoc As Document = Nothing
        Dim acaDocCOM As Autodesk.AutoCAD.Interop.IAcadDocument = Nothing
        Dim doclockAcadDoc As DocumentLock = Nothing
        Dim tr As Transaction = Nothing


        Dim pntDimPoint As New Point3d

        Try

            docAcadDoc = AcadDocHandler.AcadDoc

            acaDocCOM = getAcadDocCOM(docAcadDoc, False)

            'warten bis beendet
            doclockAcadDoc = docAcadDoc.LockDocument()

            Try

                AcSetFocus()


                ' Start a transaction
                tr = docAcadDoc.Database.TransactionManager.StartTransaction()

                Dim idDimStyle As ObjectId

                ' The dimension style table is opened only to look up the style ID; this first
                ' transaction modifies nothing.
                Dim dst As DimStyleTable = getObjectByObjectID(tr, docAcadDoc.Database.DimStyleTableId, OpenMode.ForRead)

                If dst.Has(My.Settings.HMapDim_StyleNameSperrmass) Then

                    idDimStyle = dst.Item(My.Settings.HMapDim_StyleNameSperrmass)

                    ' The lookup transaction is closed before prompting, so no transaction is open
                    ' while the user picks points. Setting it to Nothing keeps the outer Finally
                    ' from disposing it again.
                    tr.Dispose()
                    tr = Nothing

                    Dim pnt1 As Point3d
                    Dim pnt2 As Point3d

                    Dim btn As PromptPointResult


                    ' Any status other than OK (for example Esc) leaves the Try before anything is
                    ' created; the Finally block still releases the document lock.
                    btn = docAcadDoc.Editor.GetPoint(vbCr & "Erster Punkt des Sperrmaßes: ")

                    If btn.Status <> PromptStatus.OK Then

                        Exit Try

                    End If

                    pntDimPoint = getWcsPoint(docAcadDoc, btn.Value)

                    ' Z is forced to 0 so every dimension is built from points in the XY plane.
                    pnt1 = New Point3d(pntDimPoint.X, pntDimPoint.Y, 0)

                    ' Repeats until the user ends input or a segment fails, creating one dimension
                    ' per picked point.
                    Do

                        Dim ptdPt As PromptPointOptions = New PromptPointOptions(vbCrLf & "Nächster Punkt: ")
                        ptdPt.UseBasePoint = True
                        ptdPt.UseDashedLine = True
                        ' pnt1 is held in WCS, but the prompt's base point is given back through
                        ' getUcsPoint so the rubber-band line starts at the previous pick.
                        ptdPt.BasePoint = getUcsPoint(docAcadDoc, pnt1)
                        ptdPt.AllowNone = True

                        btn = docAcadDoc.Editor.GetPoint(ptdPt)

                        If btn.Status <> PromptStatus.OK Then

                            ' With AllowNone, pressing Enter yields a status other than OK and
                            ' ends the command; segments committed so far stay in the drawing.
                            Exit Try

                        End If

                        pntDimPoint = getWcsPoint(docAcadDoc, btn.Value)

                        pnt2 = New Point3d(pntDimPoint.X, pntDimPoint.Y, 0)

                        ' Each segment gets its own transaction, so a failure in one segment does
                        ' not roll back earlier, already committed dimensions.
                        Dim trDim As Transaction = docAcadDoc.Database.TransactionManager.StartTransaction()

                        Try

                            Dim idLay As ObjectId

                            If Not idLay.IsValid Then
                                ' Uses the current layer when the setting asks for the active
                                ' layer or no layer name is configured; otherwise createLayer is
                                ' called with the configured name and color inside this segment's
                                ' transaction.
                                If My.Settings.HMapDim_OnActiveLayer OrElse String.IsNullOrWhiteSpace(My.Settings.HMapDim_Layer) Then
                                    idLay = docAcadDoc.Database.Clayer
                                Else
                                    idLay = createLayer(trDim,
                                                        docAcadDoc.Database,
                                                        My.Settings.HMapDim_Layer,
                                                        My.Settings.HMapDim_LayerColor,
                                                        -1,
                                                        0,
                                                        "",
                                                        True,
                                                        True,
                                                        0)
                                End If

                            End If


                            Dim spc As BlockTableRecord = getModelSpace(trDim, docAcadDoc.Database, OpenMode.ForWrite)

                            'entweder wird alles gespeichert oder nichts
                            If createBemSperrmassSingle(trDim, spc, pnt1, pnt2, idDimStyle, idLay) Then

                                trDim.Commit()

                            Else
                                ' On failure the loop ends without Commit; the Finally block
                                ' disposes trDim, which rolls back this segment, including a layer
                                ' it just created.
                                Exit Do

                            End If

                        Catch ex As Exception

                            ' An exception in one segment is logged, its transaction is rolled
                            ' back by disposal, and the loop carries on prompting from the same
                            ' start point.
                            MessageAdd("Unknown error creating a dimension",
                                       "TORTERIO.HMap.AppGlobal.createBemSperrmass",
                                       ex,
                                       MsgTypes.All,
                                       False,
                                       Nothing)

                        Finally

                            If trDim IsNot Nothing Then
                                trDim.Dispose()
                                trDim = Nothing
                            End If

                        End Try

                        ' Chains the segments: picks A, B, C produce dimensions A–B and B–C.
                        pnt1 = pnt2

                    Loop

                Else

                    MessageAdd("Bemassungsstil '" & My.Settings.HMapDim_StyleNameSperrmass & "' nicht definiert",
                               "TORTERIO.HMap.AppGlobal.createBemSperrmass",
                               Nothing,
                               MsgTypes.All,
                               False,
                               Nothing)

                End If

            Catch ex As Exception

                MessageAdd("Fehler bei Bemassungserstellung",
                           "TORTERIO.HMap.AppGlobal.createBemSperrmass",
                           ex,
                           MsgTypes.All,
                           False,
                           Nothing)

            End Try

        Catch ex As Exception

            MessageAdd("Fehler bei Bemassungsvoreinstellungen",
                       "TORTERIO.HMap.AppGlobal.createBemSperrmass",
                       ex,
                       MsgTypes.All,
                       False,
                       Nothing)

        Finally

            ' tr is still set here only if an exception occurred before the lookup transaction was
            ' released.
            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If doclockAcadDoc IsNot Nothing Then
                doclockAcadDoc.Dispose()
                doclockAcadDoc = Nothing
            End If

            If docAcadDoc IsNot Nothing Then docAcadDoc = Nothing

            ' The message list is shown only if this run added entries.
            If lngLaufIndex < MessagesLastID(MsgTypes.All) Then

                MessagesShow(lngLaufIndex, MsgTypes.All, Nothing, False, False, False)

            End If

        End Try

    End Sub


    ''' <summary>
    ''' Dimensions a selected curve segment by segment. The layer and all dimensions share one
    ''' transaction, which is committed only after the last segment.
    ''' </summary>
    Public Shared Sub createBemSperrmassOnCurve()

        Dim docAcadDoc As Document = Nothing
        Dim acaDocCOM As Autodesk.AutoCAD.Interop.IAcadDocument = Nothing
        Dim doclockAcadDoc As DocumentLock = Nothing
        Dim tr As Transaction = Nothing


        Try

            docAcadDoc = AcadDocHandler.AcadDoc

            acaDocCOM = getAcadDocCOM(docAcadDoc, False)

            'warten bis beendet
            doclockAcadDoc = docAcadDoc.LockDocument()

            ' Start a transaction
            tr = docAcadDoc.Database.TransactionManager.StartTransaction()



            Dim spc As BlockTableRecord = getModelSpace(tr, docAcadDoc.Database, OpenMode.ForWrite)

            Dim idLay As ObjectId

            ' When the active layer is used, idLay stays null, and createBemSperrmassSingle then
            ' leaves the new dimension's LayerId untouched.
            If Not My.Settings.HMapDim_OnActiveLayer Then
                idLay = createLayer(tr,
                                           docAcadDoc.Database,
                                           My.Settings.HMapDim_Layer,
                                           My.Settings.HMapDim_LayerColor,
                                           -1,
                                           0,
                                           "",
                                           True,
                                           True,
                                           0)
            End If

            Try

                AcSetFocus()

                Dim idDimStyle As ObjectId

                Dim dst As DimStyleTable = getObjectByObjectID(tr, docAcadDoc.Database.DimStyleTableId, OpenMode.ForRead)

                If dst.Has(My.Settings.HMapDim_StyleNameSperrmass) Then

                    idDimStyle = dst.Item(My.Settings.HMapDim_StyleNameSperrmass)

                    Dim plineSel As Curve = selectSingleCurve(tr, docAcadDoc, vbCr & "zu bemassende Polylinie wählen: ", OpenMode.ForRead, False)

                    ' If no curve is returned, nothing is dimensioned, but the transaction is
                    ' still committed below, so a layer created above persists.
                    If plineSel IsNot Nothing Then

                        Dim pntsStretch As Point3dCollection = New Point3dCollection

                        ' For a polyline, the stretch points are its vertices in order; these
                        ' become the segment end points.
                        plineSel.GetStretchPoints(pntsStretch)

                        If pntsStretch IsNot Nothing AndAlso pntsStretch.Count > 0 Then

                            ' Pairs consecutive points: 4 points give 3 dimensions (0–1, 1–2,
                            ' 2–3), and a single point gives none. A failed segment stops the
                            ' loop, but earlier ones stay in the transaction.
                            For lngLauf As Integer = 0 To pntsStretch.Count - 2

                                Dim pnt1 As Point3d = New Point3d(pntsStretch(lngLauf).X, pntsStretch(lngLauf).Y, 0)

                                Dim pnt2 As Point3d = New Point3d(pntsStretch(lngLauf + 1).X, pntsStretch(lngLauf + 1).Y, 0)

                                If Not createBemSperrmassSingle(tr, spc, pnt1, pnt2, idDimStyle, idLay) Then

                                    Exit For

                                End If

                            Next

                            'letztes Segment schließen, falls möglich
                            If plineSel.Closed Then

                                ' For a closed curve, adds the segment from the last point back to
                                ' the first (3–0 in the 4-point example). This runs even if the
                                ' loop above stopped early.
                                Dim pnt1 As Point3d = New Point3d(pntsStretch(pntsStretch.Count - 1).X, pntsStretch(pntsStretch.Count - 1).Y, 0)

                                Dim pnt2 As Point3d = New Point3d(pntsStretch(0).X, pntsStretch(0).Y, 0)

                                createBemSperrmassSingle(tr, spc, pnt1, pnt2, idDimStyle, idLay)

                            End If

                        End If

                    End If

                    ' One commit keeps every segment added so far, including those created before
                    ' a failing one.
                    tr.Commit()

                Else

                    MessageAdd("Bemassungsstil '" & My.Settings.HMapDim_StyleNameSperrmass & "' nicht definiert",
                               "TORTERIO.HMap.AppGlobal.createBemSperrmassOnCurve",
                               Nothing,
                               MsgTypes.All,
                               False,
                               Nothing)

                End If

            Catch ex As Exception

                MessageAdd("Fehler bei Bemassungserstellung",
                           "TORTERIO.HMap.AppGlobal.createBemSperrmassOnCurve",
                           ex,
                           MsgTypes.All,
                           False,
                           Nothing)

            End Try

        Catch ex As Exception

            MessageAdd("Fehler bei Bemassungsvoreinstellungen",
                       "TORTERIO.HMap.AppGlobal.createBemSperrmassOnCurve",
                       ex,
                       MsgTypes.All,
                       False,
                       Nothing)

        Finally

            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If doclockAcadDoc IsNot Nothing Then
                doclockAcadDoc.Dispose()
                doclockAcadDoc = Nothing
            End If

            If docAcadDoc IsNot Nothing Then docAcadDoc = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Builds one aligned dimension between two points and returns True only if it was appended and
    ''' annotation-scaled without an exception. The caller owns the transaction and decides whether
    ''' to commit.
    ''' </summary>
    Private Shared Function createBemSperrmassSingle(ByRef TrAct As Transaction,
                                                     ByRef ModSp As BlockTableRecord,
                                                     ByVal Pnt1 As Point3d,
                                                     ByVal Pnt2 As Point3d,
                                                     ByVal DimStyleID As ObjectId,
                                                     ByVal LayID As ObjectId) As Boolean

        Dim blnRet As Boolean = False

        Try

            ' The dimension line position is the midpoint of the segment: (0,0,0) and (10,4,0)
            ' give (5,2,0), so the dimension line lies on the measured segment itself.
            Dim pntDimLine As Point3d = (Pnt1 + Pnt2.GetAsVector) / 2

            Dim dimAligned As AlignedDimension = New AlignedDimension(Pnt1, Pnt2, pntDimLine, "", DimStyleID)

            If dimAligned IsNot Nothing Then

                ' The layer is assigned only when dimensions are not meant for the active layer
                ' and a valid layer ID was passed.
                If Not My.Settings.HMapDim_OnActiveLayer AndAlso LayID.IsValid Then dimAligned.LayerId = LayID
                ' Scales the dimension by the drawing scale divided by 1000; for example, 500
                ' gives a Dimscale of 0.5.
                dimAligned.Dimscale = HMapDWGMassstab / 1000
                ModSp.AppendEntity(dimAligned)
                TrAct.AddNewlyCreatedDBObject(dimAligned, True)

                Dim acDocAct As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                Dim tmMain As Autodesk.AutoCAD.ApplicationServices.TransactionManager = acDocAct.TransactionManager
                ' Queues a redraw of the active document so each new dimension can appear while
                ' further points are still being picked.
                tmMain.QueueForGraphicsFlush()

                ' Called only after the dimension is in the database and registered with the
                ' transaction, so it works on a database-resident entity.
                Call F_HMapScaleListEdit.updateDimensionsAnnoScalable_Single(TrAct, dimAligned, Nothing)

                blnRet = True

            End If

        Catch ex As Exception

            ' On an exception the function returns False, which makes both callers stop creating
            ' further segments.
            MessageAdd("Fehler bei Bemassungserstellung",
                       "TORTERIO.HMap.AppGlobal.createBemSperrmassSingle",
                       ex,
                       MsgTypes.All,
                       False,
                       Nothing)

        End Try

        Return blnRet

    End Function

    ''' <summary>
    ''' Creates an ordinate dimension in model space with its origin at PntA, its feature and leader
    ''' at PntDim, and a rotation that follows the direction from PntA to PntE. Returns the new
    ''' ObjectId, or ObjectId.Null on error; committing is left to the caller's transaction.
    ''' </summary>
    Public Shared Function createBemLaufmass2(ByRef TrAct As Transaction,
                                              ByVal AcadDocDB As Database,
                                              ByVal PntA As Point3d,
                                              ByVal PntE As Point3d,
                                              ByVal PntDim As Point3d
                                              ) As ObjectId

        Dim objidRet As ObjectId = ObjectId.Null

        Try

            Dim spc As BlockTableRecord = getModelSpace(TrAct, AcadDocDB, OpenMode.ForWrite)

            ' The Using block disposes only the managed wrapper; the entity was handed to the
            ' caller's transaction, which commits or aborts it.
            Using ordDim As OrdinateDimension = New OrdinateDimension()

                ' A new ordinate dimension starts at the origin, so displacing it by PntA's vector
                ' moves its origin to PntA.
                Dim matTrans As Matrix3d = Matrix3d.Displacement(PntA.GetAsVector)

                ordDim.TransformBy(matTrans)

                ordDim.UsingXAxis = False

                'achtung xy vertauscht
                ordDim.DefiningPoint = PntDim

                ordDim.LeaderEndPoint = PntDim

                ' Rotates by 90° minus the direction angle of PntA→PntE in the XY plane: a
                ' direction along +X (angle 0) gives π/2, and along +Y (angle π/2) gives 0.
                ordDim.HorizontalRotation = Math.PI / 2 - PntA.GetVectorTo(PntE).AngleOnPlane(New Plane)


                objidRet = spc.AppendEntity(ordDim)
                TrAct.AddNewlyCreatedDBObject(ordDim, True)

                ' Style name and scale are set through the COM object after the entity has been
                ' added to the database.
                Dim ordDimAcad As Autodesk.AutoCAD.Interop.Common.AcadDimension = ordDim.AcadObject

                With ordDimAcad

                    .StyleName = My.Settings.HMapDim_StyleNameLaufmass

                    ' Uses the same scale rule as the aligned dimensions: drawing scale divided by
                    ' 1000.
                    .ScaleFactor = HMapDWGMassstab / 1000

                End With

            End Using

        Catch ex As Exception

            ' Errors are logged and the function falls through to return ObjectId.Null, so callers
            ' can detect a failed creation.
            MessageAdd2("Fehler bei Laufmaß aufgetreten",
                        ex,
                        MsgTypes.All,
                        False,
                        Nothing)

        End Try

        Return objidRet

    End Function


End Class
