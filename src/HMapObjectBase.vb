Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class HMapObjects

    ''' <summary>
    ''' Base of every HMap object (points, signatures, profiles, terrain models, traffic objects).
    ''' An object is known by its Key, the XData application name that its drawing entities carry,
    ''' and by the ObjectId of its main entity.
    ''' </summary>
    Public MustInherit Class HMapObjectBase

        Protected pParentClassType As Type
        Protected Friend pObjID As ObjectId = ObjectId.Null
        Protected pKey As String = ""
        Protected pName As String = ""
        Protected pLayerName As String = ""
        Protected pDescription As String = ""
        Protected Friend isChanged As Boolean = False
        Protected pSlaveObjectIDs As ObjectIdCollection
        Private pCacheValuesOK As Boolean = False

        Public Sub New(ByRef ParentClassType As Type)
            pParentClassType = ParentClassType
            pSlaveObjectIDs = New ObjectIdCollection
        End Sub

        Public Sub New(ByRef ParentClassType As Type, ByRef ObjID As ObjectId, ByVal Key As String)
            Me.New(ParentClassType)
            pObjID = ObjID
            pKey = If(Key, "")
        End Sub

        Public Overridable Sub myFinalize()
            If pSlaveObjectIDs IsNot Nothing Then pSlaveObjectIDs.Clear()
            pCacheValuesOK = False
        End Sub

#Region "Properties"
        ''' <summary>Identification of the object: the XData application name of its entities.</summary>
        <Browsable(False)>
        Public ReadOnly Property Key As String
            Get
                Return pKey
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ObjID As ObjectId
            Get
                Return pObjID
            End Get
        End Property

        <Browsable(False)>
        Public Property CacheValuesOK As Boolean
            Get
                Return pCacheValuesOK
            End Get
            Set(value As Boolean)
                pCacheValuesOK = value
            End Set
        End Property

        <Browsable(False)>
        Public Overridable Property Name As String
            Get
                Return pName
            End Get
            Set(value As String)
                pName = value
                isChanged = True
            End Set
        End Property

        <Category("allgemein")>
        <DisplayName("Layer")>
        <Description("Layer des Objekts")>
        Public Overridable Property LayerName As String
            Get
                Return pLayerName
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Trim.Length > 0 AndAlso value <> pLayerName Then
                    pLayerName = value.Trim
                    isChanged = True
                End If
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property Description As String
            Get
                Return pDescription
            End Get
        End Property
#End Region

#Region "Cache"
        ''' <summary>Common part: reads the layer of the main entity.</summary>
        Public Function getCacheData(ByRef TrAct As Transaction) As Boolean
            If TrAct Is Nothing OrElse Not pObjID.IsValid OrElse pObjID.IsErased Then Return False
            Dim ent As Entity = TryCast(TrAct.GetObject(pObjID, OpenMode.ForRead), Entity)
            If ent Is Nothing Then Return False
            pLayerName = ent.Layer
            Return True
        End Function

        ''' <summary>Common part: moves the main entity to the chosen layer (when it exists).</summary>
        Public Function saveCacheData(ByRef TrAct As Transaction) As Boolean
            If TrAct Is Nothing OrElse Not pObjID.IsValid OrElse pObjID.IsErased Then Return False
            Dim ent As Entity = TryCast(TrAct.GetObject(pObjID, OpenMode.ForRead), Entity)
            If ent Is Nothing Then Return False
            If pLayerName.Length > 0 AndAlso ent.Layer <> pLayerName Then
                Dim lt As LayerTable = CType(TrAct.GetObject(ent.Database.LayerTableId, OpenMode.ForRead), LayerTable)
                If lt.Has(pLayerName) Then
                    If Not ent.IsWriteEnabled Then ent.UpgradeOpen()
                    ent.Layer = pLayerName
                End If
            End If
            Return True
        End Function

        Public Overridable Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            CacheValuesOK = getCacheData(TrAct)
            Return CacheValuesOK
        End Function

        Public Overridable Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            Return saveCacheData(TrAct)
        End Function

        ''' <summary>Reads the settings' defaults into the object; True when they are usable.</summary>
        Public Overridable Function getDefaults() As Boolean
            Return True
        End Function
#End Region

#Region "Geometry"
        ''' <summary>Collects the entities of the object (by its Key); ReInit reads them anew.</summary>
        Public Overridable Function getAllGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            Return pObjID.IsValid AndAlso Not pObjID.IsErased
        End Function

        ''' <summary>Removes the HMap link from the object's entities; the generated ones are erased when asked.</summary>
        Public Overridable Function explodeSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal EraseSigLines As Boolean) As Boolean
            Return removeXData(TrAct, pObjID, pKey)
        End Function

        ''' <summary>True when one of the ObjIDs is an entity the object is built on.</summary>
        Public Overridable Function isBaseEntIncluded(ByRef ObjIDs As ObjectIdCollection) As Boolean
            Return ObjIDs IsNot Nothing AndAlso pObjID.IsValid AndAlso ObjIDs.Contains(pObjID)
        End Function

        ''' <summary>Removes the XData of one application from an entity.</summary>
        Protected Shared Function removeXData(ByRef TrAct As Transaction, ByVal ObjID As ObjectId, ByVal AppName As String) As Boolean
            If Not ObjID.IsValid OrElse ObjID.IsErased OrElse String.IsNullOrEmpty(AppName) Then Return False
            Dim obj As DBObject = TrAct.GetObject(ObjID, OpenMode.ForWrite)
            If obj.GetXDataForApplication(AppName) IsNot Nothing Then
                obj.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, AppName))
            End If
            Return True
        End Function
#End Region

    End Class

End Class
