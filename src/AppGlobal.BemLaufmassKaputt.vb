' Places a chain of ordinate dimensions along a direction the user picks in model space, labelling
' each picked point with its distance along that line from a base point. The base and direction
' prompts set a temporary UCS whose Y axis runs along the picked direction. A point loop then
' builds each dimension in that UCS, moves it back to world coordinates and overrides its text.
' The first dimension also gets two symbol blocks. All objects share one transaction that is
' committed at the end, and the saved UCS is always restored. The parameterless projectPolyTo3D
' wraps its other overload in a document lock, a transaction and message reporting.
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.AcadVersionSpecific
Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.LayerManager
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Partial Public Class AppGlobal

    ''' <summary>
    ''' Works on the document from AcadDocHandler under a document lock and a single transaction, so
    ''' either every dimension and block from one run is committed or none is.
    ''' </summary>
    Public Overloads Shared Sub createBemLaufmassKAPUTT()
        Dim doc As Document = Nothing
        Dim oCADdoc As IAcadDocument = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing
        Dim PointBase3d As New Point3d
        Dim DimStyleLaufmass As AcadDimStyle
        Dim layerIdDim As ObjectId = Nothing
        Try
            doc = AcadDocHandler.AcadDoc
            oCADdoc = getAcadDocCOM(doc, False)
            docLock = doc.LockDocument
            trans = doc.Database.TransactionManager.StartTransaction
            DimStyleLaufmass = Nothing
            Dim blkTblRecSym As BlockTableRecord
            Dim CUCSPrev As Matrix3d
            ' Model space is opened for write because each dimension and block reference is
            ' appended to it inside the loop.
            blkTblRecSym = getModelSpace(trans, doc.Database, OpenMode.ForWrite)
            ' The current UCS is saved here and put back in the inner Finally, because the loop
            ' replaces it with the direction-aligned system.
            CUCSPrev = doc.Editor.CurrentUserCoordinateSystem
            ' A dedicated dimension layer is created only when dimensions should not go on the
            ' active layer; otherwise layerIdDim stays Nothing and the entities keep the current
            ' layer.
            If Not My.Settings.HMapDim_OnActiveLayer Then
                layerIdDim = createLayer(trans, doc.Database, My.Settings.HMapDim_Layer, My.Settings.HMapDim_LayerColor, -1, 0, "", True, True, 0)
            End If
            Try
                Dim dimStyleTable As DimStyleTable
                Dim dimStyLaufmass As ObjectId
                dimStyleTable = getObjectByObjectID(trans, doc.Database.DimStyleTableId, OpenMode.ForRead)
                ' Without the configured dimension style nothing is drawn and the transaction is
                ' never committed, so disposing it discards it.
                If dimStyleTable.Has(My.Settings.HMapDim_StyleNameLaufmass) = True Then
                    dimStyLaufmass = dimStyleTable.Item(My.Settings.HMapDim_StyleNameLaufmass)
                    Dim ptResBaselaenge As PromptPointResult = doc.Editor.GetPoint(vbCr & "Basis des Laufmaß: ")
                    If ptResBaselaenge.Status = PromptStatus.OK Then
                        ' Picked points arrive in UCS coordinates and are converted to WCS. Z is
                        ' then flattened to 0 so all distances are measured in plan.
                        PointBase3d = getWcsPoint(doc, ptResBaselaenge.Value)
                        'Richtung
                        Dim PointBase3d0 As New Point3d(PointBase3d.X, PointBase3d.Y, 0)
                        Dim ptOptBaselaenge As PromptPointOptions = New PromptPointOptions(vbCrLf & "Richtung des Laufmaß: ")
                        ptOptBaselaenge.UseBasePoint = True
                        ptOptBaselaenge.UseDashedLine = True
                        ' The direction prompt rubber-bands from the base point, which must be
                        ' given back in UCS coordinates.
                        ptOptBaselaenge.BasePoint = getUcsPoint(doc, PointBase3d0)
                        ptOptBaselaenge.AllowNone = False
                        Dim ptResBaselaenge1 As PromptPointResult = doc.Editor.GetPoint(ptOptBaselaenge)
                        If ptResBaselaenge1.Status = PromptStatus.OK Then
                            PointBase3d = getWcsPoint(doc, ptResBaselaenge1.Value)
                            Dim PointBase3d1 As New Point3d(PointBase3d.X, PointBase3d.Y, 0)
                            ' With dAngle = π/2, a direction pointing up the world Y axis, the
                            ' rotation is 0. The UCS keeps the world axes and only its origin
                            ' moves to the base point. In general, rotating by dAngle − π/2 turns
                            ' the UCS Y axis onto the picked direction.
                            Dim dAngle As Double = getAngle(PointBase3d0, PointBase3d1)
                            Dim moProjParallel As Matrix3d = Matrix3d.Rotation(dAngle - Math.PI / 2, New Vector3d(0, 0, 1), New Point3d(0, 0, 0))
                            Dim moProjMove As Matrix3d = Matrix3d.Displacement(PointBase3d0.GetAsVector())
                            ' The product applies the rotation about the world origin first and
                            ' the shift to the base point second, so the new UCS origin lands
                            ' exactly on the base point.
                            Dim moProjTot As Matrix3d = moProjMove * moProjParallel
                            doc.Editor.CurrentUserCoordinateSystem = moProjTot
                            ' The drawing scale is divided by 1000 for the dimension scale, e.g.
                            ' 500 gives 0.5. The same factor sizes the text offset and the blocks
                            ' below.
                            doc.Database.Dimscale = HMapDWGMassstab / 1000
                            Dim bFirst As Boolean = True
                            Dim bContinue As Boolean = True
                            ptOptBaselaenge = New PromptPointOptions(vbCrLf & "Nächster Punkt: ")
                            ptOptBaselaenge.UseBasePoint = True
                            ptOptBaselaenge.UseDashedLine = True
                            ptOptBaselaenge.BasePoint = getUcsPoint(doc, PointBase3d0)
                            ' AllowNone lets the user finish the chain by pressing Enter instead
                            ' of picking a point.
                            ptOptBaselaenge.AllowNone = True
                            Dim PointDimLineWcs As Point3d
                            While bContinue
                                ' On the first pass the direction point itself becomes the first
                                ' dimensioned point, so it is never asked for again.
                                If bFirst Then
                                    PointDimLineWcs = PointBase3d1
                                Else
                                    ptOptBaselaenge.Message = vbCrLf & "Nächster Punkt: "
                                    Dim ptResBaselaenge1Next As PromptPointResult = doc.Editor.GetPoint(ptOptBaselaenge)
                                    ' Any status other than OK, such as Enter or Escape, ends the
                                    ' loop. Dimensions already added stay in the transaction and
                                    ' are committed.
                                    If ptResBaselaenge1Next.Status = PromptStatus.OK Then
                                        PointDimLineWcs = getWcsPoint(doc, ptResBaselaenge1Next.Value)
                                        PointDimLineWcs = New Point3d(PointDimLineWcs.X, PointDimLineWcs.Y, 0)
                                    Else
                                        bContinue = False
                                    End If
                                End If
                                If bContinue Then
                                    ' The point is converted into the temporary UCS and then moved
                                    ' back to WCS by TransformBy with the same matrix. With False
                                    ' the dimension measures along the UCS Y axis, i.e. along the
                                    ' picked direction.
                                    Dim ordOrdDim As OrdinateDimension = New OrdinateDimension(False, getUcsPoint(doc, PointDimLineWcs), getUcsPoint(doc, PointDimLineWcs), "", dimStyLaufmass)
                                    If Not ordOrdDim Is Nothing Then
                                        ordOrdDim.TransformBy(moProjTot)
                                        If Not My.Settings.HMapDim_OnActiveLayer Then
                                            If layerIdDim.IsValid Then ordOrdDim.LayerId = layerIdDim
                                        End If
                                        ordOrdDim.Dimscale = HMapDWGMassstab / 1000
                                        ordOrdDim.Origin = PointBase3d0
                                        ' dAngle2 is the angle between the picked direction and
                                        ' the ray to this point. Sine and cosine split the
                                        ' distance into an offset across the line and a length
                                        ' along it.
                                        Dim dLenPoint As Double = PointBase3d0.DistanceTo(PointDimLineWcs)
                                        Dim dAngle2 As Double = Math.Abs(dAngle - getAngle(PointBase3d0, PointDimLineWcs))
                                        'Kontrolle
                                        If Math.Abs(dLenPoint * Math.Sin(dAngle2)) > 0.01 Then
                                            MsgBox("Punkt um " & Math.Abs(dLenPoint * Math.Sin(dAngle2)).ToString & " aus der Geraden", , "HMap - Hinweis")
                                        End If
                                        ' The label always overrides the measured value with the
                                        ' length along the line, with two decimals. A point behind
                                        ' the base gives dAngle2 ≈ π and therefore a negative
                                        ' value.
                                        ordOrdDim.DimensionText = Format(dLenPoint * Math.Cos(dAngle2), "#0.00")
                                        ' The number of integer digits widens the text offset. For
                                        ' 123.4 at scale 500, nStelle is 3 and the offset is
                                        ' (3·1.4 + 1.5)·0.5 = 2.85 drawing units, placed clockwise
                                        ' of the direction.
                                        Dim nStelle As Integer = Int(dLenPoint).ToString.Length
                                        ordOrdDim.TextRotation = dAngle - Math.PI / 2
                                        ordOrdDim.TextPosition = getPolarPoint(PointDimLineWcs, (nStelle * 1.4 + 1.5) * HMapDWGMassstab / 1000, dAngle - Math.PI / 2)
                                        ' The dimension must be appended and registered with the
                                        ' transaction before Draw, so it can show immediately
                                        ' while the prompts continue.
                                        blkTblRecSym.AppendEntity(ordOrdDim)
                                        trans.AddNewlyCreatedDBObject(ordOrdDim, True)
                                        ordOrdDim.Draw()
                                        ' Only the first dimension, at the start of the chain,
                                        ' gets the two symbol blocks.
                                        If bFirst Then
                                            ' The block is searched in the preferred symbol
                                            ' folder, then in the general one. In both, the path
                                            ' placeholder is replaced by the configured apps path;
                                            ' the preferred path is upper-cased first, so the
                                            ' placeholder is matched in upper case too. An empty
                                            ' name means the block was not found.
                                            Dim sBlkNamePF As String = TORTERIOAcTools.BlockNameToFullName(trans, doc, "GD_PF1neu",
                                                             New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath),
                                                      Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                                            If sBlkNamePF.Length > 0 Then
                                                Dim PointPFWCS As Point3d = PointBase3d0
                                                ' The first block sits on the base point, scaled by
                                                ' the drawing factor and turned to the picked
                                                ' direction.
                                                Dim oBlkRefPFId As ObjectId = TORTERIOAcTools.BlockRefInsert(trans, doc, blkTblRecSym, sBlkNamePF, PointPFWCS, layerIdDim, HMapDWGMassstab / 1000, dAngle, True, MsgTypes.All)
                                                If oBlkRefPFId.IsValid Then
                                                    CType(getObjectByObjectID(trans, oBlkRefPFId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockReference).Draw()
                                                End If
                                            Else
                                                TORTERIOMessaging.MessageAdd("Block 'GD_PF1neu' kann nicht gefunden werden", "TORTERIO.HMap.AppGlobal.createBemLaufmass", Nothing, MsgTypes.All, False, Nothing)
                                            End If
                                            Dim sBlkName1 As String = TORTERIOAcTools.BlockNameToFullName(trans, doc, "GD_L2Eneu",
                                                       New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath),
                                                          Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                                            If sBlkName1.Length > 0 Then
                                                Dim PointText As Point3d = ordOrdDim.TextPosition
                                                ' The second block is placed 0.95 scaled units from
                                                ' the first dimension's text position, in the
                                                ' direction opposite to the picked one, and is
                                                ' rotated like the text.
                                                Dim PointPF As Point3d = getPolarPoint(PointText, 0.95 * HMapDWGMassstab / 1000, dAngle + Math.PI)
                                                ordOrdDim.TextPosition = PointText
                                                Dim PointPFWCS As Point3d = PointPF
                                                Dim oBlkRefPFId As ObjectId = TORTERIOAcTools.BlockRefInsert(trans, doc, blkTblRecSym, sBlkName1, PointPFWCS, layerIdDim, HMapDWGMassstab / 1000, dAngle - Math.PI / 2, True, MsgTypes.All)
                                                If oBlkRefPFId.IsValid Then
                                                    CType(getObjectByObjectID(trans, oBlkRefPFId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockReference).Draw()
                                                End If
                                            Else
                                                TORTERIOMessaging.MessageAdd("Block 'GD_L2Eneu' kann nicht gefunden werden", "TORTERIO.HMap.AppGlobal.createBemLaufmass", Nothing, MsgTypes.All, False, Nothing)
                                            End If
                                        End If
                                    Else
                                        bContinue = False
                                    End If
                                End If
                                ' Cleared after every pass, including one that ended the loop, so
                                ' the blocks are inserted at most once.
                                bFirst = False
                            End While
                        End If
                    End If
                    ' The commit sits inside the inner Try, so an exception in the loop skips it
                    ' and the Finally disposal rolls everything back.
                    If Not trans Is Nothing Then trans.Commit()
                Else
                    TORTERIOMessaging.MessageAdd("Bemassungsstil '" & My.Settings.HMapDim_StyleNameLaufmass & "' nicht definiert", "TORTERIO.HMap.AppGlobal.createBemLaufmass", Nothing, MsgTypes.All, False, Nothing)
                End If
            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Bemassungserstellung", "TORTERIO.HMap.AppGlobal.createBemLaufmass", ex, MsgTypes.All, False, Nothing)
            Finally
                ' Runs on success, cancel and error alike, so the user is never left in the
                ' temporary UCS.
                doc.Editor.CurrentUserCoordinateSystem = CUCSPrev
            End Try
        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Bemassungsvoreinstellungen", "TORTERIO.HMap.AppGlobal.createBemLaufmass", ex, MsgTypes.All, False, Nothing)
        Finally
            ' The transaction is disposed before the document lock is released.
            If Not trans Is Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If Not docLock Is Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If Not doc Is Nothing Then doc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs the working overload on the current document inside its own lock and transaction, and
    ''' commits only when that overload returns True.
    ''' </summary>
    Public Overloads Shared Sub projectPolyTo3D()
        ' The last message id is recorded first so that, at the end, only messages raised during
        ' this run are shown.
        Dim lId As Long = MessagesLastID(MsgTypes.All)

        Dim doc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            doc = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
            docLock = doc.LockDocument
            trans = doc.TransactionManager.StartTransaction
            If projectPolyTo3D(doc, trans, False, False, -1, -1) Then trans.Commit()
        Catch ex As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, MsgTypes.All, False, Nothing)
        Finally
            If Not trans Is Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If Not docLock Is Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
        End Try
        ' Also runs after an error caught above, because that error is added as a message with a
        ' higher id.
        If MessagesLastID(MsgTypes.All) > lId Then MessagesShow(lId, MsgTypes.All, Nothing, False, False, False)
    End Sub
End Class
