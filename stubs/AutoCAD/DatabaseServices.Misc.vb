' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: groups, draw order, layouts, cloning, file enums): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum FileOpenMode
        OpenForReadAndReadShare = 1
        OpenForReadAndAllShare = 3
    End Enum

    Public Enum DwgVersion
        Current = 33
        Newest = 33
    End Enum

    ''' <summary>
    ''' Only Ignore and Replace exist in this stub; AutoCAD's DuplicateRecordCloning has further
    ''' members, such as MangleName and XrefMangleName.
    ''' </summary>
    Public Enum DuplicateRecordCloning
        Ignore = 1
        Replace = 2
    End Enum

    ''' <summary>Source id → clone id of one cloning operation.</summary>
    Public Class IdMapping
        Inherits DisposableWrapper

        ''' <summary>
        ''' The source-to-clone pairs can be read only inside this stub. AutoCAD's IdMapping exposes
        ''' them publicly through its indexer, Lookup and enumeration of IdPair values.
        ''' </summary>
        Friend ReadOnly Map As New Dictionary(Of ObjectId, ObjectId)

        Public Sub New()
        End Sub
    End Class

    ''' <summary>Named selection set of entities (entry of the "ACAD_GROUP" dictionary).</summary>
    <DxfClass("GROUP")> Public Class Group
        Inherits DBObject

        Private m_description As String = ""
        Private m_selectable As Boolean = True
        Private m_ids As New List(Of ObjectId)

        Public Sub New()
        End Sub

        Public Sub New(ByVal grpDesc As String, ByVal selectable As Boolean)
            m_description = If(grpDesc, "")
            m_selectable = selectable
        End Sub

        Public Sub Append(ByVal ids As ObjectIdCollection)
            AssertWriteEnabled()
            For Each i As ObjectId In ids
                If Not m_ids.Contains(i) Then m_ids.Add(i)
            Next
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            w.Write(300, m_description)
            w.Write(70, 0)
            w.Write(71, m_selectable)
            For Each i In m_ids
                w.Write(340, i)
            Next
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 300 : m_description = value
                Case 71 : m_selectable = DxfWriter.ToInt(value) <> 0
                Case 340 : m_ids.Add(DxfId(value))
            End Select
        End Sub
    End Class

    ''' <summary>Draw order of a block's entities (kept in the block's extension dictionary as "ACAD_SORTENTS").</summary>
    <DxfClass("SORTENTSTABLE", "AcDbSortentsTable")> Public Class DrawOrderTable
        Inherits DBObject

        Private m_blockId As ObjectId
        Private m_order As New List(Of ObjectId)

        Friend Sub New()
        End Sub

        Friend Sub New(ByVal blockId As ObjectId)
            m_blockId = blockId
        End Sub

        ''' <summary>Current order: the block's entities, those moved first, the rest in the order they were appended.</summary>
        Friend Function FullOrder() As List(Of ObjectId)
            Dim btr = TryCast(m_blockId.Target, BlockTableRecord)
            Dim r = m_order.Where(Function(i) Not i.IsErased).ToList()
            If btr IsNot Nothing Then
                For Each e In btr.EntityIds
                    If Not e.IsErased AndAlso Not r.Contains(e) Then r.Add(e)
                Next
            End If
            Return r
        End Function

        Public Sub MoveToBottom(ByVal objectIds As ObjectIdCollection)
            Dim moved = MovedIds(objectIds)
            m_order = moved.Concat(FullOrder().Where(Function(i) Not moved.Contains(i))).ToList()
        End Sub

        Public Sub MoveToTop(ByVal objectIds As ObjectIdCollection)
            Dim moved = MovedIds(objectIds)
            m_order = FullOrder().Where(Function(i) Not moved.Contains(i)).Concat(moved).ToList()
        End Sub

        ''' <summary>The ids (in their current draw order); each must be an entity of the block.</summary>
        Private Function MovedIds(ByVal objectIds As ObjectIdCollection) As List(Of ObjectId)
            AssertWriteEnabled()
            Dim full = FullOrder()
            Dim ids = objectIds.Cast(Of ObjectId)().ToList()
            If ids.Any(Function(i) Not full.Contains(i)) Then Throw New Exception(ErrorStatus.InvalidInput)
            Return full.Where(Function(i) ids.Contains(i)).ToList()
        End Function

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            w.Write(330, m_blockId)
            For Each i In m_order
                w.Write(331, i)
            Next
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 330 : m_blockId = DxfId(value)
                Case 331 : m_order.Add(DxfId(value))
            End Select
        End Sub
    End Class

    ''' <summary>Plot settings: device (PC3 / printer name) and paper (canonical media name).</summary>
    <DxfClass("PLOTSETTINGS")> Public Class PlotSettings
        Inherits DBObject

        Private m_modelType As Boolean
        Private m_device As String = "None"
        Private m_media As String = ""

        Friend Sub New()
        End Sub

        Public Sub New(ByVal modelType As Boolean)
            m_modelType = modelType
        End Sub

        Public Overridable ReadOnly Property ModelType As Boolean
            Get
                Return m_modelType
            End Get
        End Property

        Friend Sub SetDevice(ByVal device As String, ByVal media As String)
            AssertWriteEnabled()
            m_device = device
            If media IsNot Nothing Then m_media = media
        End Sub

        ''' <summary>Takes over the plot settings of another PlotSettings or Layout.</summary>
        Public Sub CopyFrom(ByVal otherObject As Autodesk.AutoCAD.Runtime.RXObject)
            Dim o = TryCast(otherObject, PlotSettings)
            If o Is Nothing Then Throw New Exception(ErrorStatus.WrongObjectType)
            AssertWriteEnabled()
            m_device = o.m_device
            m_media = o.m_media
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            w.Write(2, m_device)
            w.Write(4, m_media)
            w.Write(70, If(m_modelType, 1024, 0))
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 2 : m_device = value
                Case 4 : m_media = value
                Case 70 : m_modelType = (DxfWriter.ToInt(value) And 1024) <> 0
            End Select
        End Sub
    End Class

    ''' <summary>Sets plot settings values (the stand-in has no device list to check the names against).</summary>
    Public NotInheritable Class PlotSettingsValidator
        Private Shared ReadOnly s_current As New PlotSettingsValidator()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Current As PlotSettingsValidator
            Get
                Return s_current
            End Get
        End Property

        Public Sub SetPlotConfigurationName(ByVal plotSet As PlotSettings, ByVal plotDeviceName As String, ByVal mediaName As String)
            If plotSet Is Nothing OrElse String.IsNullOrEmpty(plotDeviceName) Then Throw New Exception(ErrorStatus.InvalidInput)
            plotSet.SetDevice(plotDeviceName, mediaName)
        End Sub
    End Class

    ''' <summary>A layout tab: its name, tab order and the block (*Model_Space, *Paper_Space…) it shows.</summary>
    <DxfClass("LAYOUT")> Public Class Layout
        Inherits PlotSettings

        Private m_name As String = ""
        Private m_tabOrder As Integer
        Private m_blockId As ObjectId

        Friend Sub New()
        End Sub

        Public ReadOnly Property LayoutName As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property BlockTableRecordId As ObjectId
            Get
                Return m_blockId
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType As Boolean
            Get
                Dim b = TryCast(m_blockId.Target, BlockTableRecord)
                Return b IsNot Nothing AndAlso String.Equals(b.Name, BlockTableRecord.ModelSpace, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Friend Sub Init(ByVal name As String, ByVal tabOrder As Integer, ByVal blockId As ObjectId)
            m_name = name
            m_tabOrder = tabOrder
            m_blockId = blockId
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(1, m_name)
            w.Write(71, m_tabOrder)
            w.Write(340, m_blockId)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 1 : m_name = value
                Case 71 : m_tabOrder = DxfWriter.ToInt(value)
                Case 340 : m_blockId = DxfId(value)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub
    End Class

    ''' <summary>Layouts of the working database; CurrentLayout switches the space drawn in.</summary>
    Public NotInheritable Class LayoutManager
        Inherits RXObject

        Private Shared ReadOnly s_current As New LayoutManager()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Current As LayoutManager
            Get
                Return s_current
            End Get
        End Property

        Private Shared Function Db() As Database
            Dim d = HostApplicationServices.WorkingDatabase
            If d Is Nothing Then Throw New Exception(ErrorStatus.NoDatabase)
            Return d
        End Function

        ''' <summary>Id of the layout of that name, Null when there is none.</summary>
        Public Function GetLayoutId(ByVal name As String) As ObjectId
            Dim l = Db().FindLayout(name)
            Return If(l Is Nothing, ObjectId.Null, l.ObjectId)
        End Function

        ''' <summary>New layout tab (last) with its own paper space block "*Paper_SpaceN".</summary>
        Public Function CreateLayout(ByVal newName As String) As ObjectId
            Dim d = Db()
            SymbolUtilityServices.ValidateSymbolName(newName, False)
            If d.FindLayout(newName) IsNot Nothing Then Throw New Exception(ErrorStatus.DuplicateKey)
            Return d.AddLayout(newName)
        End Function

        Public Property CurrentLayout As String
            Get
                Return Db().CurrentLayoutName
            End Get
            Set(ByVal value As String)
                ' Setting only stores the layout's own spelling of the name, which the getter then
                ' returns. In AutoCAD, setting CurrentLayout also makes that layout the active tab
                ' in the editor.
                Dim d = Db()
                If d.FindLayout(value) Is Nothing Then Throw New Exception(ErrorStatus.KeyNotFound)
                d.CurrentLayoutName = d.FindLayout(value).LayoutName
            End Set
        End Property
    End Class

    Partial Public Class Database

        Private m_currentLayout As String = "Model"

        Friend Property CurrentLayoutName As String
            Get
                Return m_currentLayout
            End Get
            Set(ByVal value As String)
                m_currentLayout = value
            End Set
        End Property

        Friend Function FindLayout(ByVal name As String) As Layout
            Dim dict = DirectCast(NamedDictionary("ACAD_LAYOUT").Target, DBDictionary)
            For Each e In dict.Entries()
                Dim l = TryCast(e.Value.Target, Layout)
                If l IsNot Nothing AndAlso String.Equals(l.LayoutName, name, StringComparison.OrdinalIgnoreCase) Then Return l
            Next
            Return Nothing
        End Function

        ''' <summary>Layouts "Model" and "Layout1" for *Model_Space / *Paper_Space when missing.</summary>
        Friend Sub EnsureLayouts()
            Dim dictId = NamedDictionary("ACAD_LAYOUT")
            Dim dict = DirectCast(dictId.Target, DBDictionary)
            Dim bt = BlockTableInternal
            Dim i = 0
            For Each pair In {New String() {BlockTableRecord.ModelSpace, "Model"}, New String() {BlockTableRecord.PaperSpace, "Layout1"}}
                Dim btr = DirectCast(bt.Find(pair(0), False).Target, BlockTableRecord)
                If btr.LayoutId.IsNull OrElse Not btr.LayoutId.IsValid Then
                    Dim l As New Layout()
                    l.Init(pair(1), i, btr.ObjectId)
                    Dim lid = AddObject(l, dictId, 0)
                    dict.AddRead(pair(1), lid)
                    btr.DxfIn(340, lid.Handle.ToString())
                End If
                i += 1
            Next
        End Sub

        Friend Function AddLayout(ByVal name As String) As ObjectId
            Dim bt = BlockTableInternal
            Dim n = 0
            While bt.Has(BlockTableRecord.PaperSpace & n.ToString(Globalization.CultureInfo.InvariantCulture))
                n += 1
            End While
            bt.AssertWriteEnabled()
            Dim btr As New BlockTableRecord()
            btr.DxfIn(2, BlockTableRecord.PaperSpace & n.ToString(Globalization.CultureInfo.InvariantCulture))
            Dim bid = AddObject(btr, bt.ObjectId, 0)
            bt.RecordIds.Add(bid)
            Dim dictId = NamedDictionary("ACAD_LAYOUT")
            Dim dict = DirectCast(dictId.Target, DBDictionary)
            dict.AssertWriteEnabled()
            Dim l As New Layout()
            l.Init(name, dict.Entries().Count, bid)
            Dim lid = AddObject(l, dictId, 0)
            dict.AddRead(name, lid)
            btr.LayoutId = lid
            Return lid
        End Function

        ''' <summary>Block definitions of the drawing's draw order tables.</summary>
        Friend Function DrawOrderTableOf(ByVal btr As BlockTableRecord) As ObjectId
            If btr.ExtensionDictionary.IsNull OrElse btr.ExtensionDictionary.IsErased Then btr.CreateExtensionDictionary()
            Dim xd = DirectCast(btr.ExtensionDictionary.Target, DBDictionary)
            If xd.Contains("ACAD_SORTENTS") Then Return xd.GetAt("ACAD_SORTENTS")
            Return xd.SetAt("ACAD_SORTENTS", New DrawOrderTable(btr.ObjectId))
        End Function

    End Class

End Namespace
