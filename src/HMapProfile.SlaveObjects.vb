' Maintains the drawing entities that make up one profile diagram, all linked to it through
' extended data whose application name is the profile's Key and whose following value identifies
' the role of the entity. getAllSlaveGeom scans the drawing for those entities and fills
' pAchseObjID, pProfileLineObjID, pSlaveObjectIDs and, optionally, pGeomInsideProfileObjIDs.
' getAllBaseGeom needs a valid pAchseObjID, which that scan sets, and builds pStations, a list
' sorted by distance along the axis. createSlaveObjects needs a non-empty pStations and redraws
' every diagram part into a fresh pSlaveObjectIDs, while deleteSlaveObjects erases what that
' collection holds. explodeProfile and isBaseEntIncluded only read these fields to untag entities
' or to test membership.
Imports System.Math
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Document
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Interop.Common
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports hmc = TORTERIO.HMap.HMapConstants

Partial Public Class HMapObjects
    Partial Public Class HMapProfile
        Inherits HMapObjectBase
        ''' <summary>
        ''' Writes xdata that contains only the application-name entry (code 1001) to the axis, the
        ''' profile line, each station's source entity and each slave entity, which in AutoCAD
        ''' removes that application's xdata from the entity, so these entities are no longer tied
        ''' to this profile. Returns False if any step throws; changes already made stay in the
        ''' caller's transaction.
        ''' </summary>
        Public Overloads Function explodeProfile(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            Dim sucess As Boolean = True
            Try
                'erweiterte Objektdaten 
                Dim ximport(0) As Short
                ' Group code 1001 marks an application name, and the same one-element pair is
                ' reused for every entity.
                ximport(0) = 1001
                Dim xvalue(0) As Object
                xvalue(0) = Me.Key
                Dim ximportsymb(0) As Short
                ximportsymb(0) = 1001
                Dim xvaluesymb(0) As Object
                ' Second app name, cleared only from the profile line below.
                xvaluesymb(0) = "HMapProf"
                If pAchseObjID.IsValid Then
                    ' The COM object behind the managed entity is used because SetXData on
                    ' AcadEntity takes parallel arrays of codes and values.
                    CType(getObjectByObjectID(TrAct, pAchseObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(ximport, xvalue)
                End If
                If pProfileLineObjID.IsValid Then
                    CType(getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(ximport, xvalue)
                    ' The profile line is opened a second time so that the "HMapProf" xdata is
                    ' cleared in addition to the Key xdata.
                    CType(getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(ximportsymb, xvaluesymb)
                End If
                If Not pStations Is Nothing Then
                    For Each pHPoint As HMapProfile.HMapProfilePoint In pStations.Values
                        Dim ID As ObjectId
                        ' Only Dgm and Punkt station types name a source entity here: the terrain
                        ' object for Dgm and the survey block for Punkt.
                        Select Case pHPoint.PntType
                            Case ProfEntityType.Dgm
                                ID = pHPoint.DgmObjID
                            Case ProfEntityType.Punkt
                                ID = pHPoint.BlockObjID
                        End Select
                        ' Invalid IDs are skipped so that stations whose source entity is gone do
                        ' not raise an exception that would end the whole untagging.
                        If ID.IsValid Then
                            CType(getObjectByObjectID(TrAct, ID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(ximport, xvalue)
                        End If
                    Next pHPoint
                End If
                If Not pSlaveObjectIDs Is Nothing Then
                    For Each ID As ObjectId In pSlaveObjectIDs
                        If ID.IsValid Then
                            CType(getObjectByObjectID(TrAct, ID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(ximport, xvalue)
                        End If
                    Next
                End If
            Catch ex As Exception
                ' One message per failure; the loop is not resumed, so entities after the failing
                ' one keep their xdata.
                TORTERIOMessaging.MessageAdd("Fehler bei Entfernung der Profil-Objektinformationen", "TORTERIO.HMap.HMapObjects.HMapProfile.explodeProfile", ex)
                sucess = False
            End Try
            Return sucess
        End Function

        ''' <summary>
        ''' Regenerates the whole diagram in model space from the current pStations and axis. Each
        ''' create step runs only if all earlier ones returned True, so the first failure skips
        ''' every later step and its result is returned. AllExtents is passed through unchanged to
        ''' the steps that draw the axis, tics, raster and cross-section parts.
        ''' </summary>
        Public Overloads Function createSlaveObjects(ByRef TrAct As Transaction,
                                                     ByRef AcadDoc As Document,
                                                     ByVal AllExtents() As Double) As Boolean
            Dim sucess As Boolean = True
            Try
                ' Precondition: stations must already have been built, normally by getAllBaseGeom;
                ' an empty or missing list ends with a message and False.
                If Not Me.pStations Is Nothing AndAlso Me.pStations.Count > 0 Then
                    If pAchseObjID.IsValid Then
                        ' Model space is opened for write once and shared by every create step
                        ' below.
                        Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                        If Not ModelSpace Is Nothing Then

                            'nur für debug
                            If My.Settings.HMapDebugOutput Then AcSendMessage(vbCr & "Regen HMapObj: " & Me.Key, False, False)

                            ' The value -999 means no base height was given, so one is computed
                            ' automatically before any part that depends on it is drawn.
                            If BaseHeight = -999 Then BaseHeight = getBaseHeightAuto()

                            'create ProfileLine
                            sucess = createProfilePlineFromStationColl(TrAct, AcadDoc, ModelSpace)

                            '---------------------------------------------------------
                            'Projizierte Geometrien auf Koordinaten prüfen und ggf Werte in eine indizierte aufsteigend sortierte Collection aufnehmen
                            Dim pProjectedCollDictionary As Generic.Dictionary(Of Integer, projectedGeomPoints) = Nothing
                            ' Projected geometries are optional; without them
                            ' pProjectedCollDictionary stays Nothing and the create steps receive
                            ' Nothing.
                            If Not Me.pGeomInsideProfileObjIDs Is Nothing AndAlso Me.pGeomInsideProfileObjIDs.Count > 0 Then
                                ' Both arrays are sized for every ID, but only the first ix slots
                                ' get filled, because invalid or erased IDs are skipped.
                                Dim sortedArray(Me.pGeomInsideProfileObjIDs.Count - 1) As String
                                Dim tmpProjectedGeomPoints(Me.pGeomInsideProfileObjIDs.Count - 1) As projectedGeomPoints

                                '---items to a tempArray
                                Dim ix As Integer = 0
                                For Each ID As ObjectId In Me.pGeomInsideProfileObjIDs
                                    'für Geometrie Informationen einlesen
                                    If ID.IsValid AndAlso Not ID.IsErased Then
                                        ' Reads the geometry of the entity relative to this
                                        ' profile; its layer name becomes the sort key.
                                        Dim tmpProjGeom As New projectedGeomPoints(TrAct, ID, Me)
                                        sortedArray(ix) = tmpProjGeom.LayerName
                                        tmpProjectedGeomPoints(ix) = tmpProjGeom
                                        ix += 1
                                    End If
                                Next

                                ' Sorting only the range 0 to ix-1 keeps the unfilled trailing
                                ' slots out of the sort. For example, layers "B", "A" and "C" end
                                ' up as A, B and C with keys 1, 2 and 3. Array.Sort is not stable,
                                ' so entries on the same layer may come out in any order.
                                If ix > 0 Then
                                    '---sort the tempArray
                                    Array.Sort(sortedArray, tmpProjectedGeomPoints, 0, ix)

                                    '---items to a Collectionindexed
                                    pProjectedCollDictionary = New Generic.Dictionary(Of Integer, projectedGeomPoints)
                                    For i As Integer = 0 To ix - 1
                                        ' Keys start at 1, not 0, so the dictionary is indexed 1
                                        ' to ix in ascending layer order.
                                        pProjectedCollDictionary.Add(i + 1, tmpProjectedGeomPoints(i))
                                    Next
                                Else
                                    ' If all IDs were invalid or erased, the result is still
                                    ' Nothing rather than an empty dictionary.
                                    pProjectedCollDictionary = Nothing
                                End If
                            End If

                            '---------------------------------------------------------
                            'SlaveObjectCollection vorbereiten
                            If Not Me.pSlaveObjectIDs Is Nothing Then
                                ' The old collection is only disposed here and its entities are
                                ' not erased; deleteSlaveObjects erases the entities this
                                ' collection lists, so it has to run before this call if the old
                                ' parts are to disappear from the drawing.
                                Me.pSlaveObjectIDs.Dispose()
                                Me.pSlaveObjectIDs = Nothing
                            End If
                            ' Every create step appends the IDs of the entities it draws to this
                            ' new collection, which is what deleteSlaveObjects and explodeProfile
                            ' later walk.
                            Me.pSlaveObjectIDs = New ObjectIdCollection

                            '---------------------------------------------------------
                            'create PntLines
                            If sucess AndAlso Me.GetType.Equals(GetType(HMapProfile)) Then sucess = createAxisLines(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, AllExtents)
                            If sucess Then sucess = createPntLines(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, pProjectedCollDictionary)
                            If sucess AndAlso Me.GetType.Equals(GetType(HMapProfile)) Then sucess = createTics(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, AllExtents)
                            If sucess AndAlso Me.GetType.Equals(GetType(HMapProfile)) Then sucess = createRasterLines(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, AllExtents)
                            If sucess Then sucess = createStationBlocks(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, pProjectedCollDictionary)
                            If sucess Then sucess = createPLineBlocks(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, pProjectedCollDictionary)
                            If sucess Then sucess = createBaseBlock(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs)
                            'Lagepläne - Lagebezeichnungen und V-Quer - Symbol | wenn eingeschaltet
                            If sucess AndAlso pPntSymbDraw Then sucess = createPLineSymbs(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs)
                            If sucess AndAlso pPntSymbDraw Then sucess = execDrawFunctions(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs)
                            ' Rescaling of the projected geometry runs after all diagram parts
                            ' exist and before the cross-section points, which also receive the
                            ' projected dictionary.
                            If sucess Then sucess = rescaleGeomProjected(TrAct, AcadDoc, ModelSpace)
                            '---------------------------------------------------------
                            'create CrossSection Points and Polylines
                            If sucess Then sucess = createCrossSectionPoints(TrAct, AcadDoc, ModelSpace, pAchseObjID, Me.pSlaveObjectIDs, AllExtents, pProjectedCollDictionary)

                            'nur für debug
                            If My.Settings.HMapDebugOutput Then AcSendMessage(" finished", True, False)
                        Else
                            TORTERIOMessaging.MessageAdd("Modellbereich kann nicht zum Schreiben geöffnet werden", "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                            sucess = False
                        End If

                    Else
                        TORTERIOMessaging.MessageAdd("keine Achse definiert", "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                        sucess = False
                    End If
                Else
                    TORTERIOMessaging.MessageAdd("keine Basiselemente zur Höhenermittlung vorhanden (Dgm bzw. Vermessungspunkte)", "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                    sucess = False
                End If
            Catch ex As Exception
                ' Any exception in the steps above ends the chain with False; entities created
                ' before the exception stay in the transaction and in pSlaveObjectIDs.
                TORTERIOMessaging.MessageAdd("Fehler beim Erstellen von ProfilDiagramm-Teilen", "TORTERIO.HMap.HMapObjects.HMapProfile.createSlaveObjects", ex)
                sucess = False
            End Try
            Return sucess
        End Function

        ''' <summary>
        ''' Collects the entities tagged with this Key and sorts them into axis, profile line and
        ''' slave parts, measuring the diagram extents from the profile line and slaves. It returns
        ''' True only if both the axis and the profile line were found, and it returns False if Key
        ''' is empty. With ReInit False and both IDs already valid, nothing is rescanned.
        ''' </summary>
        Public Overloads Function getAllSlaveGeom(ByRef TrAct As Transaction,
                                                  ByRef AcadDoc As Document,
                                                  ByVal ReInit As Boolean,
                                                  ByVal getExtGeomsInsideExtents As Boolean) As Boolean
            Dim success As Boolean = False
            If Not Me.Key Is Nothing AndAlso Me.Key.Length > 0 Then
                Try
                    'wenn nicht neu init und Profilelemente bereits vorhanden dann nicht aufrufen
                    If Not ReInit AndAlso pAchseObjID.IsValid AndAlso pProfileLineObjID.IsValid Then
                        success = True
                    Else
                        If Not Me.pSlaveObjectIDs Is Nothing Then
                            Me.pSlaveObjectIDs.Dispose()
                            Me.pSlaveObjectIDs = Nothing
                        End If
                        ' pStations is reset to an empty list here, so a later getAllBaseGeom call
                        ' rebuilds the stations even with ReInit False, because its reuse test
                        ' needs Count > 0.
                        Me.pStations = New SortedList(Of Double, HMapProfilePoint)
                        Me.pSlaveObjectIDs = New ObjectIdCollection

                        'Extents - Bereich des Profils ermitteln
                        Dim HMapProfExtents As New Extents3d(New Point3d(Double.MaxValue, Double.MaxValue, Double.MaxValue), New Point3d(Double.MinValue, Double.MinValue, Double.MinValue))
                        'Slave-Objekte suchen und abfüllen
                        Dim ss As SelectionSet = getSelectionSet_ByEEDAppName(AcadDoc.Editor, Me.Key)
                        If Not ss Is Nothing AndAlso ss.GetObjectIds.Length > 0 Then
                            For Each so As SelectedObject In ss
                                Dim SlaveEnt As Entity = TrAct.GetObject(so.ObjectId, OpenMode.ForRead)
                                ' The xdata array can hold entries of several applications; the
                                ' loop looks for the 1001 entry that equals this Key and reads the
                                ' identifier from the entry that follows it.
                                Dim ITEM_XDATA() As TypedValue = SlaveEnt.XData.AsArray
                                For u As Integer = 0 To ITEM_XDATA.GetUpperBound(0)
                                    'nur nehmen, wenn sich wirklich auch wie erwartet
                                    If ITEM_XDATA(u).TypeCode = 1001 AndAlso _
                                        ITEM_XDATA(u).Value.ToString = Me.Key Then
                                        Select Case CInt(ITEM_XDATA(u + 1).Value)
                                            Case hmc.HMapObjectBase_ItemIdent.HMapProfilAxe
                                                ' The axis does not contribute to the diagram
                                                ' extents, because it lies in the plan and not in
                                                ' the diagram.
                                                pAchseObjID = so.ObjectId
                                            Case hmc.HMapObjectBase_ItemIdent.HMapProfile
                                                pProfileLineObjID = so.ObjectId
                                                HMapProfExtents.AddExtents(SlaveEnt.GeometricExtents)
                                            '---------------------------------------------------------
                                            Case hmc.HMapObjectBase_ItemIdent.HMapProfilePntLine
                                                pSlaveObjectIDs.Add(so.ObjectId)
                                                HMapProfExtents.AddExtents(SlaveEnt.GeometricExtents)
                                            ' Survey points, polylines and terrain are base
                                            ' geometry read by getAllBaseGeom and are neither
                                            ' slaves nor part of the extents.
                                            Case hmc.HMapObjectBase_ItemIdent.HMapProfilePint
                                            Case hmc.HMapObjectBase_ItemIdent.HMapProfilePline
                                            Case hmc.HMapObjectBase_ItemIdent.HMapProfileDgmPts
                                            '---------------------------------------------------------
                                            Case Else
                                                ' Any other identifier counts as a generated diagram
                                                ' part, so it is collected for deletion and enlarges
                                                ' the extents.
                                                pSlaveObjectIDs.Add(so.ObjectId)
                                                HMapProfExtents.AddExtents(SlaveEnt.GeometricExtents)
                                        End Select
                                    End If
                                Next u
                            Next so
                        End If


                        'Zusätzlich per Default alle Projektierten Elemente die innerhalb des Diagramm Extents
                        'Wenn keine ProjektElemente vorhanden sind diese im DiagramExtent anzeigen
                        If getExtGeomsInsideExtents Then
                            ' The collection is replaced even if nothing is found, so stale IDs
                            ' from an earlier scan never remain.
                            Me.pGeomInsideProfileObjIDs = New ObjectIdCollection
                            Dim tmpLayerFilter As String = My.Settings.HMapPro_ProjGeom_LayerFilter
                            ' An empty or blank layer filter setting means all layers.
                            If String.IsNullOrWhiteSpace(tmpLayerFilter) Then tmpLayerFilter = "*"
                            ' Only block references, line-like, text-like and point entities are
                            ' candidates.
                            Dim ss2 As SelectionSet = getSelectionSet_ByObjectType(AcadDoc.Editor, "INSERT,*LINE*,*TEXT*,POINT", tmpLayerFilter)
                            If Not ss2 Is Nothing AndAlso ss2.Count > 0 Then
                                For Each ID As ObjectId In ss2.GetObjectIds
                                    If ID.IsValid AndAlso Not ID.IsErased Then
                                        Dim Ent As Entity = TrAct.GetObject(ID, OpenMode.ForRead)
                                        Try
                                            Dim tmpGeomExtents As Extents3d = Ent.GeometricExtents
                                            ' Containment is tested in X and Y only, and Z is
                                            ' ignored. If no profile line or slave was found, the
                                            ' extents are still inverted, so MinPoint.X =
                                            ' Double.MaxValue fails this test and nothing is
                                            ' collected.
                                            If HMapProfExtents.MinPoint.X <= tmpGeomExtents.MinPoint.X AndAlso _
                                               HMapProfExtents.MinPoint.Y <= tmpGeomExtents.MinPoint.Y Then
                                                If HMapProfExtents.MaxPoint.X >= tmpGeomExtents.MaxPoint.X AndAlso _
                                                    HMapProfExtents.MaxPoint.Y >= tmpGeomExtents.MaxPoint.Y Then
                                                    pGeomInsideProfileObjIDs.Add(ID)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ' Entities whose extents cannot be computed are logged
                                            ' with their handle and skipped, so the loop
                                            ' continues.
                                            TORTERIOMessaging.MessageAdd2("Error evaluating GeomExtents for Profile (Handle: &h" & Hex(ID.Handle.Value) & ")", ex)
                                        End Try
                                    End If
                                Next
                            End If
                        End If
                    End If
                Catch
                End Try
                ' The result depends only on the two IDs, so even after an exception was swallowed
                ' above, the result is True if the axis and profile line were already found.
                If pAchseObjID.IsValid AndAlso pProfileLineObjID.IsValid Then success = True
            Else
                success = False
            End If
            Return success
        End Function

        ''' <summary>
        ''' Rebuilds pStations, keyed by distance along the axis, from every entity tagged with this
        ''' Key: survey point blocks, polylines crossing the axis, and terrain points along the
        ''' axis. It needs a valid pAchseObjID and returns True only when at least two stations
        ''' result, the minimum needed for a profile line. With ReInit False and stations already
        ''' present, they are reused.
        ''' </summary>
        Public Overloads Function getAllBaseGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            Dim success As Boolean = False
            If Not Me.Key Is Nothing AndAlso Me.Key.Length > 0 Then
                If pAchseObjID.IsValid Then
                    Try
                        'wenn nicht neu init und stationen bereits frisch abgefüllt sind dann andere aufrufen
                        If Not ReInit AndAlso Not pStations Is Nothing AndAlso pStations.Count > 0 Then
                            success = True
                        Else
                            Dim Achse As Curve = TrAct.GetObject(pAchseObjID, OpenMode.ForRead)
                            If Not Achse Is Nothing Then
                                '---Achse auf Plane normieren (wird als Hilfslinie benötigt)
                                Dim ProjPlaneNormal As New Plane()
                                ' A default Plane is the XY plane through the origin, so this
                                ' gives a copy of the axis flattened to Z = 0, used for 2D
                                ' intersections and distances.
                                Dim AchsenLine As Curve = Achse.GetOrthoProjectedCurve(ProjPlaneNormal)

                                '---bestehende Stationen löschen und neu hinzufügen
                                If Not pStations Is Nothing Then
                                    Me.pStations.Clear()
                                    Me.pStations = Nothing
                                End If
                                Me.pStations = New SortedList(Of Double, HMapProfilePoint)

                                '---neu aufzubauende Stationen finden
                                Dim ss As SelectionSet = getSelectionSet_ByEEDAppName(AcadDoc.Editor, Me.Key)
                                If Not ss Is Nothing AndAlso ss.GetObjectIds.Length > 0 Then
                                    For Each so As SelectedObject In ss
                                        Dim ITEM_XDATA() As TypedValue = getObjectByObjectID(TrAct, so.ObjectId, OpenMode.ForRead).XData.AsArray
                                        For u As Integer = 0 To ITEM_XDATA.GetUpperBound(0)
                                            '---nur brauchbare Infos abfangen (also wirklich das Item betreffende)
                                            If ITEM_XDATA(u).TypeCode = 1001 AndAlso _
                                                ITEM_XDATA(u).Value.ToString = Me.Key Then
                                                '---Typen mit 1 Punkt
                                                Select Case CInt(ITEM_XDATA(u + 1).Value)
                                                    Case hmc.HMapObjectBase_ItemIdent.HMapProfilAxe
                                                        'nichts, vermutlich nochmal als Achse eingelesen
                                                    Case hmc.HMapObjectBase_ItemIdent.HMapProfile
                                                        'nichts, vermutlich nochmal als ProfilDiagrammTeil Eingelesen
                                                    Case hmc.HMapObjectBase_ItemIdent.HMapProfilePntLine
                                                        'nichts.. VermessungsLinien werden direkt aus den punkten erstellt
                                                    Case hmc.HMapObjectBase_ItemIdent.HMapProfilePint
                                                        ' Survey point blocks are measured against the 3D
                                                        ' axis by the HMapProfilePoint constructor, which
                                                        ' also decides whether the point is valid.
                                                        Dim newPHPoint As New HMapProfilePoint(TrAct, AcadDoc, so.ObjectId, Achse)
                                                        If Not newPHPoint Is Nothing AndAlso newPHPoint.isValid Then
                                                            ' Stations are keyed by distance, so a second point
                                                            ' at exactly the same distance is dropped and the
                                                            ' first one read is kept.
                                                            If Not pStations.ContainsKey(newPHPoint.Dist0) Then
                                                                pStations.Add(newPHPoint.Dist0, newPHPoint)
                                                            End If
                                                        End If
                                                    Case hmc.HMapObjectBase_ItemIdent.HMapProfilePline
                                                        If so.ObjectId.IsValid AndAlso Not so.ObjectId.IsErased Then
                                                            Dim LineToPoint As Curve = TrAct.GetObject(so.ObjectId, OpenMode.ForRead)
                                                            ' Intersections are computed between the flattened
                                                            ' axis and the polyline, so each point carries the
                                                            ' polyline's height in Z.
                                                            Dim isectPoints As Point3dCollection = getProjectedIntersectionPoints(AchsenLine, LineToPoint)
                                                            If Not isectPoints Is Nothing AndAlso isectPoints.Count > 0 Then
                                                                For Each PntGeom As Point3d In isectPoints
                                                                    Dim newProjPoint As New HMapProfilePoint(TrAct, AcadDoc, so.ObjectId, _
                                                                                                                 AchsenLine.GetDistAtPoint(New Point3d(PntGeom.X, PntGeom.Y, 0)), PntGeom.Z)
                                                                    If Not newProjPoint Is Nothing AndAlso newProjPoint.isValid Then
                                                                        If Not pStations.ContainsKey(newProjPoint.Dist0) Then
                                                                            pStations.Add(newProjPoint.Dist0, newProjPoint)
                                                                        End If
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                        'HMap dgm
                                                    Case hmc.HMapObjectBase_ItemIdent.HMapProfileDgmPts
                                                        If so.ObjectId.IsValid AndAlso Not so.ObjectId.IsErased Then
                                                            'get all Dgm-Points which are projected to the achsenLine
                                                            Dim isectPoints As Point3dCollection = HMapDGM.getDGMPointsFromCurve(TrAct, AcadDoc, so.ObjectId, Achse, My.Settings.HMapArcSegmentation_DGM_ChordHeight)
                                                            If Not isectPoints Is Nothing AndAlso isectPoints.Count > 0 Then
                                                                For Each tmpPointGeom As Point3d In isectPoints
                                                                    Dim newDgmProjPoint As New HMapProfilePoint(TrAct, AcadDoc, tmpPointGeom, so.ObjectId, Achse)
                                                                    If Not newDgmProjPoint Is Nothing AndAlso newDgmProjPoint.isValid Then
                                                                        If Not pStations.ContainsKey(newDgmProjPoint.Dist0) Then
                                                                            pStations.Add(newDgmProjPoint.Dist0, newDgmProjPoint)
                                                                        End If
                                                                    End If
                                                                Next
                                                            Else
                                                                ' A terrain that yields no points is only reported,
                                                                ' and the remaining entities are still read.
                                                                TORTERIOMessaging.MessageAdd("keine Punkte von Achse auf Gelände projizierbar", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom")
                                                            End If
                                                        Else
                                                            TORTERIOMessaging.MessageAdd("kein Gelände wählbar", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom")
                                                        End If
                                                End Select
                                            End If
                                        Next
                                    Next
                                End If
                                ' Fewer than two stations gives False, while the list that was
                                ' built stays in pStations.
                                If pStations IsNot Nothing AndAlso pStations.Count > 1 Then
                                    success = True
                                End If
                            Else
                                TORTERIOMessaging.MessageAdd("auf Achse kann nicht zugegriffen werden", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom")
                                success = False
                            End If
                        End If
                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd("Fehler bei der Auswertung der Höhen aus der Achse", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom", ex)
                        success = False
                    End Try
                Else
                    TORTERIOMessaging.MessageAdd("Achse nicht vorhanden", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom")
                    success = False
                End If
            Else
                success = False
            End If
            Return success
        End Function

        ''' <summary>
        ''' Erases every entity listed in pSlaveObjectIDs and then drops the collection. Errors on
        ''' single entities are swallowed so that the rest still get erased; False is returned only
        ''' if the outer code throws.
        ''' </summary>
        Public Overloads Function deleteSlaveObjects(ByRef TrAct As Transaction,
                                                     ByRef AcadDoc As Document) As Boolean
            Dim sucess As Boolean = True
            Try
                If Not pSlaveObjectIDs Is Nothing AndAlso pSlaveObjectIDs.Count > 0 Then
                    ' The loop runs backwards over the indexes.
                    For i As Integer = pSlaveObjectIDs.Count - 1 To 0 Step -1
                        Try
                            Dim ID As ObjectId = pSlaveObjectIDs.Item(i)
                            ' Already erased or invalid IDs are skipped, because opening an erased
                            ' object for write would throw.
                            If ID.IsValid AndAlso Not ID.IsErased Then
                                Dim obj As DBObject = TrAct.GetObject(ID, OpenMode.ForWrite)
                                If Not obj Is Nothing Then
                                    ' Erase(True) marks the entity as erased within the caller's
                                    ' transaction.
                                    obj.Erase(True)
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End If
                If Not pSlaveObjectIDs Is Nothing Then
                    ' Setting the field to Nothing lets createSlaveObjects and getAllSlaveGeom
                    ' start with a fresh collection.
                    If Not pSlaveObjectIDs.IsDisposed Then pSlaveObjectIDs.Dispose()
                    pSlaveObjectIDs = Nothing
                End If
            Catch ex As Exception
                sucess = False
            End Try
            Return sucess
        End Function

        ''' <summary>
        ''' Returns True if ObjIDs contains any of the entities the profile is computed from: the
        ''' axis, the profile line, or the terrain or survey block of any station. Generated slave
        ''' parts are not checked. ObjIDs must not be Nothing.
        ''' </summary>
        Public Function isBaseEntIncluded(ByRef ObjIDs As ObjectIdCollection) As Boolean
            Dim included As Boolean = False
            If ObjIDs.Contains(pAchseObjID) Then
                included = True
            End If
            If Not included AndAlso ObjIDs.Contains(pProfileLineObjID) Then
                included = True
            End If
            If Not included Then
                ' Only Dgm and Punkt stations are checked, and the loop stops at the first match.
                If Not pStations Is Nothing AndAlso pStations.Count > 0 Then
                    For Each hpp As HMapProfile.HMapProfilePoint In pStations.Values
                        Select Case hpp.PntType
                            Case ProfEntityType.Dgm
                                If ObjIDs.Contains(hpp.DgmObjID) Then
                                    included = True
                                    Exit For
                                End If
                            Case ProfEntityType.Punkt
                                If ObjIDs.Contains(hpp.BlockObjID) Then
                                    included = True
                                    Exit For
                                End If
                        End Select
                    Next
                End If
            End If
            Return included
        End Function

    End Class
End Class
