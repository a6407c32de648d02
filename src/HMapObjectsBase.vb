' Adds the BricsCAD-only drawing logic of the HMap classes: fence signature lines along a border
' curve, interactive creation of cross-section views along an alignment, and the base settings of
' the profile diagram. Each drawing routine works inside the caller's open Transaction and writes
' into block definitions that are then placed as block references in model space. Fence lines are
' built once for each active scale, and each scale gets its own block. The cross-section routine
' asks its questions in a fixed order, and a failed step sets a flag that skips every later step.
' The profile part holds the scale factors and uses -999 to mean the value is computed
' automatically.
Imports System.ComponentModel
#If BRICSCAD Then
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry
#Else
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
#End If
Imports TORTERIO.TORTERIOAcadConn


Partial Public Class HMapObjects

#Region "Classes based on 'HMapObject' class"

#If BRICSCAD Then
    Partial Class HMapSigZaun
        Inherits HMapSigBase
        ''' <summary>
        ''' Draws the fence marks along pBorderObjID1 as one block reference for each scale and
        ''' records the references in pSigLines. It returns True when at least one reference was
        ''' added, and False when the border id is invalid or removing the old lines fails.
        ''' </summary>
        Private Function createSigLines(ByRef TrAct As Transaction, _
                                        ByRef AcadDoc As Document) As Boolean
            Dim pRes As Boolean = False
            With Me
                ' Without a valid border curve nothing is drawn and the result stays False.
                If .pBorderObjID1.IsValid Then
                    'delete if already exists
                    If Not deleteSigLines(TrAct, AcadDoc) Then Exit Function
                    If My.Settings.HMapDebugOutput Then AcSendMessage(vbCr & "Regen HMapObj: " & .Key, False, False, True)

                    ' The old id collection is disposed and replaced, so pSigLines only holds the
                    ' references made in this run.
                    If .pSigLines IsNot Nothing Then
                        .pSigLines.Dispose()
                        .pSigLines = Nothing
                    End If
                    .pSigLines = New ObjectIdCollection
                    Dim mBlockDef As BlockTableRecord = Nothing
                    'Defintion of Zaun-Element
                    Dim mScales As Double() = {AppGlobal.HMapDWGMassstab / 1000} 'define array of one Scale-Value (insert at true scale)
                    If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                        mScales = F_HMapScaleListEdit.getAnnoScales_asValueArray(AcadDoc.Database).ToArray
                    End If
                    Dim mSigVector As Vector3d
                    For Each mScale In mScales
                        ' Sample points are spaced pSigDist times the scale along the border.
                        ' Fewer than two points means this scale is skipped, with no block and no
                        ' reference for it.
                        Dim mPoints As Point3dCollection = CurveToPoints(TrAct, .pBorderObjID1, .pSigDist * mScale, True, False)
                        If (mPoints Is Nothing) OrElse (Not (mPoints.Count >= 2)) Then Continue For
                        Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                        Dim BorderCurve As Curve = getObjectByObjectID(TrAct, .pBorderObjID1, OpenMode.ForRead)
                        Dim lyerSigLine As ObjectId = createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_ZaunSigLineLayer, My.Settings.HMapSig_ZaunSigLineLayerColor, -1, 0, "", True, True, 0)
                        Dim lyerRefObj As ObjectId = createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0, "", True, True, 0)
                        ' These angles are in radians. The two π/8 values (22.5°) give the two
                        ' arms of the V shape used by the double-mark modes.
                        Dim mAngleInDeg As Double = 0.0
                        Dim mAngleInDeg_da As Double = System.Math.PI / 8
                        Dim mAngleInDeg_dbAsNegVal As Double = -System.Math.PI / 8

                        ' Types 0 and 3 turn the mark π/2 from the curve direction returned by
                        ' CurvePointAngle. All other types use 3π/2, which is the opposite side of
                        ' the curve.
                        Select Case .pCalcType
                            Case 0, 3 'Senkrecht auf Bezug
                                mAngleInDeg = System.Math.PI / 2
                            Case Else
                                mAngleInDeg = System.Math.PI + (System.Math.PI / 2)
                        End Select
                        For i As Integer = 0 To mPoints.Count - 1
                            ' Each mark starts on the curve and runs pSigDist2 times the scale in
                            ' the chosen direction.
                            Dim mAngle_plus_add As Double = CurvePointAngle(BorderCurve, mPoints(i)) + mAngleInDeg
                            Dim mpnt1 As Point3d = mPoints(i)
                            Dim mpnt2 As Point3d = getPolarPoint(mPoints(i), .pSigDist2 * mScale, mAngle_plus_add)
                            Dim lneSigAdd As New Line(mpnt1, mpnt2)
                            If Not lneSigAdd Is Nothing Then
                                ' The first mark of a scale creates the block definition and
                                ' places its reference at that mark's start point. That point,
                                ' stored in mSigVector, becomes the block's origin.
                                If mBlockDef Is Nothing Then
                                    ' The block name combines the border curve's handle in hex
                                    ' with the scale, so each scale of each border gets its own
                                    ' definition.
                                    Dim mBlockNameNew As String = TORTERIO.HMap.HMapObjects.HMapSigBase.CreateBlockName("HMapZaun", Hex(BorderCurve.Handle.Value), mScale)
                                    mBlockDef = HMapObjects.HMapSigBase.createBlockDef(TrAct, AcadDoc.Database, mBlockNameNew, AcadDoc.Database.Insunits, Nothing, True)
                                    mSigVector = lneSigAdd.StartPoint.GetAsVector
                                    'Create Blockreference
                                    Dim mBlRef As New BlockReference(lneSigAdd.StartPoint(), mBlockDef.ObjectId)
                                    If lyerSigLine.IsValid Then mBlRef.LayerId = lyerSigLine
                                    .pSigLines.Add(ModelSpace.AppendEntity(mBlRef))
                                    TrAct.AddNewlyCreatedDBObject(mBlRef, True)
                                    If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                                        F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, mBlRef, mScale)
                                    End If
                                End If
                                ' Every mark, including the first one, is shifted by -mSigVector
                                ' so the block geometry is relative to the insertion point.
                                ' Without this shift the marks would be offset twice once the
                                ' reference is placed.
                                lneSigAdd.TransformBy(Matrix3d.Displacement(mSigVector.Negate))
                                If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                                    ' Under annotative scaling the block content is stored at unit
                                    ' size. For example, at scale 0.5 and pSigDist2 2, the line is
                                    ' 1 long in the model and is scaled back to 2 inside the
                                    ' block.
                                    lneSigAdd.TransformBy(Matrix3d.Scaling(1 / mScale, Point3d.Origin))
                                End If
                                lneSigAdd.LayerId = lyerRefObj
                                ' The definition may come back opened for read, and AppendEntity
                                ' needs it opened for write.
                                If Not mBlockDef.IsWriteEnabled Then mBlockDef.UpgradeOpen()
                                If .pCalcType = 3 OrElse .pCalcType = 4 Then
                                    ' Types 3 and 4 draw a V: a clone is turned by -π/8 and the
                                    ' original by +π/8, both about the shared start point, and
                                    ' both go into the block.
                                    Dim lneSigAdd_mirrored As Line = CType(lneSigAdd.Clone, Line)
                                    lneSigAdd_mirrored.TransformBy(Matrix3d.Rotation(mAngleInDeg_dbAsNegVal, Vector3d.ZAxis, lneSigAdd.StartPoint))
                                    lneSigAdd.TransformBy(Matrix3d.Rotation(mAngleInDeg_da, Vector3d.ZAxis, lneSigAdd.StartPoint))
                                    mBlockDef.AppendEntity(lneSigAdd)
                                    TrAct.AddNewlyCreatedDBObject(lneSigAdd, True)
                                    mBlockDef.AppendEntity(lneSigAdd_mirrored)
                                    TrAct.AddNewlyCreatedDBObject(lneSigAdd_mirrored, True)
                                Else
                                    mBlockDef.AppendEntity(lneSigAdd)
                                    TrAct.AddNewlyCreatedDBObject(lneSigAdd, True)
                                End If

                            End If
                            ' Type 2 flips the side for each point. Point 0 uses 3π/2, point 1
                            ' uses 5π/2 (which is π/2), point 2 uses 3π/2 again, and so on.
                            If .pCalcType = 2 Then mAngleInDeg += System.Math.PI
                        Next
                        ' This is re-evaluated after each scale, so it is True once any scale has
                        ' produced a reference.
                        pRes = .pSigLines IsNot Nothing AndAlso .pSigLines.Count > 0
                        ' Resetting the definition forces the next scale to create a new block and
                        ' a new reference.
                        mBlockDef = Nothing
                    Next
                    If My.Settings.HMapDebugOutput Then AcSendMessage(" finished", True, False, True)
                End If
            End With
            Return pRes
        End Function

        ''' <summary>
        ''' Writes the current calculation type and both distances as user-setting defaults. It
        ''' returns False if assigning or saving throws.
        ''' </summary>
        Public Function savePropertiesAsDefaults() As Boolean
            Dim pRes As Boolean = True
            Try
                My.Settings.HMapSig_ZaunCalcType = Me.pCalcType
                My.Settings.HMapSig_ZaunDist = Me.pSigDist
                My.Settings.HMapSig_ZaunDist2 = Me.pSigDist2
                My.Settings.Save()
            Catch ex As Exception
                pRes = False
            End Try
            Return pRes
        End Function

        ''' <summary>
        ''' Same as the instance version, but takes the fence object as a parameter so it can be
        ''' called without an instance.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults(ByRef ZaunObj As HMapObjects.HMapSigZaun) As Boolean
            Dim pRes As Boolean = True
            Try
                My.Settings.HMapSig_ZaunCalcType = ZaunObj.pCalcType
                My.Settings.HMapSig_ZaunDist = ZaunObj.pSigDist
                My.Settings.HMapSig_ZaunDist2 = ZaunObj.pSigDist2
                My.Settings.Save()
            Catch ex As Exception
                pRes = False
            End Try
            Return pRes
        End Function

        ''' <summary>
        ''' Loads the three fence values back from the user settings. It always returns True,
        ''' because nothing here is caught or checked.
        ''' </summary>
        Public Function getDefaults() As Boolean
            pCalcType = My.Settings.HMapSig_ZaunCalcType
            pSigDist = My.Settings.HMapSig_ZaunDist
            pSigDist2 = My.Settings.HMapSig_ZaunDist2
            Return True
        End Function

    End Class

