' Maintains a wall signature in the drawing: two border curves plus generated signature lines,
' with its settings kept as XData on those entities. createSig asks the user for the first edge
' and either a second edge or a wall width, which it turns into an offset curve. It then builds an
' instance and calls saveCacheData, which regenerates the signature lines and tags every entity.
' getCacheData later reads the settings back from the first signature line. The XData positions
' written in saveCacheData and read in getCacheData must stay aligned.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIODkmTools
Imports System.ComponentModel
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Partial Public Class HMapObjects

    Partial Public Class HMapSigMauer
        Inherits HMapSigBase


#Region "Properties"
        ''' <summary>
        ''' Distance between signature line groups, in plot millimetres. The setter rejects values
        ''' not above zero and values below four times SigDist2. A rejected value only shows a
        ''' message box and keeps the old value. For example, with SigDist2 = 0.5 the smallest
        ''' accepted value is 2.0.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue(6.0)>
        <DisplayName("Abstand 1 SignaturLinien")>
        <Description("Abstand der Signaturliniengruppe (mm am Plot)")>
        <Category("HMapSig-Mauer")>
        Public Property SigDist As Double
            Get
                Return pSigDist
            End Get
            Set(ByVal value As Double)
                If value <= 0.0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                    Exit Property
                End If
                ' Together with the check in SigDist2, this keeps SigDist >= 4 * SigDist2
                ' whichever property is set first.
                If value < 4 * pSigDist2 Then
                    MsgBox("Wert unzulässig, muss > 4-fach Abstand-2 sein", vbOKOnly, "HMap-Hinweis")
                    Exit Property
                End If

                pSigDist = value
            End Set
        End Property

        ''' <summary>
        ''' Short spacing of the lines inside one group. It must be above zero and at most SigDist /
        ''' 4, so the default 6.0 allows up to 1.5.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue(0.5)>
        <DisplayName("Abstand 2 SignaturLinien")>
        <Description("kurzer Abstand der Signaturlinien innerhalb der 4-er Gruppe (mm am Plot)")>
        <Category("HMapSig-Mauer")>
        Public Property SigDist2 As Double
            Get
                Return pSigDist2
            End Get
            Set(ByVal value As Double)
                If value <= 0.0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                    Exit Property
                End If
                If value > pSigDist / 4 Then
                    MsgBox("Wert unzulässig, muss < 1/4 Abstand-1 sein", vbOKOnly, "HMap-Hinweis")
                    Exit Property
                End If
                pSigDist2 = value
            End Set
        End Property

        ''' <summary>
        ''' Accepted without any range check; it is stored as text at XData position 3 by
        ''' saveCacheData.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue(0)>
        <DisplayName("Darstellungstyp")>
        <Description("Darstellungstyp (Winkel) der Mauersignaturlinien")>
        <Category("HMapSig-Mauer")>
        Public Property CalcType As Integer
            Get
                Return pCalcType
            End Get
            Set(value As Integer)
                pCalcType = value
            End Set
        End Property
#End Region 'Properties

        ''' <summary>
        ''' Hands the parent class type through to HMapSigBase unchanged.
        ''' </summary>
        Sub New(ByRef ParentClassType As System.Type)
            MyBase.New(ParentClassType)
        End Sub

        ''' <summary>
        ''' Declared with Shadows, so a call made through an HMapSigBase reference runs the base
        ''' version, not this one.
        ''' </summary>
        Public Shadows Sub myFinalize()

            MyBase.myFinalize()
        End Sub


