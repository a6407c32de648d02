' Draws and stores hatch-like signature lines: a stair signature fills the space between two
' border curves with cross lines, and a fence signature is built on a single border curve. For
' stairs, createSigLines projects both borders onto pPlaneXY and steps along a reference chord at
' a fixed spacing. At each step it joins the two borders with a line, and all these lines go into
' one block definition with a single reference in model space. For fences, the user picks a curve
' in createSig, then saveCacheData regenerates the lines and writes the parameters as XData on the
' border and on each line. getCacheData later reads those parameters back from the first signature
' line. The defaults, the two layer names and the debug switch come from My.Settings.
Imports System.ComponentModel
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsSystem
Imports Autodesk.AutoCAD.Interop.Common

Imports TORTERIO.TORTERIOAcadTextLesbar
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcJigs
Imports TORTERIO.TORTERIOAcadConn

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIODkmTools
Imports TORTERIO.HMap.clsHMapData

Partial Public Class HMapObjects

    Partial Public Class HMapSigTreppe
        Inherits HMapSigBase

        ''' <summary>
        ''' Writes the current calculation type and step distance to the user settings so new stair
        ''' signatures start with them; any failure, including in Save, gives False instead of an
        ''' exception.
        ''' </summary>
        Public Function savePropertiesAsDefaults() As Boolean
            Dim FuncOK As Boolean = True
            Try
                My.Settings.HMapSig_TreppeType() = pCalcType
                My.Settings.HMapSig_TreppeDist() = pDist
                My.Settings.Save()
            Catch ex As System.Exception
                FuncOK = False
            End Try
            Return FuncOK
        End Function

        ''' <summary>
        ''' Shared variant of the method above that reads the values from the given object instead
        ''' of Me.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults(ByRef TreppeObj As HMapSigTreppe) As Boolean
            Dim FuncOK As Boolean = True
            Try
                My.Settings.HMapSig_TreppeType() = TreppeObj.pCalcType
                My.Settings.HMapSig_TreppeDist() = TreppeObj.pDist
                My.Settings.Save()
            Catch ex As System.Exception
                FuncOK = False
            End Try
            Return FuncOK
        End Function

        ''' <summary>
        ''' Loads the two stored defaults into this instance and always reports True, since no read
        ''' is checked.
        ''' </summary>
        Public Function getDefaults() As Boolean
            Me.pCalcType = My.Settings.HMapSig_TreppeType()
            Me.pDist = My.Settings.HMapSig_TreppeDist()
            Return True
        End Function

        ''' <summary>
        ''' Rebuilds the stair lines between both borders and returns True only when at least one
        ''' line was written into the block.
        ''' </summary>
        Private Function createSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            Dim FuncOK = False

            ' Both borders must be valid and the old lines erased first; otherwise nothing is
            ' generated and the result stays False.
            If Me.pBorderObjID1.IsValid AndAlso Me.pBorderObjID2.IsValid AndAlso Me.deleteSigLines(TrAct, AcadDoc) Then
                If My.Settings.HMapDebugOutput Then
                    AcSendMessage(String.Concat(vbCr, "Regen HMapObj: ", Me.Key), bSpace:=False, bTrim:=False)
                End If
                ' The collection is disposed and replaced, so it ends up holding only the block
                ' reference created below.
                If Not pSigLines Is Nothing Then
                    pSigLines.Dispose()
                    pSigLines = Nothing
                End If
                pSigLines = New ObjectIdCollection

                Dim SigBlock As BlockTableRecord = Nothing
                Dim BasePoint As Point3d, BaseVector As Vector3d

                ' The projected copies are used so that borders with elevation or Z values still
                ' intersect in one plane; they are not database-resident and are disposed at the
                ' end.
                Dim Crv1 As Curve = CType(TrAct.GetObject(Me.pBorderObjID1, OpenMode.ForRead), Curve).GetOrthoProjectedCurve(pPlaneXY)
                Dim Crv2 As Curve = CType(TrAct.GetObject(Me.pBorderObjID2, OpenMode.ForRead), Curve).GetOrthoProjectedCurve(pPlaneXY)

                Dim Crv1Pt1 As Point3d = Crv1.StartPoint
                Dim Crv1Pt2 As Point3d = Crv1.EndPoint
                Dim Crv2Pt1 As Point3d = Crv2.StartPoint
                Dim Crv2Pt2 As Point3d = Crv2.EndPoint

                ' Turns border 2 around when its end lies nearer to border 1's start. For example,
                ' with Crv1Pt1 at (0,0) and border 2 running from (10,5) to (0,5), the distances
                ' 11.2 > 5 swap its points, so paired start and end points lie on the same side.
                If Crv1Pt1.DistanceTo(Crv2Pt1) > Crv1Pt1.DistanceTo(Crv2Pt2) Then
                    Crv2Pt1 = Crv2.EndPoint
                    Crv2Pt2 = Crv2.StartPoint
                End If

                ' Midpoints of the paired start points and of the paired end points, flattened to
                ' Z = 0; they form the middle reference chord for type 2.
                Dim MidPt1 As New Point3d((Crv1Pt1.X + Crv2Pt1.X) / 2.0, (Crv1Pt1.Y + Crv2Pt1.Y) / 2.0, 0.0)
                Dim MidPt2 As New Point3d((Crv1Pt2.X + Crv2Pt2.X) / 2.0, (Crv1Pt2.Y + Crv2Pt2.Y) / 2.0, 0.0)

                Dim SigPt1 As Point3d, SigPt2 As Point3d

                Dim pStepDist As Double = pDist

                ' 0 steps along border 1's chord, 1 along border 2's chord, 2 along the middle
                ' chord.
                Select Case pCalcType
                    Case 0
                        SigPt1 = Crv1Pt1
                        SigPt2 = Crv1Pt2
                    Case 1
                        SigPt1 = Crv2Pt1
                        SigPt2 = Crv2Pt2
                    Case 2
                        SigPt1 = MidPt1
                        SigPt2 = MidPt2
                End Select

                Dim lineCollection As New DBObjectCollection
                Dim DataLen As Double = SigPt1.DistanceTo(SigPt2)
                ' The remainder of the chord length is split evenly onto both ends. With DataLen
                ' 10 and pDist 3, Rest is 1, so stations fall at 0.5, 3.5, 6.5 and 9.5.
                Dim Rest As Double = DataLen Mod pStepDist
                Dim lineAngle As Double = SigPt1.GetVectorTo(SigPt2).AngleOnPlane(pPlaneXY)
                For i = Rest / 2.0 To DataLen Step pDist
                    Dim CalcPt1 As Point3d = getPolarPoint(SigPt1, i, lineAngle)
                    ' A 0.1-long helper at right angles to the chord; only its direction matters,
                    ' because the intersections below extend it without limit.
                    Dim CalcPt2 As Point3d = getPolarPoint(CalcPt1, 0.1, lineAngle + Math.PI / 2.0)
                    Dim newLine As New Line(CalcPt1, CalcPt2)
                    lineCollection.Add(newLine)
                Next

                Dim signedLines As New DBObjectCollection
                If lineCollection.Count > 0 Then
                    For Each tmpLine As Line In lineCollection
                        Dim ints1 As New Point3dCollection
                        ' ExtendThis intersects the unbounded line through the helper with the
                        ' real extent of each projected border.
                        tmpLine.IntersectWith(Crv1, Intersect.ExtendThis, ints1, IntPtr.Zero, IntPtr.Zero)
                        Dim ints2 As New Point3dCollection
                        tmpLine.IntersectWith(Crv2, Intersect.ExtendThis, ints2, IntPtr.Zero, IntPtr.Zero)
                        ' A station whose perpendicular misses either border yields no signature
                        ' line.
                        If ints1.Count > 0 AndAlso ints2.Count > 0 Then
                            Dim Crv1XPt As Point3d = ints1(0), Crv2XPt As Point3d = ints2(0)
                            ' With several hits, the hit on border 1 farthest from border 2's
                            ' first hit is kept; the next loop then keeps the hit on border 2
                            ' farthest from that point.
                            For i = 1 To ints1.Count - 1
                                If Crv2XPt.DistanceTo(Crv1XPt) < Crv2XPt.DistanceTo(ints1(i)) Then
                                    Crv1XPt = ints1(i)
                                End If
                            Next
                            For i = 1 To ints2.Count - 1
                                If Crv1XPt.DistanceTo(Crv2XPt) < Crv1XPt.DistanceTo(ints2(i)) Then
                                    Crv2XPt = ints2(i)
                                End If
                            Next
                            signedLines.Add(New Line(Crv1XPt, Crv2XPt))
                        End If
                        ' The helper is never added to the database, so it is disposed here.
                        tmpLine.Dispose()
                    Next
                End If

                If signedLines.Count > 0 Then
                    Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                    ' Colour 7 on layer 0 for the lines inside the block; the reference itself
                    ' gets the configured signature layer, with the configured colour.
                    Dim SigLinesOID As ObjectId = createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_TreppeSigLineLayer, My.Settings.HMapSig_TreppeSigLineLayerColor)
                    Dim SigOID As ObjectId = createLayer(TrAct, AcadDoc.Database, "0", 7)

                    For Each tmpLine As Line In signedLines
                        If SigBlock Is Nothing Then
                            ' The block name is built from border 1's handle (Crv1 is a projected copy without one).
                            Dim BName As String = CreateBlockName("HMapTreppe", Hex(Me.pBorderObjID1.Handle.Value), 0.0)
                            ' ReplaceExisting empties a definition of the same name, so
                            ' regenerating reuses the block instead of adding a new one.
                            SigBlock = createBlockDef(TrAct, AcadDoc.Database, BName, AcadDoc.Database.Insunits, Nothing, True)
                            ' The first signature line's start point becomes the insertion point
                            ' of the single reference.
                            BasePoint = tmpLine.StartPoint
                            BaseVector = tmpLine.StartPoint.GetAsVector
                            Dim SLRef As New BlockReference(BasePoint, SigBlock.ObjectId)
                            If SigLinesOID.IsValid Then
                                SLRef.LayerId = SigLinesOID
                            End If
                            pSigLines.Add(ModelSpace.AppendEntity(SLRef))
                            TrAct.AddNewlyCreatedDBObject(SLRef, True)
                        End If
                        If Not SigBlock.IsWriteEnabled Then SigBlock.UpgradeOpen()
                        ' Each line is moved by minus the base point. Together with the reference
                        ' inserted at that base point, this places the lines back where they were
                        ' computed, as long as the definition's origin is the world origin.
                        tmpLine.TransformBy(Matrix3d.Displacement(BaseVector.Negate))
                        tmpLine.LayerId = SigOID
                        SigBlock.AppendEntity(tmpLine)
                        TrAct.AddNewlyCreatedDBObject(tmpLine, True)
                    Next

                    FuncOK = True
                End If
                Crv1.Dispose()
                Crv2.Dispose()
                If My.Settings.HMapDebugOutput Then
                    AcSendMessage(" finished", bSpace:=True, bTrim:=False)
                End If
            End If
            Return FuncOK
        End Function
    End Class

    Partial Public Class HMapSigZaun
        Inherits HMapSigBase

        ''' <summary>
        ''' Spacing of the fence lines, in millimetres on the plot; the setter rejects values of 0
        ''' or less with a message and keeps the old value.
        ''' </summary>
        <CategoryAttribute("HMapSig-Zaun"), _
        BrowsableAttribute(True), _
        DefaultValueAttribute(6.0), _
        DisplayName("Abstand SignaturLinien"), _
        Description("Abstand der Signaturlinien (mm am Plot)")> _
            Public Property SigDist() As Double
            Get
                Return pSigDist
            End Get
            Set(ByVal value As Double)
                If value <= 0.0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                Else
                    pSigDist = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Length of each fence line, in millimetres on the plot, with the same rejection of values
        ''' of 0 or less.
        ''' </summary>
        <CategoryAttribute("HMapSig-Zaun"), _
        BrowsableAttribute(True), _
        DefaultValueAttribute(0.5), _
        DisplayName("Länge SignaturLinien"), _
        Description("Länge der Signaturlinien (mm am Plot)")> _
            Public Property SigDist2() As Double
            Get
                Return pSigDist2
            End Get
            Set(ByVal value As Double)
                If value <= 0.0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                Else
                    pSigDist2 = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Accepted without any range check.
        ''' </summary>
        <CategoryAttribute("HMapSig-Zaun"), _
        BrowsableAttribute(True), _
        DefaultValueAttribute(0), _
        DisplayName("Darstellungstyp"), _
        Description("Darstellungstyp der Zaun-Signaturlinien")> _
            Public Property CalcType() As Integer
            Get
                Return pCalcType
            End Get
            Set(ByVal value As Integer)
                pCalcType = value
            End Set
        End Property

        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)

        End Sub

        Public Sub myFinalize()
            MyBase.myFinalize()
        End Sub

        ''' <summary>
        ''' Fills pCalcType, pSigDist and pSigDist2 from the XData of the first signature line.
        ''' getAllGeom returns True only when at least one line was found, so pSigLines(0) exists
        ''' here.
        ''' </summary>
        Public Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            Dim FuncOK As Boolean = False
            If Me.getAllGeom(TrAct, AcadDoc, ReInit) Then
                Dim tmpDBObj As DBObject = TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pSigLines(0), OpenMode.ForRead)
                If Not tmpDBObj Is Nothing AndAlso Not tmpDBObj.XData Is Nothing Then
                    ' XData holds the groups of all registered applications, one after another, so
                    ' the loop searches for the "HMapSig" group.
                    Dim ResArr() As TypedValue = tmpDBObj.XData.AsArray
                    Dim iMax As Integer = ResArr.GetUpperBound(0)
                    For i = 0 To iMax
                        If ResArr(i).TypeCode = DxfCode.ExtendedDataRegAppName AndAlso _
                        ResArr(i).Value.ToString = "HMapSig" Then
                            Try
                                ' Offsets follow the group layout written by saveCacheData: +3 is
                                ' the type, stored as a string and converted back, +4 is the
                                ' spacing and +7 is the length.
                                Me.pCalcType = CType(ResArr(i + 3).Value, Integer)
                                Me.pSigDist = CType(ResArr(i + 4).Value, Double)
                                ' A shorter group without the length entry falls back to the
                                ' configured default length.
                                If ResArr.GetUpperBound(0) < i + 7 Then
                                    Me.pSigDist2 = My.Settings.HMapSig_MauerDist2
                                Else
                                    Me.pSigDist2 = CType(ResArr(i + 7).Value, Double)
                                End If
                                FuncOK = True
                            Catch ex As System.Exception
                                TORTERIOMessaging.MessageAdd("Daten der Signatur nicht konsistent, " & _
                                    "Detailinformation Abrufen wurde abgebrochen " & _
                                    "(SignaturID: '" & Key & _
                                    "', Element-Handle: '" & Hex(Me.pSigLines(0).Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.HMapSigZaun.getCacheData", ex, TORTERIOMessaging.MsgTypes.Exception)
                                ' A group that fails to convert is logged and the search goes on;
                                ' the first group that reads cleanly ends the loop.
                                Continue For
                            End Try
                            Exit For
                        End If
                    Next
                End If
            End If
            Return FuncOK
        End Function

        ''' <summary>
        ''' Regenerates the fence lines and tags the border and the lines. Without a valid border
        ''' nothing happens, and the result is still True.
        ''' </summary>
        Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            Dim FuncOK As Boolean = True
            If Me.pBorderObjID1.IsValid Then
                Me.deleteSigLines(TrAct, AcadDoc)
                If Me.createSigLines(TrAct, AcadDoc) Then

                    Dim TV1(2) As Short, TV2(2) As Object
                    Dim TV3(7) As Short, TV4(7) As Object

                    Try
                        TV1(0) = CShort(DxfCode.ExtendedDataRegAppName) : TV2(0) = Key
                        TV1(1) = CShort(DxfCode.ExtendedDataInteger32) : TV2(1) = SigEntityType.Border1
                        TV1(2) = CShort(DxfCode.ExtendedDataInteger16) : TV2(2) = 1

                        ' The border is marked under the signature's Key as Border1, which is the
                        ' marker getAllGeom uses to find it again.
                        CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pBorderObjID1, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(TV1, TV2)

                        If Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then

                            ' Each line is marked as SubEnt under the Key, so getAllGeom can
                            ' collect it.
                            TV1(0) = CShort(DxfCode.ExtendedDataRegAppName) : TV2(0) = Key
                            TV1(1) = CShort(DxfCode.ExtendedDataInteger32) : TV2(1) = SigEntityType.SubEnt
                            TV1(2) = CShort(DxfCode.ExtendedDataInteger16) : TV2(2) = 2

                            ' A second group under "HMapSig" carries the key, the kind, the type,
                            ' the spacing, two fixed integers and the length, in the order that
                            ' getCacheData reads them.
                            TV3(0) = CShort(DxfCode.ExtendedDataRegAppName) : TV4(0) = "HMapSig"
                            TV3(1) = CShort(DxfCode.ExtendedDataAsciiString) : TV4(1) = Me.Key
                            TV3(2) = CShort(DxfCode.ExtendedDataAsciiString) : TV4(2) = "HMapZaun"
                            TV3(3) = CShort(DxfCode.ExtendedDataAsciiString) : TV4(3) = Me.pCalcType.ToString
                            TV3(4) = CShort(DxfCode.ExtendedDataReal) : TV4(4) = Me.pSigDist
                            TV3(5) = CShort(DxfCode.ExtendedDataInteger16) : TV4(5) = 0
                            TV3(6) = CShort(DxfCode.ExtendedDataInteger16) : TV4(6) = 4
                            TV3(7) = CShort(DxfCode.ExtendedDataReal) : TV4(7) = Me.pSigDist2

                            ' Each line gets both application groups; setting one application's
                            ' XData leaves the other group in place.
                            For Each tmpOID As ObjectId In pSigLines
                                CType(TORTERIOAcTools.getObjectByObjectID(TrAct, tmpOID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(TV1, TV2)
                                CType(TORTERIOAcTools.getObjectByObjectID(TrAct, tmpOID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(TV3, TV4)
                            Next
                        End If
                    Catch ex As System.Exception
                        TORTERIOMessaging.MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen " & _
                            "(SignaturID: '" & Me.Key & "')", _
                            "TORTERIO.HMap.HMapObjects.HMapSigZaun.saveCacheData", ex, TORTERIOMessaging.MsgTypes.Exception)
                        FuncOK = False
                    End Try
                Else
                    ' Failure to generate lines is logged, and False is returned.
                    TORTERIOMessaging.MessageAdd("Es konnten keine Signaturlinien generiert werden", _
                            "TORTERIO.HMap.HMapObjects.HMapSigZaun.saveCacheData", Nothing, TORTERIOMessaging.MsgTypes.Exception)
                    FuncOK = False
                End If

            End If
            Return FuncOK
        End Function

        ''' <summary>
        ''' Asks the user to pick a curve, then builds and stores a fence signature on it. Returns
        ''' Nothing on any failure; errors are logged.
        ''' </summary>
        Public Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal CalcType As Integer) As HMapSigZaun
            Dim functionReturnValue As HMapSigZaun = Nothing
            Dim tmpPolyLine As Curve = Nothing

            Try
                Dim ModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)
                tmpPolyLine = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Zaunlinie wählen: ", OpenMode.ForRead)
                ' Only curves that lie directly in model space are accepted; a curve inside a
                ' block or in a layout is rejected with a status message.
                If Not tmpPolyLine Is Nothing AndAlso tmpPolyLine.OwnerId = ModelSpace.ObjectId Then
                    ' The key is built from the picked curve's handle, so each border curve gets
                    ' its own key.
                    Dim PLSig As New HMapSigZaun(tmpPolyLine.ObjectId, CreateSigKey("HMapZaun", Hex(tmpPolyLine.Handle.Value)))
                    If Not PLSig Is Nothing Then
                        ' The given CalcType overrides the loaded default, and the border is set
                        ' before saving, because saveCacheData does nothing without a valid
                        ' border.
                        If PLSig.getDefaults Then
                            PLSig.CalcType = CalcType
                            PLSig.pBorderObjID1 = tmpPolyLine.ObjectId
                            If PLSig.saveCacheData(TrAct, AcadDoc) Then
                                functionReturnValue = PLSig
                            End If
                        End If
                    End If
                Else
                    TORTERIOMessaging.MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", _
                        "TORTERIO.HMap.HMapObjects.HMapSigZaun.createSig", Nothing, TORTERIOMessaging.MsgTypes.TempStatus)
                End If
            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd("Erzeugen der Signatur wurde abgebrochen", _
                    "TORTERIO.HMap.HMapObjects.HMapSigZaun.createSig", ex, TORTERIOMessaging.MsgTypes.Exception)
            End Try

            Return functionReturnValue
        End Function

    End Class

End Class