#End If
#If BRICSCAD Then
    Partial Public Class HMapCrossSections
        Inherits HMapObjectBase

        ''' <summary>
        ''' -1 marks every station, width and diagram distance as unset. createNew reads these
        ''' values to choose the defaults it offers in its prompts.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
            Me.pStartStation = -1
            Me.pEndStation = -1
            Me.pIntervalDistance = -1
            Me.pWidthLeft = -1
            Me.pWidthRight = -1
            Me.pDiagramDistX = -1
            Me.pDiagramDistY = -1
        End Sub

        ''' <summary>
        ''' Releases the id collection of the dependent objects before the base class cleanup runs.
        ''' </summary>
        Public Sub myFinalizes()
            If pSlaveObjectIDs IsNot Nothing Then
                pSlaveObjectIDs.Dispose()
                pSlaveObjectIDs = Nothing
            End If
            MyBase.myFinalize()
        End Sub

        ''' <summary>
        ''' Sets every value back to the -1 "unset" marker used by the constructor.
        ''' </summary>
        Public Function getDefaults() As Boolean
            Dim pRes As Boolean = True
            Try
                Me.pStartStation = -1
                Me.pEndStation = -1
                Me.pIntervalDistance = -1
                Me.pWidthLeft = -1
                Me.pWidthRight = -1
                Me.pDiagramDistX = -1
                Me.pDiagramDistY = -1
            Catch ex As Exception
                pRes = False
            End Try
            Return pRes
        End Function

        ''' <summary>
        ''' Asks the user for an alignment polyline, a station range, an interval, two widths and a
        ''' base point. It then builds a block holding one cross-section for each station, sampled
        ''' against the terrain models found in the drawing. It returns Nothing only when no
        ''' polyline was chosen; in every other case it returns the object in whatever state the
        ''' steps reached.
        ''' </summary>
        Public Shared Function createNew(ByRef TrAct As Transaction, _
                                         ByRef AcadDoc As Document) As HMapCrossSections
            Dim pNewCrossSections As HMapCrossSections = Nothing
            Dim bolRes As Boolean = True
            Dim sKey As String = ""
            Dim polOrig As Curve = Nothing
            Dim polProjected As Curve = Nothing

            'select the alignment-curve
            polOrig = selectSingleCurve(TrAct, AcadDoc, vbCr & "Achse wählen: ", OpenMode.ForRead, False)
            ' Only objects whose type name contains "POLY" (any letter case) are accepted as the
            ' alignment. A Nothing selection stops the check before the name is read.
            If Not polOrig Is Nothing AndAlso polOrig.AcadObject.ObjectName.ToUpper Like "*POLY*" Then
                'create new in case alignment was selected
                polProjected = polOrig.GetProjectedCurve(New Plane, New Vector3d(0, 0, 1))
                Dim mType As Type = GetType(HMapCrossSections)
                pNewCrossSections = New HMapCrossSections(mType)
                ' Only the start and end heights are compared. Sloped vertices in between do not
                ' trigger the warning.
                If Math.Abs(polOrig.StartPoint.Z - polOrig.EndPoint.Z) > 0.0001 Then
                    AcSendMessage(vbCrLf & "Das Achselement sollte auf Z=0 gezeichnet sein, anderenfalls kommen ungültige Längen im Profil zustande", True, False, True)
                End If
                bolRes = True
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein od. kein gültiges Element für Achse gewählt, Funktion abgebrochen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                bolRes = False
            End If


            Dim mPDO As PromptDistanceOptions
            If bolRes Then
                'request start of calculation with station
                mPDO = New PromptDistanceOptions("Start der Intervallrechnung bei Station: ")
                mPDO.UseDefaultValue = True
                mPDO.AllowNegative = False
                mPDO.AllowNone = False
                mPDO.AllowZero = True
                ' A new object still holds -1 here, so the default offered is station 0. A stored
                ' value past the end of the curve also falls back to 0.
                If pNewCrossSections.pStartStation < 0 Then
                    mPDO.DefaultValue = 0
                ElseIf pNewCrossSections.pStartStation > polProjected.GetDistanceAtParameter(polProjected.EndParam) Then
                    mPDO.DefaultValue = 0
                Else
                    mPDO.DefaultValue = pNewCrossSections.pStartStation
                End If

                Dim mPrR As PromptDoubleResult = AcadDoc.Editor.GetDistance(mPDO)
                ' The start must lie strictly before the end of the curve. A cancel, or a value
                ' equal to or greater than the length, stops the whole function.
                If Not (mPrR) Is Nothing AndAlso (mPrR.Status = PromptStatus.OK AndAlso mPrR.Value < polProjected.GetDistanceAtParameter(polProjected.EndParam)) Then
                    pNewCrossSections.pStartStation = mPrR.Value
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Eingabe für Start/Station der Intervallrechnung ungültig, Funktion abgebrochen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                    bolRes = False
                End If
            End If

            Dim mPDO2 As PromptDistanceOptions
            If bolRes Then
                'request end of calculation with station
                mPDO2 = New PromptDistanceOptions("Ende der Intervallrechnung bei Station: ")
                mPDO2.UseDefaultValue = True
                mPDO2.AllowNegative = False
                mPDO2.AllowNone = False
                mPDO2.AllowZero = False
                ' The default end is the full 2D length of the alignment. The value entered may
                ' equal that length but may not exceed it.
                If pNewCrossSections.pEndStation < 0 Then
                    mPDO2.DefaultValue = polProjected.GetDistanceAtParameter(polProjected.EndParam) 'set it to end of polyline
                ElseIf pNewCrossSections.pEndStation > polProjected.GetDistanceAtParameter(polProjected.EndParam) Then
                    mPDO2.DefaultValue = polProjected.GetDistanceAtParameter(polProjected.EndParam) 'set it to end of polyline
                Else
                    mPDO2.DefaultValue = pNewCrossSections.pEndStation
                End If
                Dim mPrR As PromptDoubleResult = AcadDoc.Editor.GetDistance(mPDO2)
                ' Unlike the start, the end may be equal to the curve length.
                If Not (mPrR) Is Nothing AndAlso (mPrR.Status = PromptStatus.OK AndAlso mPrR.Value <= polProjected.GetDistanceAtParameter(polProjected.EndParam)) Then
                    pNewCrossSections.pEndStation = mPrR.Value
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Eingabe für Ende/Station der Intervallrechnung ungültig, Funktion abgebrochen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                    bolRes = False
                End If
            End If


            'request distance between cross-sections
            Dim mPDO3 As PromptDistanceOptions
            If bolRes Then
                mPDO3 = New PromptDistanceOptions("Abstand Querprofile auf Achse: ")
                mPDO3.UseDefaultValue = True
                mPDO3.AllowNegative = False
                mPDO3.AllowNone = False
                mPDO3.AllowZero = False
                ' AllowZero and AllowNegative are False, so the interval is strictly positive. The
                ' station loop below depends on this to move forward.
                If pNewCrossSections.pIntervalDistance < 0 Then
                    mPDO3.DefaultValue = 10 'set it to 10
                Else
                    mPDO3.DefaultValue = pNewCrossSections.pIntervalDistance
                End If
                Dim mPrR As PromptDoubleResult = AcadDoc.Editor.GetDistance(mPDO3)
                If Not (mPrR) Is Nothing AndAlso mPrR.Status = PromptStatus.OK Then
                    pNewCrossSections.pIntervalDistance = mPrR.Value
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Eingabe für Intervall ungültig, Funktion abgebrochen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                    bolRes = False
                End If
            End If


            'request width for left-side of cross-sections
            Dim mPDO4 As PromptDistanceOptions
            If bolRes Then
                mPDO4 = New PromptDistanceOptions("Breite links: ")
                mPDO4.UseDefaultValue = True
                mPDO4.AllowNegative = False
                mPDO4.AllowNone = False
                mPDO4.AllowZero = False
                ' Widths of 0 or less count as unset and are offered as 10.
                If pNewCrossSections.pWidthLeft <= 0 Then
                    mPDO4.DefaultValue = 10 'set it to 10
                Else
                    mPDO4.DefaultValue = pNewCrossSections.pWidthLeft
                End If
                Dim mPrR As PromptDoubleResult = AcadDoc.Editor.GetDistance(mPDO4)
                If Not (mPrR) Is Nothing AndAlso mPrR.Status = PromptStatus.OK Then
                    pNewCrossSections.pWidthLeft = mPrR.Value
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Eingabe für Breite links ungültig, Funktion abgebrochen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                    bolRes = False
                End If
            End If


            'request width for right-side of cross-sections
            Dim mPDO5 As PromptDistanceOptions
            If bolRes Then
                mPDO5 = New PromptDistanceOptions("Breite rechts: ")
                mPDO5.AllowNegative = False
                mPDO5.AllowNone = False
                mPDO5.AllowZero = False
                mPDO5.UseDefaultValue = True
                If pNewCrossSections.pWidthRight <= 0 Then
                    mPDO5.DefaultValue = 10 'set it to 10
                Else
                    mPDO5.DefaultValue = pNewCrossSections.pWidthRight
                End If
                Dim mPrR As PromptDoubleResult = AcadDoc.Editor.GetDistance(mPDO5)
                If Not (mPrR) Is Nothing AndAlso mPrR.Status = PromptStatus.OK Then
                    pNewCrossSections.pWidthRight = mPrR.Value
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Eingabe für Breite rechts ungültig, Funktion abgebrochen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                    bolRes = False
                End If
            End If


            'request insertion-point of the diagramm
            If bolRes Then
                ' The flag is cleared first, so an empty or cancelled point input stops the
                ' remaining steps.
                bolRes = False
                Dim mInputPoint As Point3d = New Point3d
                Dim mInsValid As Boolean = False
                getPoint(AcadDoc.Editor, vbCr & "Basispunkt des Profils: ", mInputPoint, mInsValid, -1, False)
                If mInsValid Then
                    ' The picked point is converted to world coordinates, because the block
                    ' reference below is placed in WCS.
                    mInputPoint = getWcsPoint(AcadDoc, mInputPoint)
                    mInputPoint = New Point3d(mInputPoint.X, mInputPoint.Y, 0) 'always flat (should be already flat, but let's be precise here)
                    pNewCrossSections.pInsPnt = mInputPoint
                    bolRes = True
                End If
            End If

            If bolRes Then
                'set diagram-distance-values (fixed here, because user has no access to these values
                'this may change, because just now - diagramm relies to some fixed values
                pNewCrossSections.pDiagramDistX = 10
                ' Both diagram distances are fixed at 10 and are not asked from the user.
                pNewCrossSections.pDiagramDistY = 10
            End If


            Dim mBlockDef As BlockTableRecord = Nothing
            If bolRes Then
                ' For a freshly constructed object this id is not expected to be valid, so the
                ' else branch, which creates a new block, is the path normally taken.
                If pNewCrossSections.ObjID.IsValid Then
                    'delete all sub-objects of existing reference
                    Dim mBlRef As BlockReference = TrAct.GetObject(pNewCrossSections.ObjID, OpenMode.ForRead)
                    mBlockDef = TrAct.GetObject(mBlRef.BlockTableRecord, OpenMode.ForWrite)
                    ' Reusing an existing reference means erasing everything inside its
                    ' definition, so the sections are redrawn into an empty block.
                    For Each item As ObjectId In mBlockDef
                        If item.IsValid AndAlso Not item.IsErased Then
                            TrAct.GetObject(item, OpenMode.ForWrite).Erase()
                        End If
                    Next
                Else
                    'create block-definition
                    mBlockDef = New BlockTableRecord
                    ' The definition name ends in a timestamp, so running this again on the same
                    ' alignment gives a new, different block name.
                    mBlockDef.Name = CreateBlockDefName(polOrig.Handle.ToString)
                    CType(TrAct.GetObject(AcadDoc.Database.BlockTableId, OpenMode.ForWrite), BlockTable).Add(mBlockDef)
                    TrAct.AddNewlyCreatedDBObject(mBlockDef, True)

                    'create blockreference
                    Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                    Dim mBlRef As New BlockReference(pNewCrossSections.pInsPnt, mBlockDef.ObjectId)
                    Dim mLayer As ObjectId = createLayer(TrAct, AcadDoc.Database, My.Settings.HMapCrossSectionView_Layer, _
                                                     7, -1, 0, "", True, True, 0)
                    If mLayer.IsValid Then
                        mBlRef.LayerId = mLayer
                    End If
                    ModelSpace.AppendEntity(mBlRef)
                    TrAct.AddNewlyCreatedDBObject(mBlRef, True)
                    ' The new reference id is stored, so the object points to the block it owns.
                    pNewCrossSections.pObjID = mBlRef.ObjectId
                End If
            End If


            'define list of cross-sections (to be integrated in block)
            Dim mQPColl As Generic.SortedList(Of Double, HMapCrossSections.QPCrossSectionItem) = New Generic.SortedList(Of Double, HMapCrossSections.QPCrossSectionItem)
            If bolRes Then
                Dim mAxisCurve As Curve = polProjected
                'calculate stations-distances
                Dim mMaxDist As Double = mAxisCurve.GetDistanceAtParameter(mAxisCurve.EndParam)
                Dim mStationStart As Double = pNewCrossSections.pStartStation
                Dim mStationEnd As Double = pNewCrossSections.pEndStation
                If mStationEnd > mMaxDist Then mStationEnd = mMaxDist
                Dim mCount As Integer = 0
                ' The loop runs from the start station to the end station, clamped to the curve
                ' length, in steps of the interval. For example, start 0, end 25 and interval 10
                ' give stations 0, 10 and 20; the end station is reached only when it is a whole
                ' multiple of the interval away.
                For StationActual As Double = mStationStart To mStationEnd Step pNewCrossSections.pIntervalDistance
                    If StationActual <= mMaxDist Then
                        Dim mQPSec As HMapCrossSections.QPCrossSectionItem
                        Try
                            ' If building a section throws, the error is reported and that station
                            ' is skipped. mCount only counts sections that were built, so their
                            ' indexes stay continuous.
                            mQPSec = New HMapCrossSections.QPCrossSectionItem(mAxisCurve, mCount, StationActual, pNewCrossSections.pWidthLeft, pNewCrossSections.pWidthRight)
                            If Not mQPSec Is Nothing Then
                                mQPColl.Add(StationActual, mQPSec)
                                mCount += 1
                            End If
                        Catch ex As Exception
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung QPCrossSectionItem für Station " & StationActual.ToString, ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                        End Try
                    End If
                Next
                ' Without at least one section nothing else is drawn.
                bolRes = mQPColl.Count > 0
            End If
            Dim mDgmIDs As ObjectIdCollection = Nothing
            If bolRes Then
                'find loaded dgms with location
                mDgmIDs = HMapDGM.getDgms(AcadDoc, TrAct)
                If Not mDgmIDs Is Nothing AndAlso mDgmIDs.Count > 0 Then
                    For Each qps As HMapCrossSections.QPCrossSectionItem In mQPColl.Values
                        qps.setDgmIDs(mDgmIDs)
                    Next
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine DGM's in der aktuellen DWG gefunden, Funktion abgebrochen.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                    bolRes = False
                End If
            End If
            If bolRes Then
                For Each qps As HMapCrossSections.QPCrossSectionItem In mQPColl.Values
                    ' Diagrams are only drawn for sections whose lines on the alignment were
                    ' created successfully.
                    If qps.createQPLinesOnAlignment(TrAct, mBlockDef, pNewCrossSections.pInsPnt) Then
                        qps.createDiagrams(TrAct, mBlockDef)
                    End If
                Next
            End If

            ' Only the projected copy is disposed here. The selected original curve belongs to the
            ' transaction.
            If polProjected IsNot Nothing Then polProjected.Dispose()
            Return pNewCrossSections
        End Function

        ''' <summary>
        ''' The key combines the handle with the current time down to ten-thousandths of a second,
        ''' so two calls give different keys unless they happen within the same tick.
        ''' </summary>
        Public Shared Function CreateKeyPrim(ByVal HandleStr As String) As String
            Return "HMapCrossSV$" & HandleStr & "$" & Format(Now, "yyyyMMddHHmmssffff")
        End Function

        ''' <summary>
        ''' Uses the same prefix and timestamp format as CreateKeyPrim, but is fed the alignment
        ''' handle.
        ''' </summary>
        Public Shared Function CreateBlockDefName(ByVal AlignmentHandleStr As String) As String
            Return "HMapCrossSV$" & AlignmentHandleStr & "$" & Format(Now, "yyyyMMddHHmmssffff")
        End Function
    End Class

