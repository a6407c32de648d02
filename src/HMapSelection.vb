' Keeps a selection of HMap objects grouped by their concrete type, and drives the saving,
' geometry refresh and exploding of those objects inside AutoCAD transactions. Each Add method
' stores an object twice under its Key: once in one collection holding every object and once in a
' collection for its own type. The per-type counts feed getObjectTypesList, and
' getObjectProperties later maps those same label texts back to a per-type list. The shared
' methods pick the action for each object by its exact runtime type name and call its
' saveCacheData or explodeSig; saveObjectProperties opens its own lock and transaction, while the
' update and explode methods work in the transaction the caller passes in. The property grid
' handlers pass edits to AppGlobal.saveAcadSelectionPropertiesByType, keep the main grid and the
' optional second grid showing the same objects, and expand categories after each selection
' change.
Imports System.Drawing.Color
Imports System.Convert

Imports Autodesk.AutoCAD

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Imports TORTERIO.HMap.Statistic.HMapStatistic
Imports TORTERIO.HMap.HMapObjects

Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil


''' <summary>
''' Every field is NonSerialized, so a serialized instance carries no selection at all. Binary
''' deserialization runs no field initializers, so on a deserialized instance the collections start
''' as Nothing, and only AllObjColl rebuilds its collection on demand.
''' </summary>
<Serializable()> Public Class HMapSelection

#Region "Declaration"
    ''' <summary>
    ''' Holds every selected object in the order it was added, keyed by its Key, so a Key must be
    ''' unique across all types. It is Friend because the shared update and explode methods walk it
    ''' directly, and that order is the order in which they process objects.
    ''' </summary>
    <NonSerialized()> Friend pSelectedAllObjs As New Collection
    ''' <summary>
    ''' Each per-type collection receives an object only through its matching Add method, together
    ''' with the all-objects collection. Count and getObjectTypesList read its Count, and
    ''' getObjectProperties copies its items out.
    ''' </summary>
    <NonSerialized()> Private pSelObjs_PointBlock As New Collection
    <NonSerialized()> Private pSelObjs_SigBoesch As New Collection
    <NonSerialized()> Private pSelObjs_SigMauer As New Collection
    <NonSerialized()> Private pSelObjs_SigZaun As New Collection
    <NonSerialized()> Private pSelObjs_SigTreppe As New Collection
    <NonSerialized()> Private pSelObjs_Dgm As New Collection
    <NonSerialized()> Private pSelObjs_Profile As New Collection
    <NonSerialized()> Private pSelObjs_VerkFlaeche As New Collection
    <NonSerialized()> Private pSelObjs_VerkLinie As New Collection
    <NonSerialized()> Private pSelObjs_VerkParkplatzFlaeche As New Collection
    <NonSerialized()> Private pSelObjs_CivilAlignment As New Collection
    <NonSerialized()> Private pSelObjs_CivilProfile As New Collection
    <NonSerialized()> Private pSelObjs_CivilProfileView As New Collection
    <NonSerialized()> Private pSelObjs_CivilSampleLine As New Collection
    <NonSerialized()> Private pSelObjs_CivilSectionLine As New Collection
    <NonSerialized()> Private pSelObjs_CivilSectionView As New Collection
    <NonSerialized()> Private pSelObjs_BCDGM As New Collection
    <NonSerialized()> Private pSelObjs_RasterDgm As New Collection
#End Region

#Region "Constructor/Destructor"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Empties each collection and sets it to Nothing, so the objects are no longer referenced from
    ''' here. Afterwards only AllObjColl creates a new collection. The Add, Count and list methods
    ''' use the fields directly, so call this only once the selection is no longer used.
    ''' </summary>
    Public Sub myFinalize()
        If Not pSelectedAllObjs Is Nothing Then
            pSelectedAllObjs.Clear()
            pSelectedAllObjs = Nothing
        End If

        If Not pSelObjs_PointBlock Is Nothing Then
            pSelObjs_PointBlock.Clear()
            pSelObjs_PointBlock = Nothing
        End If
        If Not pSelObjs_SigBoesch Is Nothing Then
            pSelObjs_SigBoesch.Clear()
            pSelObjs_SigBoesch = Nothing
        End If
        If Not pSelObjs_SigMauer Is Nothing Then
            pSelObjs_SigMauer.Clear()
            pSelObjs_SigMauer = Nothing
        End If
        If Not pSelObjs_SigZaun Is Nothing Then
            pSelObjs_SigZaun.Clear()
            pSelObjs_SigZaun = Nothing
        End If
        If Not pSelObjs_SigTreppe Is Nothing Then
            pSelObjs_SigTreppe.Clear()
            pSelObjs_SigTreppe = Nothing
        End If
        If Not pSelObjs_Dgm Is Nothing Then
            pSelObjs_Dgm.Clear()
            pSelObjs_Dgm = Nothing
        End If
        If Not pSelObjs_Profile Is Nothing Then
            pSelObjs_Profile.Clear()
            pSelObjs_Profile = Nothing
        End If
        If Not pSelObjs_VerkFlaeche Is Nothing Then
            pSelObjs_VerkFlaeche.Clear()
            pSelObjs_VerkFlaeche = Nothing
        End If
        If Not pSelObjs_VerkLinie Is Nothing Then
            pSelObjs_VerkLinie.Clear()
            pSelObjs_VerkLinie = Nothing
        End If
        If Not pSelObjs_VerkParkplatzFlaeche Is Nothing Then
            pSelObjs_VerkParkplatzFlaeche.Clear()
            pSelObjs_VerkParkplatzFlaeche = Nothing
        End If
        If Not pSelObjs_CivilAlignment Is Nothing Then
            pSelObjs_CivilAlignment.Clear()
            pSelObjs_CivilAlignment = Nothing
        End If
        If Not pSelObjs_CivilProfile Is Nothing Then
            pSelObjs_CivilProfile.Clear()
            pSelObjs_CivilProfile = Nothing
        End If
        If Not pSelObjs_CivilProfileView Is Nothing Then
            pSelObjs_CivilProfileView.Clear()
            pSelObjs_CivilProfileView = Nothing
        End If
        If Not pSelObjs_CivilSampleLine Is Nothing Then
            pSelObjs_CivilSampleLine.Clear()
            pSelObjs_CivilSampleLine = Nothing
        End If
        If Not pSelObjs_CivilSectionLine Is Nothing Then
            pSelObjs_CivilSectionLine.Clear()
            pSelObjs_CivilSectionLine = Nothing
        End If
        If Not pSelObjs_CivilSectionView Is Nothing Then
            pSelObjs_CivilSectionView.Clear()
            pSelObjs_CivilSectionView = Nothing
        End If
        If Not pSelObjs_BCDGM Is Nothing Then
            pSelObjs_BCDGM.Clear()
            pSelObjs_BCDGM = Nothing
        End If
        If Not pSelObjs_RasterDgm Is Nothing Then
            pSelObjs_RasterDgm.Clear()
            pSelObjs_RasterDgm = Nothing
        End If
    End Sub