#Region "Daten-Repräsentation"

        ''' <summary>
        ''' Returns True only after getAllGeom succeeds and an "HMapSig" XData group is found and
        ''' read on the first signature line. Otherwise the fields keep their current values. ReInit
        ''' is passed through to getAllGeom.
        ''' </summary>
        Public Shadows Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            getCacheData = False
            If getAllGeom(TrAct, AcadDoc, ReInit) Then
                Dim MyTorterioObj As DBObject = getObjectByObjectID(TrAct, pSigLines.Item(0), OpenMode.ForRead)
                If Not MyTorterioObj Is Nothing AndAlso Not MyTorterioObj.XData Is Nothing Then
                    Dim xdArray() As TypedValue = MyTorterioObj.XData.AsArray
                    Dim myArray As TypedValue
                    For i As Integer = 0 To xdArray.GetUpperBound(0)
                        Dim xdType As TypedValue
                        xdType = xdArray(i)
                        ' Code 1001 marks the start of an application's group, so the read offsets
                        ' below are counted from the matching application name.
                        If xdType.TypeCode = 1001 Then
                            Dim x As String = xdType.Value.ToString
                            If x = "HMapSig" Then
                                Try
                                    ' The offsets match saveCacheData's layout: +1 key, +2
                                    ' "HMapMauer", +3 calc type, +4 distance, +5 and +6 integers,
                                    ' +7 short distance.
                                    myArray = xdArray(i + 3) 'Calctype
                                    pCalcType = myArray.Value
                                    myArray = xdArray(i + 4) ' Distanz
                                    pSigDist = myArray.Value
                                    ' Groups without a seventh entry fall back to the stored
                                    ' setting. For example, i = 0 with an upper bound of 6 gives
                                    ' no Distanz2.
                                    If xdArray.GetUpperBound(0) < i + 7 Then
                                        pSigDist2 = My.Settings.HMapSig_MauerDist2
                                    Else
                                        myArray = xdArray(i + 7)  ' Distanz2
                                        pSigDist2 = myArray.Value
                                    End If
                                    getCacheData = True
                                Catch ex As Exception
                                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Daten der Signatur nicht konsistent, Detailinformation Abrufen wurde abgebrochen (SignaturID: '" & Key & "', Element-Handle: '" & Hex(pSigLines.Item(0).Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.HMapSigMauer.getCacheData", ex, MsgTypes.All, False, Nothing)
                                    ' A group whose entries are missing or cannot be converted is
                                    ' reported, and the scan moves on to the next application
                                    ' group.
                                    Continue For
                                End Try
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If

        End Function

        ''' <summary>
        ''' Writing only happens when both border IDs are valid; otherwise the function returns True
        ''' without touching the drawing.
        ''' </summary>
        Public Shadows Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            saveCacheData = True
            If Not pBorderObjID1.IsValid OrElse Not pBorderObjID2.IsValid Then
                Exit Function
            End If

            ' Old signature lines are removed first, so the lines created next replace them rather
            ' than adding to them.
            deleteSigLines(TrAct, AcadDoc)
            If Not createSigLines(TrAct, AcadDoc) Then
                MessageAdd("Es konnten keine Signaturlinien generiert werden", "TORTERIO.HMap.HMapObjects.HMapSigMauer.saveCacheData", Nothing, MsgTypes.All, False, Nothing)
                Return False
            End If

            ' codes/values form one three-item group under the application named by Key.
            ' codes2/values2 form an eight-item "HMapSig" group.
            Dim codes(2) As Short
            Dim values(2) As Object
            Dim codes2(7) As Short
            Dim values2(7) As Object
            Try
                ' Both borders get the Key group with value 1, and they differ only in the entity
                ' type, Border1 or Border2.
                codes(0) = 1001
                values(0) = Key
                codes(1) = 1071
                values(1) = SigEntityType.Border1
                codes(2) = 1070
                values(2) = 1

                CType(getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(codes, values)
                If pBorderObjID2.IsValid Then
                    codes(1) = 1071
                    values(1) = SigEntityType.Border2
                    CType(getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(codes, values)
                End If

                ' Signature lines get the Key group marked SubEnt with value 2, plus the "HMapSig"
                ' settings group that getCacheData parses.
                If Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then
                    codes(0) = 1001
                    values(0) = Key
                    codes(1) = 1071
                    values(1) = SigEntityType.SubEnt
                    codes(2) = 1070
                    values(2) = 2

                    codes2(0) = 1001
                    values2(0) = "HMapSig"
                    codes2(1) = 1000
                    values2(1) = Key
                    codes2(2) = 1000
                    values2(2) = "HMapMauer"
                    codes2(3) = 1000
                    values2(3) = pCalcType.ToString
                    codes2(4) = 1040
                    values2(4) = pSigDist
                    codes2(5) = 1070
                    values2(5) = 0
                    codes2(6) = 1070
                    values2(6) = 4
                    codes2(7) = 1040
                    values2(7) = pSigDist2

                    ' Each line receives two SetXData calls, and each call starts with its own
                    ' 1001 application name, so the two groups sit under separate applications.
                    For Each ID As ObjectId In pSigLines
                        CType(getObjectByObjectID(TrAct, ID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(codes, values)
                        CType(getObjectByObjectID(TrAct, ID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(codes2, values2)
                    Next
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen (SignaturID: '" & Key & "')", "TORTERIO.HMap.HMapObjects.HMapSigMauer.saveCacheData", ex, MsgTypes.All, False, Nothing)
                Return False
            End Try
        End Function


#End Region ' Daten-Repräsentation

#Region "Erzeugung"

        ''' <summary>
        ''' Returns Nothing on any abort: no valid first edge, cancelled prompts, failed offsets,
        ''' identical edges, failing defaults or failed saving. With twoK the user picks both edges.
        ''' Otherwise the second edge is an offset copy of the first at a prompted wall width.
        ''' </summary>
        Public Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal twoK As Boolean) As HMapSigMauer
            Dim result As HMapSigMauer = Nothing

            Dim BorderEntity As Curve = Nothing
            Dim BorderEntity2 As Curve = Nothing
            Try
                Dim ModelSpace As BlockTableRecord
                ModelSpace = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                BorderEntity = selectSingleCurve(TrAct, AcadDoc, Chr(13) & "Mauerkante 1 wählen: ", OpenMode.ForRead, False)
                ' The first edge must belong to model space, compared through its owner ID.
                If BorderEntity Is Nothing OrElse BorderEntity.OwnerId <> ModelSpace.ObjectId Then
                    MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapSigMauer.createSig", Nothing, MsgTypes.Critical, False, Nothing)
                    Exit Try
                End If
                If twoK Then
                    BorderEntity2 = selectSingleCurve(TrAct, AcadDoc, Chr(13) & "Mauerkante 2 wählen: ", OpenMode.ForRead, False)
                Else
                    ' The last used wall width is the prompt default. Replace shows it with a
                    ' decimal point even where the culture formats it with a comma.
                    Dim dist As Double = My.Settings.HMapSig_MauerOffsetDist
                    Dim PromptDistanceOptions As PromptDistanceOptions = New PromptDistanceOptions("Mauerbreite <" & Replace(dist.ToString, ",", ".") & ">: ")
                    PromptDistanceOptions.AllowZero = False
                    PromptDistanceOptions.AllowArbitraryInput = True
                    Dim PromptResult As PromptDoubleResult = AcadDoc.Editor.GetDistance(PromptDistanceOptions)
                    ' Keyword input restores the stored width. A typed width replaces the stored
                    ' setting and is saved only when it differs. Any other status sets -1, so no
                    ' offset is made and the method ends with BorderEntity2 still Nothing.
                    If PromptResult.Status = PromptStatus.Keyword Then
                        dist = My.Settings.HMapSig_MauerOffsetDist
                    ElseIf PromptResult.Status = PromptStatus.OK Then
                        dist = PromptResult.Value
                        If My.Settings.HMapSig_MauerOffsetDist <> dist Then
                            My.Settings.HMapSig_MauerOffsetDist = dist
                            My.Settings.Save()
                        End If
                    Else
                        dist = -1
                    End If
                    If dist > 0 Then
                        Dim PromptPointResult As PromptPointResult = AcadDoc.Editor.GetPoint("Seite für Mauerbreite: ")
                        If PromptPointResult.Status = PromptStatus.OK Then
                            Dim WCS_P As Point3d = getWcsPoint(AcadDoc, PromptPointResult.Value)
                            Dim myColl As DBObjectCollection = New DBObjectCollection()
                            ' offsetSides works as bit flags: 1 when the positive offset produced
                            ' curves and 2 when the negative one did. A value of 3 means both
                            ' sides exist to choose from.
                            Dim offsetSides As Integer = 0

                            Try
                                Dim borderAcadEnt As AcadEntity = CType(BorderEntity.AcadObject, AcadEntity)
                                ' Each offset runs in its own Try, so a failure on one side only
                                ' leaves that side's flag unset.
                                Dim arr As Array = OffsetCOM(borderAcadEnt, dist)
                                If arr IsNot Nothing AndAlso arr.GetUpperBound(0) >= 0 Then
                                    For Each offsetEnt As AcadEntity In arr
                                        Dim offsetObj As DBObject = getObjectByHandle(TrAct, AcadDoc.Database, CType(offsetEnt, IAcadEntity).Handle, OpenMode.ForWrite)
                                        myColl.Add(offsetObj)
                                    Next
                                    offsetSides = 1
                                End If
                            Catch ex As Exception
                            End Try
                            Try
                                Dim borderAcadEnt As AcadEntity = CType(BorderEntity.AcadObject, AcadEntity)
                                Dim arr As Array = OffsetCOM(borderAcadEnt, -1 * dist)
                                If arr IsNot Nothing AndAlso arr.GetUpperBound(0) >= 0 Then
                                    For Each offsetEnt As AcadEntity In arr
                                        Dim offsetObj As DBObject = getObjectByHandle(TrAct, AcadDoc.Database, CType(offsetEnt, IAcadEntity).Handle, OpenMode.ForWrite)
                                        myColl.Add(offsetObj)
                                    Next
                                    offsetSides += 2
                                End If
                            Catch ex As Exception
                            End Try
                            Dim myDBO As DBObject = Nothing

                            ' The offset curve nearest to the picked side point becomes the second
                            ' edge. For example, curves at distances 0.3 and 0.9 from the point
                            ' give the 0.3 curve. If only one side succeeded, nothing is chosen.
                            If Not myColl Is Nothing AndAlso myColl.Count > 0 AndAlso offsetSides = 3 Then
                                Dim bestDist As Double = -1
                                For Each offsetObj As DBObject In myColl
                                    Dim P_test As Point3d = CType(offsetObj, Curve).GetClosestPointTo(WCS_P, False)
                                    Dim P_dist As Double = P_test.DistanceTo(WCS_P)
                                    If bestDist < 0 OrElse bestDist > P_dist Then
                                        bestDist = P_dist
                                        myDBO = offsetObj
                                    End If
                                Next
                                If Not myDBO Is Nothing Then
                                    BorderEntity2 = CType(myDBO, Curve)
                                End If

                            End If
                            ' Every offset curve except the chosen one is erased. When none was
                            ' chosen, all of them are erased.
                            If Not myColl Is Nothing AndAlso myColl.Count > 0 Then
                                For Each offsetObj As DBObject In myColl
                                    If Not myDBO Is Nothing Then
                                        If Not offsetObj.Equals(BorderEntity2) Then
                                            offsetObj.Erase(True)
                                            offsetObj.Dispose()
                                        End If
                                    Else
                                        offsetObj.Erase(True)
                                        offsetObj.Dispose()
                                    End If
                                Next
                            End If
                            If Not myColl Is Nothing Then myColl.Dispose()
                        End If
                    End If
                End If

                If BorderEntity2 Is Nothing Then Exit Try
                ' Comparing handles catches the user picking the same curve twice as both edges.
                If BorderEntity2.Handle.Value = BorderEntity.Handle.Value Then
                    MessageAdd("2 Mauerkanten dürfen nicht das gleiche Element sein", "TORTERIO.HMap.HMapObjects.HMapSigMauer.CreateSig", Nothing, MsgTypes.All, False, Nothing)
                    Exit Try
                End If

                ' The key is built from "HMapMauer" and the hex handle of the first edge.
                ' getDefaults must succeed before the border IDs are set.
                Dim MySig As HMapSigMauer = New HMapSigMauer(BorderEntity.ObjectId, CreateSigKey("HMapMauer", Hex(BorderEntity.Handle.Value)))
                If MySig Is Nothing OrElse Not MySig.getDefaults Then Exit Try

                MySig.pBorderObjID1 = BorderEntity.ObjectId
                MySig.pBorderObjID2 = BorderEntity2.ObjectId

                ' saveCacheData generates the signature lines and writes all XData. The signature
                ' is returned only when that succeeds.
                If MySig.saveCacheData(TrAct, AcadDoc) Then
                    result = MySig
                End If
            Catch ex As Exception
                MessageAdd("Erzeugung der Mauersignatur wurde abgebrochen", "TORTERIO.HMap.HMapObjects.HMapSigMauer.createSig", ex, MsgTypes.All, False, Nothing)
                ' On an exception in single-edge mode, the generated offset curve is erased so no
                ' orphan edge remains. A user-picked second edge is never erased.
                If Not twoK AndAlso Not BorderEntity2 Is Nothing AndAlso Not BorderEntity2.IsErased Then BorderEntity2.Erase(True)
            End Try
            Return result
        End Function

#End Region ' Erzeugung

    End Class ' HMapSigMauer

End Class ' HMapObjects