#End If
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

#If BRICSCAD Then
        ''' <summary>
        ''' Returns the internal station list itself, not a copy, so callers inside the assembly can
        ''' change it.
        ''' </summary>
        Friend ReadOnly Property Stations() As Generic.SortedList(Of Double, HMapProfile.HMapProfilePoint)
            Get
                Return pStations
            End Get
        End Property

#End If
        ''' <summary>
        ''' -999 for the base height and the maximum height means "compute automatically". All scale
        ''' factors start at 1, and the "Prev" fields start equal to the current values.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
            pBaseHeight = -999
            pScaleAll = 1
            pScaleX = 1
            pScaleY = 1
            pStationBaseOffset = 0
            pBlRefTEXT1 = ""
            pBlRefTEXT2 = ""
            pBandOffset = 0
            pBandBaseBlockName = ""
            pBandPntBlockNameDGM = ""
            pBandPntBlockNameLTG = ""
            pBandPntBlockNameINTERVAL = ""
            pProfileIndex = 0
            pProfileLayer = ""
            pQuerProfilHandles = ""
            pBaseHeightPrev = -999
            pScaleAllPrev = 1
            pScaleXPrev = 1
            pScaleYPrev = 1
            pBandLabelType = 1
            pSectionPoint_AddDistY = 0
            pSectionPoint_BlockName = ""
            pSectionPoint_BlockPosition = 0
            pSectionPoint_SourceCurveLayer = ""
            pProfileElevMaxManual = -999
        End Sub

        ''' <summary>
        ''' Disposes the dependent ids and empties the station list before the base class cleanup
        ''' runs.
        ''' </summary>
        Public Sub myFinalizes()
            If pSlaveObjectIDs IsNot Nothing Then
                pSlaveObjectIDs.Dispose()
                pSlaveObjectIDs = Nothing
            End If
            If pStations IsNot Nothing Then
                pStations.Clear()
                pStations = Nothing
            End If
            MyBase.myFinalize()
        End Sub


        <Browsable(False)> _
        Public Overridable Property InsPnt() As Point3d
            Get
                Return pInsPnt
            End Get
            Set(ByVal value As Point3d)
                pInsPnt = value
            End Set
        End Property

        ''' <summary>
        ''' base-height to pane Y = 0
        ''' </summary>
        <Browsable(True), _
                            DefaultValue(-999), _
                            DisplayName("Basishöhe"), _
                            Description("Höhenangabe, welche Höhe im Diagramm-Y = 0 gelten soll (bei Angabe -999 wird automatisch gerechnet)"), _
                            Category("HMapProfil-allgemein")> _
        Public Overridable Property BaseHeight() As Double
            Get
                Return pBaseHeight
            End Get
            Set(ByVal value As Double)
                pBaseHeight = value
            End Set
        End Property

        ''' <summary>
        ''' manual set profile-elevation to max-height, can differs from 'BaseHeight'
        '''  <para>just has meaning when profile-elevation should be extended</para>
        ''' </summary>
        <Browsable(True), _
                            DefaultValue(-999), _
                            DisplayName("Max-Höhe"), _
                            Description("Höhenangabe, bis wohin das Diagramm (Höhenwert) erweitert werden soll (bei Angabe -999 wird automatisch gerechnet)"), _
                            Category("HMapProfil-allgemein")> _
        Public Overridable Property ProfileElevMaxManual() As Double
            Get
                Return pProfileElevMaxManual
            End Get
            Set(ByVal value As Double)
                pProfileElevMaxManual = value
            End Set
        End Property

        ''' <summary>
        ''' scale-factor for whole diagram in model-space
        ''' </summary>
        <Browsable(True), _
                            DefaultValue(1.0), _
                            DisplayName("Skalierung gesamt"), _
                            Description("Skalierfaktor des Diagramms im Modellbereich"), _
                            Category("HMapProfil-Maßstab")> _
        Public Overridable Property ScaleAll() As Double
            Get
                Return pScaleAll
            End Get
            Set(ByVal value As Double)
                ' Values of 0 or less are ignored without notice, so the factor always stays
                ' positive.
                If value > 0 Then pScaleAll = value
            End Set
        End Property


        <Browsable(False)> _
        Public Overridable Property ScaleX() As Double
            Get
                Return pScaleX
            End Get
            Set(ByVal value As Double)
                ' Same rule as ScaleAll: a value of 0 or less leaves the factor unchanged.
                If value > 0 Then pScaleX = value
            End Set
        End Property

        <Browsable(False)> _
        Public Overridable Property ScaleY() As Double
            Get
                Return pScaleY
            End Get
            Set(ByVal value As Double)
                If value > 0 Then pScaleY = value
            End Set
        End Property

        <Browsable(True), _
            DefaultValue(1000.0), _
            DisplayName("Maßstab Länge"), _
            Description("Längenmaßstab 1:xxx"), _
            Category("HMapProfil-Maßstab")> _
        Public Overridable Property MassstabX() As Double
            Get
                ' The length scale shown to the user is derived from the X factor. For example,
                ' pScaleX 1 shows 1000 (1:1000), and entering 500 stores pScaleX = 2.
                Return 1000 / pScaleX
            End Get
            Set(ByVal value As Double)
                If value > 0 Then
                    pScaleX = 1000 / value
                Else
                    ' Invalid input shows a message box and leaves the X factor unchanged, which
                    ' also avoids dividing by zero.
                    MsgBox("Ungültiger Wert, muß > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                End If
            End Set
        End Property

    End Class

#End Region


End Class