#End Region

#Region "Properties"
    ''' <summary>
    ''' Recreates the all-objects collection if it is Nothing and returns the live collection, not a
    ''' copy. Items added or removed through it bypass the per-type collections, so Count with a
    ''' type name and getObjectTypesList would no longer match it.
    ''' </summary>
    Public ReadOnly Property AllObjColl() As Collection
        Get
            If pSelectedAllObjs Is Nothing Then
                pSelectedAllObjs = New Collection
            End If
            Return pSelectedAllObjs
        End Get
    End Property
    ''' <summary>
    ''' A VB Collection throws an ArgumentException when the key already exists. Every Add method
    ''' calls this before touching its own per-type collection, so a duplicate Key stops the call
    ''' before either collection changes, and both collections stay in step.
    ''' </summary>
    Private Sub AddAllObj(ByRef Obj As HMapObjectBase)
        pSelectedAllObjs.Add(Obj, Obj.Key,, )
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Every Add method follows this order: the all-objects collection first, then the per-type
    ''' one. For example, adding a block with Key "A" and then a wall signature with Key "A" throws
    ''' on the second call, and afterwards Count("") is 1 and Count of the wall type is 0.
    ''' </summary>
    Public Sub AddPoint(ByRef Obj As HMapBlock)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_PointBlock.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddSigBoesch(ByRef Obj As HMapSigBoesch)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_SigBoesch.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddSigMauer(ByRef Obj As HMapSigMauer)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_SigMauer.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddSigZaun(ByRef Obj As HMapSigZaun)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_SigZaun.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddSigTreppe(ByRef Obj As HMapSigTreppe)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_SigTreppe.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddDgm(ByRef Obj As HMapObjects.HMapDGM)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_Dgm.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddProfile(ByRef Obj As HMapProfile)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_Profile.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddVerkFlaeche(ByRef Obj As HMapVerkFlaeche)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_VerkFlaeche.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddVerkLinie(ByRef Obj As HMapVerkLinie)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_VerkLinie.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddVerkParkplatzflaeche(ByRef Obj As HMapVerkParkplatzFlaeche)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_VerkParkplatzFlaeche.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddCivilAlignment(ByRef Obj As HMapCivilAlignment)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_CivilAlignment.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddCivilProfile(ByRef Obj As HMapCivilProfile)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_CivilProfile.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddCivilProfileView(ByRef Obj As HMapCivilProfileView)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_CivilProfileView.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddCivilSampleLine(ByRef Obj As HMapCivilSampleLine)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_CivilSampleLine.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddCivilSectionLine(ByRef Obj As HMapCivilSectionLine)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_CivilSectionLine.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddCivilSectionView(ByRef Obj As HMapCivilSectionView)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_CivilSectionView.Add(Obj, Obj.Key,, )
    End Sub
    Public Sub AddRasterDgm(ByRef Obj As HMapRasterDGM)
        AddAllObj(CType(Obj, HMapObjectBase))
        pSelObjs_RasterDgm.Add(Obj, Obj.Key,, )
    End Sub

    ''' <summary>
    ''' An empty argument returns the total across all types. Any other value is compared with the
    ''' full type name that GetType(...).ToString gives, such as the name of HMapBlock including its
    ''' namespace. A name that matches no case leaves the result at 0.
    ''' </summary>
    Public Function Count(Optional ByVal HMapObjTypeStr As String = "") As Integer
        Count = 0
        If HMapObjTypeStr = "" Then
            Count = pSelectedAllObjs.Count
        Else
            Select Case HMapObjTypeStr
                ' Each case compares full type names, so the caller has to pass
                ' GetType(X).ToString or an equal string; a short class name alone matches
                ' nothing.
                Case GetType(HMapBlock).ToString
                    Count = pSelObjs_PointBlock.Count
                Case GetType(HMapSigBoesch).ToString
                    Count = pSelObjs_SigBoesch.Count
                Case GetType(HMapSigMauer).ToString
                    Count = pSelObjs_SigMauer.Count
                Case GetType(HMapSigZaun).ToString
                    Count = pSelObjs_SigZaun.Count
                Case GetType(HMapSigTreppe).ToString
                    Count = pSelObjs_SigTreppe.Count
                Case GetType(HMapObjects.HMapDGM).ToString
                    Count = pSelObjs_Dgm.Count
                Case GetType(HMapProfile).ToString
                    Count = pSelObjs_Profile.Count
                Case GetType(HMapVerkFlaeche).ToString
                    Count = pSelObjs_VerkFlaeche.Count
                Case GetType(HMapVerkLinie).ToString
                    Count = pSelObjs_VerkLinie.Count
                Case GetType(HMapVerkParkplatzFlaeche).ToString
                    Count = pSelObjs_VerkParkplatzFlaeche.Count
                Case GetType(HMapCivilAlignment).ToString
                    Count = pSelObjs_CivilAlignment.Count
                Case GetType(HMapCivilProfile).ToString
                    Count = pSelObjs_CivilProfile.Count
                Case GetType(HMapCivilProfileView).ToString
                    Count = pSelObjs_CivilProfileView.Count
                Case GetType(HMapCivilSampleLine).ToString
                    Count = pSelObjs_CivilSampleLine.Count
                Case GetType(HMapCivilSectionLine).ToString
                    Count = pSelObjs_CivilSectionLine.Count
                Case GetType(HMapCivilSectionView).ToString
                    Count = pSelObjs_CivilSectionView.Count
                Case GetType(HMapRasterDGM).ToString
                    Count = pSelObjs_RasterDgm.Count
            End Select
        End If
    End Function

    ''' <summary>
    ''' Builds the label list for the type selection, each label as "name (count)". The first entry
    ''' covers all types, and a per-type entry appears only when that type has at least one object.
    ''' An empty selection gives an empty list. Example: 3 blocks and 2 walls give ["Alle
    ''' HMap-ElementTypen (5)", "HMapBlöcke (3)", "HMapSignatur-Mauern (2)"], while 3 blocks alone
    ''' give only ["HMapBlöcke (3)"].
    ''' </summary>
    Public Function getObjectTypesList() As List(Of String)
        getObjectTypesList = New List(Of String)
        If pSelectedAllObjs.Count > 0 Then
            getObjectTypesList.Add("Alle HMap-ElementTypen (" & pSelectedAllObjs.Count.ToString & ")")
            ' The order of these checks sets the order of the labels. Each label name before " ("
            ' must equal a Case text in getObjectProperties, so a renamed label must be renamed
            ' there too.
            If pSelObjs_PointBlock.Count > 0 Then : getObjectTypesList.Add("HMapBlöcke (" & pSelObjs_PointBlock.Count.ToString & ")") : End If
            If pSelObjs_SigBoesch.Count > 0 Then : getObjectTypesList.Add("HMapSignatur-Böschungen (" & pSelObjs_SigBoesch.Count.ToString & ")") : End If
            If pSelObjs_SigMauer.Count > 0 Then : getObjectTypesList.Add("HMapSignatur-Mauern (" & pSelObjs_SigMauer.Count.ToString & ")") : End If
            If pSelObjs_SigZaun.Count > 0 Then : getObjectTypesList.Add("HMapSignatur-Zäune (" & pSelObjs_SigZaun.Count.ToString & ")") : End If
            If pSelObjs_SigTreppe.Count > 0 Then : getObjectTypesList.Add("HMapSignatur-Treppe (" & pSelObjs_SigTreppe.Count.ToString & ")") : End If
            If pSelObjs_Dgm.Count > 0 Then : getObjectTypesList.Add("HMapGelände (" & pSelObjs_Dgm.Count.ToString & ")") : End If
            If pSelObjs_Profile.Count > 0 Then : getObjectTypesList.Add("HMapProfile (" & pSelObjs_Profile.Count.ToString & ")") : End If

            If pSelObjs_VerkFlaeche.Count > 0 Then : getObjectTypesList.Add("HMapVerkehr-Flächen (" & pSelObjs_VerkFlaeche.Count.ToString & ")") : End If
            If pSelObjs_VerkLinie.Count > 0 Then : getObjectTypesList.Add("HMapVerkehr-Linien (" & pSelObjs_VerkLinie.Count.ToString & ")") : End If
            If pSelObjs_VerkParkplatzFlaeche.Count > 0 Then : getObjectTypesList.Add("HMapVerkehr-Parkplatz-Flächen (" & pSelObjs_VerkParkplatzFlaeche.Count.ToString & ")") : End If
            If pSelObjs_CivilAlignment.Count > 0 Then : getObjectTypesList.Add("Civil-Alignment (" & pSelObjs_CivilAlignment.Count.ToString & ")") : End If
            If pSelObjs_CivilProfile.Count > 0 Then : getObjectTypesList.Add("Civil-Profil/Längenschnitt (" & pSelObjs_CivilProfile.Count.ToString & ")") : End If
            If pSelObjs_CivilProfileView.Count > 0 Then : getObjectTypesList.Add("Civil-ProfileView/Höhenplan (" & pSelObjs_CivilProfileView.Count.ToString & ")") : End If
            If pSelObjs_CivilSampleLine.Count > 0 Then : getObjectTypesList.Add("Civil-SampleLine/Querprofillinie (" & pSelObjs_CivilSampleLine.Count.ToString & ")") : End If
            If pSelObjs_CivilSectionLine.Count > 0 Then : getObjectTypesList.Add("Civil-SectionLine/Querprofillinie (" & pSelObjs_CivilSectionLine.Count.ToString & ")") : End If
            If pSelObjs_CivilSectionView.Count > 0 Then : getObjectTypesList.Add("Civil-SectionView/Querprofilplan (" & pSelObjs_CivilSectionView.Count.ToString & ")") : End If
            If pSelObjs_RasterDgm.Count > 0 Then : getObjectTypesList.Add("HMapGelände-Raster (" & pSelObjs_RasterDgm.Count.ToString & ")") : End If

            'Remove the first object if it is ALL and only one other object is included
            If getObjectTypesList.Count = 2 Then
                getObjectTypesList.RemoveAt(0)
            End If
        End If
    End Function

    ''' <summary>
    ''' Turns a label from getObjectTypesList back into the objects of that type. Null or empty text
    ''' returns Nothing, and an unknown label returns an empty ArrayList. A known label returns a
    ''' new list holding the same objects that sit in the per-type collection.
    ''' </summary>
    Public Function getObjectProperties(ByVal ComboListText As String) As ArrayList
        getObjectProperties = Nothing

        If Not ComboListText Is Nothing Then
            If ComboListText.Length > 0 Then
                ' The part of the label before "(" is cut off and trimmed, so the count suffix
                ' does not matter. For example, "HMapSignatur-Zäune (4)" selects the fence
                ' collection whatever the number is.
                Select Case TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(ComboListText, 0, "(").Trim
                    Case "HMapBlöcke"
                        getObjectProperties = Coll2Arraylist(pSelObjs_PointBlock)
                    Case "HMapSignatur-Böschungen"
                        getObjectProperties = Coll2Arraylist(pSelObjs_SigBoesch)
                    Case "HMapSignatur-Mauern"
                        getObjectProperties = Coll2Arraylist(pSelObjs_SigMauer)
                    Case "HMapSignatur-Zäune"
                        getObjectProperties = Coll2Arraylist(pSelObjs_SigZaun)
                    Case "HMapSignatur-Treppe"
                        getObjectProperties = Coll2Arraylist(pSelObjs_SigTreppe)
                    Case "HMapGelände"
                        getObjectProperties = Coll2Arraylist(pSelObjs_Dgm)
                    Case "HMapProfile"
                        getObjectProperties = Coll2Arraylist(pSelObjs_Profile)
                    Case "HMapVerkehr-Flächen"
                        getObjectProperties = Coll2Arraylist(pSelObjs_VerkFlaeche)
                    Case "HMapVerkehr-Linien"
                        getObjectProperties = Coll2Arraylist(pSelObjs_VerkLinie)
                    Case "HMapVerkehr-Parkplatz-Flächen"
                        getObjectProperties = Coll2Arraylist(pSelObjs_VerkParkplatzFlaeche)
                    Case "Civil-Alignment"
                        getObjectProperties = Coll2Arraylist(pSelObjs_CivilAlignment)
                    Case "Civil-Profil/Längenschnitt"
                        getObjectProperties = Coll2Arraylist(pSelObjs_CivilProfile)
                    Case "Civil-ProfileView/Höhenplan"
                        getObjectProperties = Coll2Arraylist(pSelObjs_CivilProfileView)
                    ' The SampleLine and SectionLine labels share the text after the slash but
                    ' differ before it, so the two cases stay distinct.
                    Case "Civil-SampleLine/Querprofillinie"
                        getObjectProperties = Coll2Arraylist(pSelObjs_CivilSampleLine)
                    Case "Civil-SectionLine/Querprofillinie"
                        getObjectProperties = Coll2Arraylist(pSelObjs_CivilSectionLine)
                    Case "Civil-SectionView/Querprofilplan"
                        getObjectProperties = Coll2Arraylist(pSelObjs_CivilSectionView)
                    Case "HMapGelände-Raster"
                        getObjectProperties = Coll2Arraylist(pSelObjs_RasterDgm)
                    Case Else
                        ' This is the path for the all-types label, such as "Alle
                        ' HMap-ElementTypen (5)". It returns an empty list, not Nothing.
                        Return New ArrayList
                End Select
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies the items in collection order into a new ArrayList. A Nothing or empty collection
    ''' gives an empty list, never Nothing. The list is new, but its entries are the same object
    ''' instances as in the collection.
    ''' </summary>
    Private Function Coll2Arraylist(ByRef Coll As Collection) As ArrayList
        Coll2Arraylist = New ArrayList
        If Not Coll Is Nothing Then
            If Coll.Count > 0 Then
                For Each Obj As Object In Coll
                    Coll2Arraylist.Add(Obj)
                Next
            End If
        End If
    End Function
#End Region

#Region "Shared Methods"
    ''' <summary>
    ''' Writes the edited properties of the given objects back to the drawing in one transaction. It
    ''' returns True only when that transaction was committed. ComboListText serves only as a gate
    ''' here: null or empty text skips the save entirely.
    ''' </summary>
    Public Shared Function saveObjectProperties(ByRef AcadDoc As Document, ByVal ComboListText As String, ByRef SelObjects() As Object) As Boolean
        saveObjectProperties = False
        If Not ComboListText Is Nothing Then
            If ComboListText.Length > 0 Then
                ' These default to True so that, when a running instance is absent, the restore
                ' step further down has a defined value.
                Dim EventsEnabled As Boolean = True
                Dim EventsEnabledDB As Boolean = True
                ' Event handling on the editor and database instances is turned off while saving.
                ' The changes made here then do not trigger those handlers; the previous states
                ' are restored after the Try block.
                If Not TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance Is Nothing Then
                    EventsEnabled = TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance.EnableEvents
                    TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance.EnableEvents = False
                End If
                If Not TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance Is Nothing Then
                    EventsEnabledDB = TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance.EnableEvents
                    TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance.EnableEvents = False
                End If
                Dim AcadDocL As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
                Dim Trans As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
                Try
                    ' The lock and the transaction come from AcadDocHandler, while the AcadDoc
                    ' parameter is only passed on to saveCacheData. The Finally block disposes the
                    ' transaction first and releases the lock after it, the reverse of the order
                    ' they were opened.
                    AcadDocL = AcadDocHandler.AcadDoc.LockDocument
                    Trans = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction
                    'LOOP Through the selected Objects
                    For Each TmpObj As Object In SelObjects
                        ' Entries that are not HMapObjectBase are skipped without error, so
                        ' SelObjects may hold mixed content, as a property grid selection can.
                        Dim HMapTmpObj As HMapObjectBase = TryCast(TmpObj, HMapObjectBase)
                        If Not HMapTmpObj Is Nothing Then
                            ' The match is on the exact runtime type name, so a class derived from
                            ' one of these types matches no case and is not saved.
                            Select Case HMapTmpObj.GetType.ToString
                                Case GetType(HMapBlock).ToString
                                    ' Blocks take a Boolean in place of the document, unlike the
                                    ' other types.
                                    DirectCast(HMapTmpObj, HMapBlock).saveCacheData(Trans, False)
                                Case GetType(HMapSigBoesch).ToString
                                    DirectCast(HMapTmpObj, HMapSigBoesch).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapSigMauer).ToString
                                    DirectCast(HMapTmpObj, HMapSigMauer).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapSigZaun).ToString
                                    DirectCast(HMapTmpObj, HMapSigZaun).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapSigTreppe).ToString
                                    DirectCast(HMapTmpObj, HMapSigTreppe).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapObjects.HMapDGM).ToString
                                    DirectCast(HMapTmpObj, HMapObjects.HMapDGM).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapProfile).ToString
                                    ' Profiles are the only type here that gets two extra True
                                    ' arguments; updateObjectGeoms passes the same pair.
                                    DirectCast(HMapTmpObj, HMapProfile).saveCacheData(Trans, AcadDoc, True, True)
                                Case GetType(HMapVerkFlaeche).ToString
                                    DirectCast(HMapTmpObj, HMapVerkFlaeche).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapVerkLinie).ToString
                                    DirectCast(HMapTmpObj, HMapVerkLinie).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapVerkParkplatzFlaeche).ToString  'HMapVerkParkplatzFlaeche
                                    DirectCast(HMapTmpObj, HMapVerkParkplatzFlaeche).saveCacheData(Trans, AcadDoc)

                                Case GetType(HMapCivilAlignment).ToString
                                    DirectCast(HMapTmpObj, HMapCivilAlignment).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapCivilProfile).ToString
                                    DirectCast(HMapTmpObj, HMapCivilProfile).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapCivilProfileView).ToString
                                    DirectCast(HMapTmpObj, HMapCivilProfileView).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapCivilSampleLine).ToString
                                    DirectCast(HMapTmpObj, HMapCivilSampleLine).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapCivilSectionLine).ToString
                                    DirectCast(HMapTmpObj, HMapCivilSectionLine).saveCacheData(Trans, AcadDoc)
                                Case GetType(HMapCivilSectionView).ToString
                                    DirectCast(HMapTmpObj, HMapCivilSectionView).saveCacheData(Trans, AcadDoc)


                                Case GetType(HMapRasterDGM).ToString
                                    DirectCast(HMapTmpObj, HMapRasterDGM).saveCacheData(Trans, AcadDoc)
                            End Select
                        End If
                    Next 'TmpObj

                    ' The commit happens only after every object has been written. An exception in
                    ' any saveCacheData skips it, and disposing the uncommitted transaction in
                    ' Finally then discards the changes of all objects in this call.
                    Trans.Commit()
                    saveObjectProperties = True
                    'Refresh screen to show the modifications
                    AcadDocHandler.AcadDocED.UpdateScreen()
                Catch ex As System.Exception
                    ' The error is reported through the messaging helper and the function returns
                    ' False; the exception is not passed on to the caller.
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Speichern der Objekteigenschaften", "TORTERIO.HMap.HMapSelection.saveObjectProperties", ex)
                Finally
                    If Not Trans Is Nothing Then
                        Trans.Dispose()
                        Trans = Nothing
                    End If

                    If Not AcadDocL Is Nothing Then
                        'Release the lock to the document
                        AcadDocL.Dispose()
                        AcadDocL = Nothing
                    End If
                End Try
                ' The event states are restored after the Try block, on both success and failure,
                ' because the exception was already caught.
                If Not TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance Is Nothing Then
                    TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance.EnableEvents = EventsEnabled
                End If
                If Not TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance Is Nothing Then
                    TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance.EnableEvents = EventsEnabledDB
                End If
            End If
        End If

        ' This runs on every call, even when the text was empty and nothing was saved.
        If Not TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance Is Nothing Then TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance.cleanObjColl()
    End Function

    ''' <summary>
    ''' Re-saves only the modified objects that depend on one of the changed entities in ObjIDs,
    ''' using the caller's transaction without committing it. With no objects, or with ObjIDs empty
    ''' or Nothing, it does nothing and returns True.
    ''' </summary>
    Public Shared Function updateObjectGeoms(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Document, _
                                             ByRef HMapModifiedObjs As HMapSelection, ByRef ObjIDs As ObjectIdCollection) As Boolean

        updateObjectGeoms = True
        If Not HMapModifiedObjs Is Nothing Then
            ' Passing "" makes Count return the total of all types.
            If HMapModifiedObjs.Count("") > 0 Then
                If Not ObjIDs Is Nothing Then
                    If ObjIDs.Count > 0 Then
                        Try
                            ' The undo mark groups every save in the loop into one undo step of
                            ' the COM document; EndUndoMark in Finally closes that group even
                            ' after an error.
                            DirectCast(TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, False), Interop.IAcadDocument).StartUndoMark()

                            For Each TmpObj As HMapObjectBase In HMapModifiedObjs.pSelectedAllObjs
                                Select Case TmpObj.GetType.ToString
                                    Case GetType(HMapBlock).ToString
                                        ' Blocks do not check ObjIDs. They are re-saved only while
                                        ' annotation scaling is active in the scale list editor,
                                        ' and then every selected block is saved.
                                        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then
                                            With DirectCast(TmpObj, HMapBlock)
                                                .saveCacheData(TrAct, False)
                                            End With
                                        End If
                                    Case GetType(HMapSigBoesch).ToString
                                        With DirectCast(TmpObj, HMapSigBoesch)
                                            ' Signature types are re-saved only when
                                            ' isBorderIncluded reports one of their border
                                            ' entities among ObjIDs.
                                            If .isBorderIncluded(ObjIDs) Then
                                                .saveCacheData(TrAct, AcadDoc)
                                            End If
                                        End With
                                    Case GetType(HMapSigMauer).ToString
                                        With DirectCast(TmpObj, HMapSigMauer)
                                            If .isBorderIncluded(ObjIDs) Then
                                                .saveCacheData(TrAct, AcadDoc)
                                            End If
                                        End With
                                    Case GetType(HMapSigZaun).ToString
                                        With DirectCast(TmpObj, HMapSigZaun)
                                            If .isBorderIncluded(ObjIDs) Then
                                                .saveCacheData(TrAct, AcadDoc)
                                            End If
                                        End With
                                    Case GetType(HMapSigTreppe).ToString
                                        With DirectCast(TmpObj, HMapSigTreppe)
                                            If .isBorderIncluded(ObjIDs) Then
                                                .saveCacheData(TrAct, AcadDoc)
                                            End If
                                        End With
                                    ' Terrain and raster terrain objects are left untouched. The
                                    ' Civil types have no case at all, so they also pass through
                                    ' unchanged.
                                    Case GetType(HMapObjects.HMapDGM).ToString
                                        'Do nothing
                                    Case GetType(HMapRasterDGM).ToString
                                        'Do nothing
                                    Case GetType(HMapProfile).ToString
                                        ' Profiles and the traffic types test their base entity
                                        ' with isBaseEntIncluded in place of a border.
                                        With DirectCast(TmpObj, HMapProfile)
                                            If .isBaseEntIncluded(ObjIDs) Then
                                                .saveCacheData(TrAct, AcadDoc, True, True)
                                            End If
                                        End With
                                    Case GetType(HMapVerkFlaeche).ToString
                                        With DirectCast(TmpObj, HMapVerkFlaeche)
                                            If .isBaseEntIncluded(ObjIDs) Then
                                                .saveCacheData(TrAct, AcadDoc)
                                            End If
                                        End With
                                    Case GetType(HMapVerkLinie).ToString
                                        With DirectCast(TmpObj, HMapVerkLinie)
                                            If .isBaseEntIncluded(ObjIDs) Then
                                                .saveCacheData(TrAct, AcadDoc)
                                            End If
                                        End With
                                    Case GetType(HMapVerkParkplatzFlaeche).ToString  'HMapVerkParkplatzFlaeche
                                        With DirectCast(TmpObj, HMapVerkParkplatzFlaeche)
                                            If .isBaseEntIncluded(ObjIDs) Then
                                                .saveCacheData(TrAct, AcadDoc)
                                            End If
                                        End With
                                End Select
                            Next
                        Catch ex As System.Exception
                            ' The first exception ends the loop, so the objects after it are not
                            ' updated, and the function returns False.
                            updateObjectGeoms = False
                        Finally
                            DirectCast(TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, False), Interop.IAcadDocument).EndUndoMark()
                        End Try
                    End If
                End If
            End If
        End If
        Return updateObjectGeoms
    End Function

    ''' <summary>
    ''' Re-saves, without any ObjIDs filter, each wall, slope, fence and stair signature and each
    ''' traffic area and parking area in the caller's transaction. Other types, traffic lines among
    ''' them, pass through unchanged. It returns True on success or with nothing to do, and False if
    ''' any object throws; objects after the failing one are skipped.
    ''' </summary>
    Public Shared Function updateSigGeoms(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Document, ByRef HMapModifiedObjs As HMapSelection) As Boolean
        updateSigGeoms = True
        If Not HMapModifiedObjs Is Nothing Then
            If HMapModifiedObjs.Count("") > 0 Then
                Try
                    For Each TmpObj As HMapObjectBase In HMapModifiedObjs.pSelectedAllObjs
                        Select Case TmpObj.GetType.ToString
                            Case GetType(HMapSigBoesch).ToString
                                Dim TmpSigBoesch As HMapSigBoesch = DirectCast(TmpObj, HMapSigBoesch)
                                ' The DirectCast follows an exact type-name match, so the cast
                                ' itself cannot fail here.
                                If Not TmpSigBoesch Is Nothing Then : TmpSigBoesch.saveCacheData(TrAct, AcadDoc) : End If
                            Case GetType(HMapSigMauer).ToString
                                Dim TmpSigMauer As HMapSigMauer = DirectCast(TmpObj, HMapSigMauer)
                                If Not TmpSigMauer Is Nothing Then : TmpSigMauer.saveCacheData(TrAct, AcadDoc) : End If
                            Case GetType(HMapSigZaun).ToString
                                Dim TmpSigZaun As HMapSigZaun = DirectCast(TmpObj, HMapSigZaun)
                                If Not TmpSigZaun Is Nothing Then : TmpSigZaun.saveCacheData(TrAct, AcadDoc) : End If
                            Case GetType(HMapSigTreppe).ToString
                                Dim TmpSigTreppe As HMapSigTreppe = DirectCast(TmpObj, HMapSigTreppe)
                                If Not TmpSigTreppe Is Nothing Then : TmpSigTreppe.saveCacheData(TrAct, AcadDoc) : End If
                            Case GetType(HMapVerkFlaeche).ToString
                                Dim TmpVerkFlaeche As HMapVerkFlaeche = DirectCast(TmpObj, HMapVerkFlaeche)
                                If Not TmpVerkFlaeche Is Nothing Then : TmpVerkFlaeche.saveCacheData(TrAct, AcadDoc) : End If
                            Case GetType(HMapVerkParkplatzFlaeche).ToString
                                Dim TmpVerkParkplatzFlaeche As HMapVerkParkplatzFlaeche = DirectCast(TmpObj, HMapVerkParkplatzFlaeche)
                                If Not TmpVerkParkplatzFlaeche Is Nothing Then : TmpVerkParkplatzFlaeche.saveCacheData(TrAct, AcadDoc) : End If
                        End Select
                    Next
                Catch ex As System.Exception
                    updateSigGeoms = False
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Calls explodeSig on each wall, slope, fence and stair signature and on each traffic line,
    ''' area and parking area, in the order they were added, and passes EraseSigLines through to
    ''' each object. The work is done in the caller's transaction and nothing is committed here. The
    ''' first exception stops the loop and returns False.
    ''' </summary>
    Public Shared Function explodeSigGeoms(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Document, ByRef HMapModifiedObjs As HMapSelection, ByVal EraseSigLines As Boolean) As Boolean
        explodeSigGeoms = True
        If Not HMapModifiedObjs Is Nothing Then
            If HMapModifiedObjs.Count("") > 0 Then
                Try
                    For Each TmpObj As HMapObjectBase In HMapModifiedObjs.pSelectedAllObjs
                        Select Case TmpObj.GetType.ToString
                            Case GetType(HMapSigBoesch).ToString
                                Dim TmpSigBoesch As HMapSigBoesch = DirectCast(TmpObj, HMapSigBoesch)
                                If Not TmpSigBoesch Is Nothing Then : TmpSigBoesch.explodeSig(TrAct, AcadDoc, EraseSigLines) : End If
                            Case GetType(HMapSigMauer).ToString
                                Dim TmpSigMauer As HMapSigMauer = DirectCast(TmpObj, HMapSigMauer)
                                If Not TmpSigMauer Is Nothing Then : TmpSigMauer.explodeSig(TrAct, AcadDoc, EraseSigLines) : End If
                            Case GetType(HMapSigZaun).ToString
                                Dim TmpSigZaun As HMapSigZaun = DirectCast(TmpObj, HMapSigZaun)
                                If Not TmpSigZaun Is Nothing Then : TmpSigZaun.explodeSig(TrAct, AcadDoc, EraseSigLines) : End If
                            Case GetType(HMapSigTreppe).ToString
                                Dim TmpSigTreppe As HMapSigTreppe = DirectCast(TmpObj, HMapSigTreppe)
                                If Not TmpSigTreppe Is Nothing Then : TmpSigTreppe.explodeSig(TrAct, AcadDoc, EraseSigLines) : End If
                            Case GetType(HMapVerkLinie).ToString
                                Dim TmpVerkLinie As HMapVerkLinie = DirectCast(TmpObj, HMapVerkLinie)
                                If Not TmpVerkLinie Is Nothing Then : TmpVerkLinie.explodeSig(TrAct, AcadDoc, EraseSigLines) : End If
                            Case GetType(HMapVerkFlaeche).ToString
                                Dim TmpVerkFlaeche As HMapVerkFlaeche = DirectCast(TmpObj, HMapVerkFlaeche)
                                If Not TmpVerkFlaeche Is Nothing Then : TmpVerkFlaeche.explodeSig(TrAct, AcadDoc, EraseSigLines) : End If
                            Case GetType(HMapVerkParkplatzFlaeche).ToString
                                Dim TmpVerkParkplatzFlaeche As HMapVerkParkplatzFlaeche = DirectCast(TmpObj, HMapVerkParkplatzFlaeche)
                                If Not TmpVerkParkplatzFlaeche Is Nothing Then : TmpVerkParkplatzFlaeche.explodeSig(TrAct, AcadDoc, EraseSigLines) : End If
                        End Select
                    Next
                Catch ex As System.Exception
                    explodeSigGeoms = False
                End Try
            End If
        End If
    End Function


#Region "PropertyGrid Methods"
    ''' <summary>
    ''' Reading uses only the main grid. Writing sets the main grid and, if the second UI exists,
    ''' the same object there, so both show one selection.
    ''' </summary>
    Public Shared Property PGSelectedObject() As Object
        Get
            Return AppGlobal.HMapMainUI.PG_HMapMain.SelectedObject

        End Get
        Set(ByVal Value As Object)
            AppGlobal.HMapMainUI.PG_HMapMain.SelectedObject = Value
            If Not AppGlobal.HMapAGMainUI Is Nothing Then
                AppGlobal.HMapAGMainUI.SelectedObject = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the multi-object form of PGSelectedObject, with the same rule: the main grid is
    ''' always set and the second UI only when it exists.
    ''' </summary>
    Public Shared Property PGSelectedObjects() As Object()
        Get
            Return AppGlobal.HMapMainUI.PG_HMapMain.SelectedObjects
        End Get
        Set(ByVal Value As Object())
            AppGlobal.HMapMainUI.PG_HMapMain.SelectedObjects = Value
            If Not AppGlobal.HMapAGMainUI Is Nothing Then
                AppGlobal.HMapAGMainUI.SelectedObjects = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Handles a finished property edit in either grid. It saves the edit through AppGlobal using
    ''' the type label currently chosen in the main UI combo, then copies the selection to the other
    ''' grid. If the grid has no selected objects, it returns at once.
    ''' </summary>
    Public Shared Sub PGPropertyValueChanged(ByRef PGControl As PropertyGrid)
        If PGControl.SelectedObjects Is Nothing Then Exit Sub
        ' Grids are told apart by control name: the main grid first, then the second UI's grid.
        If PGControl.Name = AppGlobal.HMapMainUI.PG_HMapMain.Name Then
            ' The type label passed here comes from the main UI combo in both branches, so edits
            ' made in the second grid are saved under the type chosen in the main UI.
            AppGlobal.saveAcadSelectionPropertiesByType(AppGlobal.HMapMainUI.COMB_HMapProperties_SelectedObjects.Text)
            'Update the Value:
            If AppGlobal.HMapMainUI.PG_HMapMain.SelectedObjects(0).GetType.Equals(GetType(HMapRasterDGM)) Then
                ' For raster terrain, assigning the same array back makes the grid read the values
                ' again. Only the type of the first selected object decides this.
                AppGlobal.HMapMainUI.PG_HMapMain.SelectedObjects = AppGlobal.HMapMainUI.PG_HMapMain.SelectedObjects
            End If

            ' The second grid is updated only when its UI exists.
            If Not AppGlobal.HMapAGMainUI Is Nothing Then AppGlobal.HMapAGMainUI.SelectedObjects = AppGlobal.HMapMainUI.PG_HMapMain.SelectedObjects
        ElseIf PGControl.Name = AppGlobal.HMapAGMainUI.PGMain.Name Then
            ' Edits in the second grid are saved the same way, then pushed to the main grid so
            ' both show the same objects.
            AppGlobal.saveAcadSelectionPropertiesByType(AppGlobal.HMapMainUI.COMB_HMapProperties_SelectedObjects.Text)

            If AppGlobal.HMapAGMainUI.SelectedObjects(0).GetType.Equals(GetType(HMapRasterDGM)) Then AppGlobal.HMapAGMainUI.SelectedObjects = AppGlobal.HMapAGMainUI.SelectedObjects
            AppGlobal.HMapMainUI.PG_HMapMain.SelectedObjects = AppGlobal.HMapAGMainUI.SelectedObjects
        End If
    End Sub
    ''' <summary>
    ''' This is a reentrancy flag for PGSelectedObjectsChanged. It is set around Refresh and reset
    ''' in Finally, so an exception cannot leave it stuck at True.
    ''' </summary>
    Private Shared pPGRefreshing As Boolean
    ''' <summary>
    ''' Property Grid Event: expands the categories of the property grid after the selected objects have changed
    ''' </summary>
    Public Shared Sub PGSelectedObjectsChanged(ByRef PG As PropertyGrid)
        ' Mono's PropertyGrid.Refresh sets the selected objects again and so raises this event inside Refresh: skip that.
        If pPGRefreshing Then Return
        ' This branch covers a single object, or several objects whose first is not a block. With
        ' more than one top category it expands all of them except "Global", "Misc" and
        ' "Sonstiges"; with exactly one it expands that one.
        If Not PG.SelectedObject Is Nothing AndAlso (PG.SelectedObjects.Length <= 1 OrElse Not PG.SelectedObject.GetType().Equals(GetType(HMapBlock))) Then
            Try
                pPGRefreshing = True
                ' The grid is refreshed before it is collapsed, so the collapse and expand steps
                ' work on the rebuilt items rather than the old ones.
                PG.Refresh()
                PG.SuspendLayout()
                PG.CollapseAllGridItems()
                ' The selected item is followed up through its parents to the root, whose children
                ' are the top-level categories.
                Dim TopParent As GridItem = PG.SelectedGridItem
                While Not (TopParent.Parent Is Nothing)
                    TopParent = TopParent.Parent
                End While
                ' For example, with categories "Global", "Geometrie" and "Misc", only "Geometrie"
                ' is expanded. With only "Misc" present, the Else branch still expands it, so the
                ' grid is never left fully collapsed.
                If (TopParent.GridItems.Count > 1) Then
                    For Each Item As GridItem In TopParent.GridItems
                        If Not (Item.Label = "Global" OrElse Item.Label = "Misc" OrElse Item.Label = "Sonstiges") Then
                            Item.Expanded = True
                        End If
                    Next
                Else
                    TopParent.GridItems(0).Expanded = True
                End If
            Catch ex As System.Exception
            Finally
                pPGRefreshing = False
                PG.ResumeLayout()
            End Try
        ElseIf PG.SelectedObjects.Length > 1 AndAlso PG.SelectedObject.GetType().Equals(GetType(HMapBlock)) Then
            ' This branch covers a multi-selection whose first object is a block. Here every top
            ' category is expanded, "Global" and "Misc" included.
            Try
                pPGRefreshing = True
                PG.Refresh()
                PG.SuspendLayout()
                PG.CollapseAllGridItems()
                Dim TopParent As GridItem = PG.SelectedGridItem
                While Not (TopParent.Parent Is Nothing)
                    TopParent = TopParent.Parent
                End While
                ' There is no single-category special case here, because the loop already expands
                ' however many categories exist.
                For Each Item As GridItem In TopParent.GridItems
                    Item.Expanded = True
                Next
            Catch ex As System.Exception
            Finally
                ' Errors in either branch are swallowed. This Finally still clears the flag and
                ' resumes layout, so the next selection change is handled normally.
                pPGRefreshing = False
                PG.ResumeLayout()
            End Try
        End If
    End Sub
#End Region

#End Region

End Class
