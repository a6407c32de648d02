' Keeps a map object's AutoCAD entities tagged with XData and its display geometry in step with
' its settings. saveCacheData erases the old display entities through deleteDispLines and asks the
' subclass's createDispElements to rebuild them into pDispLines. It then writes XData keyed by the
' object's Key onto the base curve, the extra curves, the detail block and each display entity.
' explodeSig strips that tagging again, and isBaseEntIncluded tells which base entities belong to
' the object. getTypeDef resolves pVerkTypeDef from the shared type table and caches it; Name and
' Description read it.
Imports System.ComponentModel
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects
    Partial Public MustInherit Class HMapVerkBase
        Inherits HMapObjectBase

        ''' <summary>
        ''' Returns True when pLineObjID is invalid and nothing is done, and also when
        ''' createDispElements fails, which only logs a message. It returns False only when writing
        ''' XData throws. The xdAppName1/xdAppVal1 arrays are reused for each base entity, and only
        ''' item 1 (the role) changes, so item 0 (app name = Key) and item 2 (flag 1) stay as set at
        ''' the start.
        ''' </summary>
        Public Shadows Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean

            saveCacheData = True

            If pLineObjID.IsValid Then

                ' create Display Data (only if valid Line-Object pLineObjID is set)
                deleteDispLines(TrAct, AcadDoc)
                If createDispElements(TrAct, AcadDoc) Then

                    ' XData arrays pair DXF group codes with values: 1001 registered application
                    ' name, 1000 string, 1040 real, 1070 16-bit integer, 1071 32-bit integer. The
                    ' first set is the app name Key, the entity's role and a 1070 flag, which is 1
                    ' on base entities and 2 on display entities.
                    Dim xdAppName1(2) As Short
                    Dim xdAppVal1(2) As Object
                    Dim xdAppName2(6) As Short
                    Dim xdAppVal2(6) As Object

                    Try
                        xdAppName1(0) = 1001
                        xdAppVal1(0) = Me.Key
                        xdAppName1(1) = 1071
                        xdAppVal1(1) = VerkEntityType.LineObj
                        xdAppName1(2) = 1070
                        xdAppVal1(2) = 1

                        ' SetXData replaces this entity's XData under the Key application, and the
                        ' 1071 role records which part of the object the entity is.
                        CType(getObjectByObjectID(TrAct, pLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xdAppName1, xdAppVal1)

                        ' Extra curves are tagged only when their id is valid and the entity is
                        ' not erased.
                        If pCurveID2.IsValid AndAlso pCurveID2.IsErased = False Then
                            xdAppName1(1) = 1071
                            xdAppVal1(1) = VerkEntityType.LineObj2
                            CType(getObjectByObjectID(TrAct, pCurveID2, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xdAppName1, xdAppVal1)
                        End If

                        If pCurveID3.IsValid AndAlso pCurveID3.IsErased = False Then
                            xdAppName1(1) = 1071
                            xdAppVal1(1) = VerkEntityType.LineObj3
                            CType(getObjectByObjectID(TrAct, pCurveID3, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xdAppName1, xdAppVal1)
                        End If

                        If pCurveID4.IsValid AndAlso pCurveID4.IsErased = False Then
                            xdAppName1(1) = 1071
                            xdAppVal1(1) = VerkEntityType.LineObj4
                            CType(getObjectByObjectID(TrAct, pCurveID4, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xdAppName1, xdAppVal1)
                        End If


                        ' The detail block is tagged with role BlRefObj whenever its id is valid,
                        ' without an IsErased test.
                        If pBlRefObjID.IsValid Then
                            xdAppName1(1) = 1071
                            xdAppVal1(1) = VerkEntityType.BlRefObj
                            CType(getObjectByObjectID(TrAct, pBlRefObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xdAppName1, xdAppVal1)
                        End If

                        ' Display entities get two XData sets: one under Key with role SubEnt and
                        ' flag 2, and one under the fixed app name HMapSig that holds the object
                        ' kind, the type ID and further values.
                        If pDispLines IsNot Nothing AndAlso pDispLines.Count > 0 Then

                            xdAppName1(0) = 1001
                            xdAppVal1(0) = Me.Key
                            xdAppName1(1) = 1071
                            xdAppVal1(1) = VerkEntityType.SubEnt
                            xdAppName1(2) = 1070
                            xdAppVal1(2) = 2

                            xdAppName2(0) = 1001
                            xdAppVal2(0) = "HMapSig"
                            xdAppName2(1) = 1000
                            xdAppVal2(1) = Me.Key
                            ' The kind string is chosen by exact runtime type comparison, so a
                            ' type derived from these classes matches none of the branches.
                            If Me.GetType.Equals(GetType(HMapVerkFlaeche)) Then
                                xdAppName2(2) = 1000
                                xdAppVal2(2) = "HMapVerkehrFlaeche"
                            ElseIf Me.GetType.Equals(GetType(HMapVerkLinie)) Then
                                xdAppName2(2) = 1000
                                xdAppVal2(2) = "HMapVerkehrLinie"
                            ElseIf Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                                xdAppName2(2) = 1000
                                xdAppVal2(2) = "HMapParkplatzFlaeche"
                            End If
                            ' Items 3 to 6 are the type ID as text, the real 0.0 and the 16-bit
                            ' integers 0 and 4. CShort makes the boxed values Shorts to match
                            ' group 1070.
                            xdAppName2(3) = 1000
                            xdAppVal2(3) = Me.pVerkTypeID.ToString
                            xdAppName2(4) = 1040
                            xdAppVal2(4) = 0.0
                            xdAppName2(5) = 1070
                            xdAppVal2(5) = CShort(0)
                            xdAppName2(6) = 1070
                            xdAppVal2(6) = CShort(4)


                            ' Parking areas extend the HMapSig record from 7 to 40 items. ReDim
                            ' Preserve keeps items 0 to 6, and items 7 to 39 carry the parking
                            ' settings. CShort on a value outside -32768 to 32767 raises an
                            ' overflow, which the Catch below turns into a False result.
                            If Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                                ReDim Preserve xdAppName2(39)
                                ReDim Preserve xdAppVal2(39)

                                xdAppName2(7) = 1070
                                xdAppVal2(7) = CShort(pTypeID2)
                                xdAppName2(8) = 1070
                                xdAppVal2(8) = CShort(pTypeID3)
                                xdAppName2(9) = 1070
                                xdAppVal2(9) = CShort(pTypeID4)
                                xdAppName2(10) = 1070
                                xdAppVal2(10) = CShort(pTypeID5)
                                xdAppName2(11) = 1070
                                xdAppVal2(11) = CShort(pTypeShow1)
                                xdAppName2(12) = 1070
                                xdAppVal2(12) = CShort(pTypeShow2)
                                xdAppName2(13) = 1070
                                xdAppVal2(13) = CShort(pTypeShow3)
                                xdAppName2(14) = 1070
                                xdAppVal2(14) = CShort(pTypeShow4)
                                xdAppName2(15) = 1070
                                xdAppVal2(15) = CShort(pTypeShow5)
                                xdAppName2(16) = 1040
                                xdAppVal2(16) = pTypeGeomDist1
                                xdAppName2(17) = 1040
                                xdAppVal2(17) = pTypeGeomDist2
                                xdAppName2(18) = 1070
                                xdAppVal2(18) = CShort(pTypeGeomCount)
                                xdAppName2(19) = 1000
                                xdAppVal2(19) = pTypeGeomSymbol
                                xdAppName2(20) = 1000
                                xdAppVal2(20) = pTypeGeomSymbol2
                                xdAppName2(21) = 1000
                                xdAppVal2(21) = pTypePlatzNummerBlock
                                xdAppName2(22) = 1070
                                xdAppVal2(22) = CShort(pTypePlatzNummerStart)
                                xdAppName2(23) = 1070
                                xdAppVal2(23) = CShort(pTypePlatzNummerIntervall)
                                xdAppName2(24) = 1040
                                xdAppVal2(24) = pTypePlatzNummerInsAngleRelative
                                xdAppName2(25) = 1040
                                xdAppVal2(25) = pTypePlatzNummerBlockScale
                                xdAppName2(26) = 1040
                                xdAppVal2(26) = pTypePlatzNummerBlockMoveX
                                xdAppName2(27) = 1040
                                xdAppVal2(27) = pTypePlatzNummerBlockMoveY
                                xdAppName2(28) = 1000
                                xdAppVal2(28) = pTypePlatzKAT
                                xdAppName2(29) = 1000
                                xdAppVal2(29) = pTypePlatzBESCHRAENKUNG
                                xdAppName2(30) = 1000
                                xdAppVal2(30) = pTypePlatzBESCHRAENKUNG_ZEITEN1
                                xdAppName2(31) = 1000
                                xdAppVal2(31) = pTypePlatzBESCHRAENKUNG_ZEITEN2
                                xdAppName2(32) = 1000
                                xdAppVal2(32) = pTypePlatzGEBUEHRENPFLICHT
                                xdAppName2(33) = 1000
                                xdAppVal2(33) = pTypePlatzHANDYZONEN
                                xdAppName2(34) = 1000
                                xdAppVal2(34) = pTypePlatzZUSATZINFO
                                xdAppName2(35) = 1000
                                xdAppVal2(35) = pTypePlatzZUWEISUNG_PLZ
                                xdAppName2(36) = 1000
                                xdAppVal2(36) = pTypePlatzZUWEISUNG_ORT
                                xdAppName2(37) = 1000
                                xdAppVal2(37) = pTypePlatzZUWEISUNG_STR
                                xdAppName2(38) = 1000
                                xdAppVal2(38) = pTypePlatzZUWEISUNG_HNR
                                xdAppName2(39) = 1040
                                xdAppVal2(39) = pTypePlatzAnzahlBlockScale
                            End If

                            ' Both sets are written to each display entity. SetXData works per
                            ' application name, so the HMapSig call does not replace the Key data.
                            For Each sLine As ObjectId In pDispLines

                                ' Write Data to each disp Line (set the start type and the underline information)
                                CType(getObjectByObjectID(TrAct, sLine, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xdAppName1, xdAppVal1)
                                CType(getObjectByObjectID(TrAct, sLine, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xdAppName2, xdAppVal2)

                            Next
                        End If

                    Catch ex2 As System.Exception
                        ' A failure while tagging is reported with the Key and makes the result
                        ' False. Entities tagged before the failure keep their XData.
                        TORTERIOMessaging.MessageAdd("Schreiben der VerkehrObjekt-Detailinformation wurde abgebrochen (SignaturID: '" & Key & "')", "TORTERIO.HMap.HMapObjects.HMapVerkBase.saveCacheData", ex2, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        saveCacheData = False
                    End Try
                Else
                    TORTERIOMessaging.MessageAdd("Es konnten kein Darstellung generiert werden", "TORTERIO.HMap.HMapObjects.HMapVerkBase.saveCacheData", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If

            End If

        End Function

        ''' <summary>
        ''' Calls getAllGeom first, then erases each valid, non-erased entity in pDispLines from the
        ''' last index down. It then disposes the collection and sets it to Nothing, so a following
        ''' createDispElements starts with no list. An exception on a single entity is ignored and
        ''' the loop goes on; only an error outside that loop returns False.
        ''' </summary>
        Public Overloads Function deleteDispLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean

            deleteDispLines = True

            Try

                getAllGeom(TrAct, AcadDoc, True)

                If pDispLines IsNot Nothing AndAlso pDispLines.Count > 0 Then

                    For index As Integer = pDispLines.Count - 1 To 0 Step -1

                        Try
                            ' check data and delete if subobject is an HMapSymbol / Kartenzeichen
                            If pDispLines(index).IsValid AndAlso pDispLines(index).IsErased = False Then
                                Dim pObj As DBObject = getObjectByObjectID(TrAct, pDispLines(index), OpenMode.ForWrite)
                                ' For a parking area, the block whose name equals pTypeGeomSymbol2
                                ' has its position stored in pPreviousPos_FzgAnzahl, with the
                                ' cached flag set, before it is erased. Both names are compared in
                                ' upper case, with .DWG removed from the symbol name, so "Car.dwg"
                                ' matches block "CAR".
                                If pObj.GetType.Equals(GetType(BlockReference)) AndAlso Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) AndAlso getBlockName(TrAct, DirectCast(pObj, BlockReference), False).ToUpper = DirectCast(Me, HMapVerkParkplatzFlaeche).pTypeGeomSymbol2.ToUpper.Replace(".DWG", "") Then
                                    DirectCast(Me, HMapVerkParkplatzFlaeche).pPreviousPos_FzgAnzahl = DirectCast(pObj, BlockReference).Position
                                    DirectCast(Me, HMapVerkParkplatzFlaeche).pPreviousPos_FzgAnzahl_IsCached = True
                                End If
                                If pObj IsNot Nothing Then
                                    pObj.Erase(True)
                                End If
                            End If
                        Catch ex2 As Exception
                            ' nothing
                        End Try

                    Next

                End If

                ' The collection is disposed and set to Nothing whether or not any entity was
                ' erased.
                If pDispLines IsNot Nothing Then
                    If pDispLines.IsDisposed = False Then
                        pDispLines.Dispose()
                    End If
                    pDispLines = Nothing
                End If

            Catch ex As Exception

                deleteDispLines = False

            End Try

        End Function

        ''' <summary>
        ''' Removes this object's XData from the base curve, the extra curves, the detail block
        ''' and the display entities, or erases the display entities when EraseSigLines is True. An array
        ''' holding only the 1001 app name deletes that app's XData. Any exception stops
        ''' processing silently, and changes made before it remain.
        ''' </summary>
        Public Shadows Function explodeSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal EraseSigLines As Boolean) As Boolean

            explodeSig = True

            Try

                Dim xD1(0) As Short
                Dim xV1(0) As Object

                Dim xD2(0) As Short
                Dim xV2(0) As Object

                xD1(0) = 1001
                xV1(0) = Me.Key
                xD2(0) = 1001
                xV2(0) = "HMapSig"

                ' Remove Data from Bodenmarkierung Line-Object
                If pLineObjID.IsValid Then
                    CType(getObjectByObjectID(TrAct, pLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xD1, xV1)
                End If

                ' Remove Data from the extra curves
                If pCurveID2.IsValid AndAlso pCurveID2.IsErased = False Then
                    CType(getObjectByObjectID(TrAct, pCurveID2, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xD1, xV1)
                End If

                If pCurveID3.IsValid AndAlso pCurveID3.IsErased = False Then
                    CType(getObjectByObjectID(TrAct, pCurveID3, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xD1, xV1)
                End If

                If pCurveID4.IsValid AndAlso pCurveID4.IsErased = False Then
                    CType(getObjectByObjectID(TrAct, pCurveID4, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xD1, xV1)
                End If

                ' Remove Data from Detail-Block-Object
                If pBlRefObjID.IsValid Then
                    CType(getObjectByObjectID(TrAct, pBlRefObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xD1, xV1)
                End If

                If pDispLines IsNot Nothing AndAlso pDispLines.Count > 0 Then

                    ' Erasing removes the display entities together with their XData, so only the
                    ' other branch clears the two XData sets. pDispLines itself is left as it is.
                    If EraseSigLines Then

                        ' Erase each disp Line
                        For index As Integer = 0 To pDispLines.Count - 1
                            ' Entities are erased in forward order without IsValid or IsErased
                            ' checks. An exception here stops the loop and the method returns
                            ' False.
                            getObjectByObjectID(TrAct, pDispLines(index), OpenMode.ForWrite).Erase(True)
                        Next

                    Else

                        ' Remove Data from each disp Line
                        For index As Integer = 0 To pDispLines.Count - 1
                            CType(getObjectByObjectID(TrAct, pDispLines(index), OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xD1, xV1)
                            CType(getObjectByObjectID(TrAct, pDispLines(index), OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xD2, xV2)
                        Next

                    End If

                End If

            Catch ex2 As System.Exception
                ' nothing
                explodeSig = False
            End Try

        End Function

        ''' <summary>
        ''' Tells whether any base entity of the object is in ObjIDs. The set tested depends on the
        ''' exact runtime type: line and detail block for HMapVerkFlaeche, line and the three extra
        ''' curves for HMapVerkParkplatzFlaeche, and only the line otherwise. Display entities are
        ''' never tested.
        ''' </summary>
        Public Shadows Function isBaseEntIncluded(ByRef ObjIDs As ObjectIdCollection) As Boolean

            Dim tmp As Boolean

            If Me.GetType.Equals(GetType(HMapVerkFlaeche)) Then
                tmp = ObjIDs.Contains(pLineObjID) OrElse ObjIDs.Contains(pBlRefObjID)
            ElseIf Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                tmp = ObjIDs.Contains(pLineObjID) OrElse ObjIDs.Contains(pCurveID2) OrElse ObjIDs.Contains(pCurveID3) OrElse ObjIDs.Contains(pCurveID4)
            Else
                tmp = ObjIDs.Contains(pLineObjID)
            End If

            Return tmp

        End Function

        ''' <summary>
        ''' Returns the cached pVerkTypeDef unless none is cached or a different ID is asked for. In
        ''' that case it looks up IDtoKey of ID, or of pVerkTypeID when ID is -1, and caches a hit.
        ''' A miss returns Nothing and leaves the cache as it was. Example: cache holds ID 5, a call
        ''' with 7 is found, and the cache becomes 7. A later call with -1 returns the ID 7
        ''' definition even if pVerkTypeID is still 5.
        ''' </summary>
        Public Function getTypeDef(Optional ByVal ID As Integer = -1) As HMapVerkTypeDef

            getTypeDef = Nothing

            If pVerkTypeDef Is Nothing OrElse (ID <> -1 AndAlso pVerkTypeDef.ID <> ID) Then

                Dim SearchID As Integer = ID
                If SearchID = -1 Then
                    SearchID = pVerkTypeID
                End If
                If HMapVerkTypes.HMapVerkTypeDefs.Contains(HMapVerkTypeDef.IDtoKey(SearchID)) Then
                    pVerkTypeDef = DirectCast(HMapVerkTypes.HMapVerkTypeDefs.Item(HMapVerkTypeDef.IDtoKey(SearchID)), HMapVerkTypeDef)
                    getTypeDef = pVerkTypeDef
                End If
            Else
                getTypeDef = pVerkTypeDef
            End If

        End Function

        ''' <summary>
        ''' When getTypeDef returns Nothing, reading Name throws, and the property yields "".
        ''' Browsable(False) hides it in a property grid.
        ''' </summary>
        <Browsable(False), DefaultValue(0), DisplayName("Markierungstyp"), Description("Typ der Bodenmarkierung"), Category("HMapSig-Verkehr")> _
        Public Overloads ReadOnly Property Name() As String
            Get
                Try
                    Return getTypeDef(-1).Name
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Uses the same fallback to "" as Name, but it is shown in a property grid.
        ''' </summary>
        <Browsable(True), DefaultValue(0), DisplayName("Markierungstyp Beschreibung"), Description("Langbezeichnung Typ der Bodenmarkierung"), Category("HMapSig-Verkehr")> _
        Public Overloads ReadOnly Property Description() As String
            Get
                Try
                    Return getTypeDef(-1).Desc
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

    End Class
End Class
