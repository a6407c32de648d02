' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices core: ids, handles, DBObject, XData): only what the plug-in calls, working in memory.
Imports System.Globalization
Imports System.Reflection
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' AutoCAD's OpenMode also has ForNotify (2), which this stub lacks.
    ''' </summary>
    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    ''' <summary>Marks a persistent class with its DXF name (and AutoCAD class name when it is not "AcDb" + type name).</summary>
    <AttributeUsage(AttributeTargets.Class, Inherited:=False)>
    Public NotInheritable Class DxfClassAttribute
        Inherits Attribute

        Public ReadOnly DxfName As String
        Public ReadOnly ClassName As String

        Public Sub New(ByVal dxfName As String, Optional ByVal className As String = Nothing)
            Me.DxfName = dxfName
            Me.ClassName = className
        End Sub
    End Class

    ''' <summary>Fields with this mark are bookkeeping: not restored by a transaction's undo, not copied by Clone.</summary>
    <AttributeUsage(AttributeTargets.Field)>
    Friend NotInheritable Class NotUndoneAttribute
        Inherits Attribute
    End Class

    ''' <summary>One entry of a Database's handle table; an ObjectId points at it (so ids of not yet read objects work).</summary>
    Friend NotInheritable Class IdSlot
        Friend ReadOnly Db As Database
        Friend ReadOnly Handle As Long
        Friend Obj As DBObject

        Friend Sub New(ByVal db As Database, ByVal handle As Long)
            Me.Db = db
            Me.Handle = handle
        End Sub
    End Class

    Public Structure Handle
        Implements IEquatable(Of Handle)

        Private ReadOnly m_value As Long

        Public Sub New(ByVal value As Long)
            m_value = value
        End Sub

        Public ReadOnly Property Value As Long
            Get
                Return m_value
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return m_value.ToString("X", CultureInfo.InvariantCulture)
        End Function

        Public Overloads Function Equals(ByVal other As Handle) As Boolean Implements IEquatable(Of Handle).Equals
            Return m_value = other.m_value
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is Handle AndAlso DirectCast(obj, Handle).m_value = m_value
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return m_value.GetHashCode()
        End Function

        Public Shared Operator =(ByVal a As Handle, ByVal b As Handle) As Boolean
            Return a.m_value = b.m_value
        End Operator

        Public Shared Operator <>(ByVal a As Handle, ByVal b As Handle) As Boolean
            Return a.m_value <> b.m_value
        End Operator

        ''' <summary>Reads a hexadecimal handle ("1F"); 0 when empty or not hex.</summary>
        Friend Shared Function Parse(ByVal hex As String) As Long
            Dim v As Long
            If hex IsNot Nothing AndAlso Long.TryParse(hex.Trim(), NumberStyles.HexNumber, CultureInfo.InvariantCulture, v) Then Return v
            Return 0
        End Function
    End Structure

    Public Structure ObjectId
        Implements IEquatable(Of ObjectId), IComparable(Of ObjectId)

        Private ReadOnly m_slot As IdSlot

        Friend Sub New(ByVal slot As IdSlot)
            m_slot = slot
        End Sub

        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId()
            End Get
        End Property

        Friend ReadOnly Property Slot As IdSlot
            Get
                Return m_slot
            End Get
        End Property

        ''' <summary>The object itself, whatever its open state (Nothing when not resolved).</summary>
        Friend ReadOnly Property Target As DBObject
            Get
                Return If(m_slot Is Nothing, Nothing, m_slot.Obj)
            End Get
        End Property

        Public ReadOnly Property IsNull As Boolean
            Get
                Return m_slot Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return m_slot IsNot Nothing AndAlso m_slot.Obj IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return m_slot IsNot Nothing AndAlso (m_slot.Obj Is Nothing OrElse m_slot.Obj.IsErased)
            End Get
        End Property

        ''' <summary>Erased itself or one of its owners is erased.</summary>
        Public ReadOnly Property IsEffectivelyErased As Boolean
            Get
                If m_slot Is Nothing Then Return False
                Dim o = m_slot.Obj
                Dim depth = 0
                While o IsNot Nothing AndAlso depth < 64
                    If o.IsErased Then Return True
                    o = o.OwnerId.Target
                    depth += 1
                End While
                Return m_slot.Obj Is Nothing
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return If(m_slot Is Nothing, New Handle(0), New Handle(m_slot.Handle))
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return If(m_slot Is Nothing, Nothing, m_slot.Db)
            End Get
        End Property

        Public ReadOnly Property ObjectClass As RXClass
            Get
                If m_slot Is Nothing OrElse m_slot.Obj Is Nothing Then Return Nothing
                Return m_slot.Obj.GetRXClass()
            End Get
        End Property

        Public Overloads Function Equals(ByVal other As ObjectId) As Boolean Implements IEquatable(Of ObjectId).Equals
            Return m_slot Is other.m_slot
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso DirectCast(obj, ObjectId).m_slot Is m_slot
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(m_slot Is Nothing, 0, m_slot.GetHashCode())
        End Function

        Public Function CompareTo(ByVal other As ObjectId) As Integer Implements IComparable(Of ObjectId).CompareTo
            Return Handle.Value.CompareTo(other.Handle.Value)
        End Function

        Public Shared Operator =(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.m_slot Is b.m_slot
        End Operator

        Public Shared Operator <>(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.m_slot IsNot b.m_slot
        End Operator

        Public Overrides Function ToString() As String
            ' In this stub the text is the handle in decimal, unlike AutoCAD, where the number in
            ' parentheses is the id's internal value and not its handle.
            Return "(" & Handle.Value.ToString(CultureInfo.InvariantCulture) & ")"
        End Function
    End Structure

    ''' <summary>Base of every database object. State lives in plain fields and List(Of T) so that a transaction can
    ''' snapshot and restore it by reflection (see ObjectCopier).</summary>
    Public MustInherit Class DBObject
        Inherits RXObject

        <NotUndone> Friend m_slot As IdSlot
        <NotUndone> Friend m_openMode As Integer = -1   ' -1 not open (new objects: write-enabled), else OpenMode
        Private m_ownerId As ObjectId
        Private m_erased As Boolean
        Private m_xdata As List(Of TypedValue)
        Private m_xdictId As ObjectId

        Protected Sub New()
        End Sub

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return New ObjectId(m_slot)
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return ObjectId.Handle
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return ObjectId.Database
            End Get
        End Property

        Public ReadOnly Property OwnerId As ObjectId
            Get
                Return m_ownerId
            End Get
        End Property

        Friend Sub SetOwner(ByVal owner As ObjectId)
            m_ownerId = owner
        End Sub

        Public ReadOnly Property IsErased As Boolean
            Get
                Return m_erased
            End Get
        End Property

        Public ReadOnly Property IsWriteEnabled As Boolean
            Get
                Return m_slot Is Nothing OrElse m_openMode <> OpenMode.ForRead
            End Get
        End Property

        Public Sub [Erase]()
            [Erase](True)
        End Sub

        Public Overridable Sub [Erase](ByVal erasing As Boolean)
            If m_erased = erasing Then Return
            AssertWriteEnabled()
            m_erased = erasing
        End Sub

        ''' <summary>From read to write; AutoCAD refuses an object already open for write (eWasOpenedForWrite).</summary>
        Public Sub UpgradeOpen()
            If m_slot IsNot Nothing AndAlso m_openMode = OpenMode.ForWrite Then Throw New Exception(ErrorStatus.WasOpenedForWrite)
            m_openMode = OpenMode.ForWrite
            AssertWriteEnabled()
        End Sub

        ''' <summary>Called before every change: the top transaction keeps a copy to restore on Abort.</summary>
        Friend Sub AssertWriteEnabled()
            ' Unlike AutoCAD, where changing an object opened ForRead throws eNotOpenForWrite,
            ' this stub never checks the open mode here and only lets the top transaction take its
            ' snapshot.
            If m_slot Is Nothing Then Return
            Dim top = m_slot.Db.TransactionManager.TopTransaction
            If top IsNot Nothing Then top.Snapshot(Me)
        End Sub

        ''' <summary>XData of all applications; setting replaces the data of each application named (1001) in the buffer.</summary>
        Public Property XData As ResultBuffer
            Get
                If m_xdata Is Nothing OrElse m_xdata.Count = 0 Then Return Nothing
                Return New ResultBuffer(m_xdata.ToArray())
            End Get
            Set(ByVal value As ResultBuffer)
                If value Is Nothing Then Return
                ' handles (1005) are kept as their hex text, as AutoCAD gives them back
                Dim items = value.AsArray().Select(Function(t) If(t.TypeCode = DxfCode.ExtendedDataHandle AndAlso Not TypeOf t.Value Is String, New TypedValue(t.TypeCode, DxfWriter.Format(t.Value)), t)).ToArray()
                If items.Length = 0 Then Return
                If items(0).TypeCode <> DxfCode.ExtendedDataRegAppName Then Throw New Exception(ErrorStatus.InvalidInput)
                Dim db = Me.Database
                For Each tv In items
                    If tv.TypeCode = DxfCode.ExtendedDataRegAppName Then
                        If db IsNot Nothing AndAlso Not db.RegAppTableInternal.Has(CStr(tv.Value)) Then Throw New Exception(ErrorStatus.RegappIdNotFound)
                    ElseIf tv.TypeCode < 1000 Then
                        Throw New Exception(ErrorStatus.InvalidInput)
                    End If
                Next
                AssertWriteEnabled()
                Dim list = If(m_xdata Is Nothing, New List(Of TypedValue), New List(Of TypedValue)(m_xdata))
                Dim i = 0
                While i < items.Length
                    Dim app = CStr(items(i).Value)
                    Dim j = AppEnd(items, i)
                    RemoveXDataApp(list, app)
                    If j > i + 1 Then list.AddRange(items.Skip(i).Take(j - i))
                    i = j
                End While
                m_xdata = list
            End Set
        End Property

        ''' <summary>Index of the 1001 entry of the application in list (-1 when missing).</summary>
        Private Shared Function AppStart(ByVal list As List(Of TypedValue), ByVal app As String) As Integer
            Return list.FindIndex(Function(t) t.TypeCode = DxfCode.ExtendedDataRegAppName AndAlso String.Equals(CStr(t.Value), app, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>End (exclusive) of the entries of the application whose 1001 entry is at s: the next 1001 entry or the end.</summary>
        Private Shared Function AppEnd(ByVal list As IList(Of TypedValue), ByVal s As Integer) As Integer
            Dim e = s + 1
            While e < list.Count AndAlso list(e).TypeCode <> DxfCode.ExtendedDataRegAppName
                e += 1
            End While
            Return e
        End Function

        Private Shared Sub RemoveXDataApp(ByVal list As List(Of TypedValue), ByVal app As String)
            Dim s = AppStart(list, app)
            If s >= 0 Then list.RemoveRange(s, AppEnd(list, s) - s)
        End Sub

        ''' <summary>XData of one application (starting with its 1001 entry), or Nothing.</summary>
        Public Function GetXDataForApplication(ByVal applicationName As String) As ResultBuffer
            If m_xdata Is Nothing Then Return Nothing
            Dim s = AppStart(m_xdata, applicationName)
            If s < 0 Then Return Nothing
            Return New ResultBuffer(m_xdata.GetRange(s, AppEnd(m_xdata, s) - s).ToArray())
        End Function

        Friend Property XDataList As List(Of TypedValue)
            Get
                Return m_xdata
            End Get
            Set(ByVal value As List(Of TypedValue))
                m_xdata = value
            End Set
        End Property

        Public ReadOnly Property ExtensionDictionary As ObjectId
            Get
                Return m_xdictId
            End Get
        End Property

        Friend Sub SetExtensionDictionary(ByVal id As ObjectId)
            m_xdictId = id
        End Sub

        Public Sub CreateExtensionDictionary()
            If Not m_xdictId.IsNull AndAlso Not m_xdictId.IsErased Then Return
            Dim db = Me.Database
            If db Is Nothing Then Throw New Exception(ErrorStatus.NotInDatabase)
            AssertWriteEnabled()
            Dim d As New DBDictionary()
            m_xdictId = db.AddObject(d, Me.ObjectId, 0)
        End Sub

        ' ---- annotation (state and the names of the scales the object is shown at) ----

        Private m_annotative As Integer = -1
        Private m_contexts As List(Of String)

        Private Shared ReadOnly s_annotatable As String() = {"INSERT", "DIMENSION", "TEXT", "MTEXT", "ATTRIB", "ATTDEF", "HATCH", "LEADER", "MULTILEADER", "BLOCK_RECORD", "DIMSTYLE", "STYLE"}

        Public Property Annotative As AnnotativeStates
            Get
                If m_annotative >= 0 Then Return CType(m_annotative, AnnotativeStates)
                Return If(s_annotatable.Contains(GetRXClass().DxfName), AnnotativeStates.False, AnnotativeStates.NotApplicable)
            End Get
            Set(ByVal value As AnnotativeStates)
                If value <> AnnotativeStates.True AndAlso value <> AnnotativeStates.False Then Throw New Exception(ErrorStatus.InvalidInput)
                If Not s_annotatable.Contains(GetRXClass().DxfName) Then Throw New Exception(ErrorStatus.NotApplicable)
                AssertWriteEnabled()
                m_annotative = value
            End Set
        End Property

        Public Function HasContext(ByVal context As ObjectContext) As Boolean
            If context Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
            Return m_contexts IsNot Nothing AndAlso m_contexts.Contains(context.Name, StringComparer.OrdinalIgnoreCase)
        End Function

        Public Sub AddContext(ByVal context As ObjectContext)
            If context Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
            If Annotative = AnnotativeStates.NotApplicable Then Throw New Exception(ErrorStatus.NotApplicable)
            If HasContext(context) Then Return
            AssertWriteEnabled()
            m_contexts = If(m_contexts Is Nothing, New List(Of String), New List(Of String)(m_contexts))
            m_contexts.Add(context.Name)
        End Sub

        Public Sub RemoveContext(ByVal context As ObjectContext)
            If Not HasContext(context) Then Throw New Exception(ErrorStatus.KeyNotFound)
            AssertWriteEnabled()
            m_contexts = m_contexts.Where(Function(n) Not String.Equals(n, context.Name, StringComparison.OrdinalIgnoreCase)).ToList()
        End Sub

        Friend Property AnnotativeRaw As Integer
            Get
                Return m_annotative
            End Get
            Set(ByVal value As Integer)
                m_annotative = value
            End Set
        End Property

        Friend Property ContextNames As List(Of String)
            Get
                Return m_contexts
            End Get
            Set(ByVal value As List(Of String))
                m_contexts = value
            End Set
        End Property

        ''' <summary>The COM object of this object (Autodesk.AutoCAD.Interop stand-in).</summary>
        Public ReadOnly Property AcadObject As Object
            Get
                Return Interop.Common.AcadObjectFactory.ForObject(Me)
            End Get
        End Property

        ''' <summary>Copy of the object, not in any database (collections copied, ids kept).</summary>
        Public Overridable Function Clone() As Object
            Dim c = ObjectCopier.Copy(Me)
            c.m_slot = Nothing
            c.m_openMode = -1
            c.m_ownerId = ObjectId.Null
            c.m_xdictId = ObjectId.Null
            c.m_erased = False
            Return c
        End Function

        Friend Function MemberwiseCopy() As DBObject
            Return DirectCast(Me.MemberwiseClone(), DBObject)
        End Function

        ' ---- DXF hooks (the core writes 0/5/330/102/XData; each class writes/reads its own codes) ----

        Protected Friend Overridable Sub DxfOut(ByVal w As DxfWriter)
        End Sub

        Protected Friend Overridable Sub DxfIn(ByVal code As Integer, ByVal value As String)
        End Sub

        Protected Friend Overridable Sub DxfInDone()
        End Sub

        ''' <summary>Objects written right after this one (e.g. ATTRIBs of an INSERT), ended by SEQEND.</summary>
        Friend Overridable Function DxfSubObjects() As IEnumerable(Of DBObject)
            Return Nothing
        End Function

        Friend Overridable Sub DxfAddSubObject(ByVal o As DBObject)
        End Sub

        ''' <summary>For DxfIn: the id of a handle read from the file (objects later in the file resolve too).</summary>
        Protected Friend Function DxfId(ByVal hexHandle As String) As ObjectId
            Dim h = Handle.Parse(hexHandle)
            If h = 0 OrElse Me.Database Is Nothing Then Return ObjectId.Null
            Return Me.Database.GetObjectId(True, New Handle(h), 0)
        End Function

    End Class

    ''' <summary>Snapshot/restore and copy of objects by reflection: all instance fields, collections shallow-copied.</summary>
    Friend Module ObjectCopier

        Private ReadOnly s_fields As New Dictionary(Of Type, FieldInfo())

        Friend Function FieldsOf(ByVal t As Type) As FieldInfo()
            SyncLock s_fields
                Dim r As FieldInfo() = Nothing
                If s_fields.TryGetValue(t, r) Then Return r
                Dim list As New List(Of FieldInfo)
                Dim c = t
                While c IsNot Nothing AndAlso c IsNot GetType(Object)
                    For Each f In c.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                        If f.IsDefined(GetType(NotUndoneAttribute), False) Then Continue For
                        list.Add(f)
                    Next
                    c = c.BaseType
                End While
                r = list.ToArray()
                s_fields(t) = r
                Return r
            End SyncLock
        End Function

        Friend Function CopyValue(ByVal v As Object) As Object
            If v Is Nothing Then Return Nothing
            If TypeOf v Is Array Then Return DirectCast(v, Array).Clone()
            Dim t = v.GetType()
            If t.IsGenericType Then
                Dim g = t.GetGenericTypeDefinition()
                If g Is GetType(List(Of )) OrElse g Is GetType(HashSet(Of )) Then
                    Return Activator.CreateInstance(t, v)
                ElseIf g Is GetType(Dictionary(Of ,)) OrElse g Is GetType(SortedDictionary(Of ,)) Then
                    Return Activator.CreateInstance(t, v, t.GetProperty("Comparer").GetValue(v))
                End If
            End If
            Return v
        End Function

        ''' <summary>A copy with its own collections.</summary>
        Friend Function Copy(ByVal o As DBObject) As DBObject
            Dim c = o.MemberwiseCopy()
            For Each f In FieldsOf(o.GetType())
                Dim v = f.GetValue(o)
                Dim cv = CopyValue(v)
                If cv IsNot v Then f.SetValue(c, cv)
            Next
            Return c
        End Function

        ''' <summary>Puts the saved state back into the live object (identity and bookkeeping stay).</summary>
        Friend Sub Restore(ByVal live As DBObject, ByVal saved As DBObject)
            For Each f In FieldsOf(live.GetType())
                f.SetValue(live, f.GetValue(saved))
            Next
        End Sub

    End Module

    ''' <summary>Reference equality for snapshot tables (objects may override Equals).</summary>
    Friend NotInheritable Class RefComparer
        Implements IEqualityComparer(Of DBObject)

        Public Shared ReadOnly Instance As New RefComparer()

        Public Overloads Function Equals(ByVal x As DBObject, ByVal y As DBObject) As Boolean Implements IEqualityComparer(Of DBObject).Equals
            Return x Is y
        End Function

        Public Overloads Function GetHashCode(ByVal obj As DBObject) As Integer Implements IEqualityComparer(Of DBObject).GetHashCode
            Return System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj)
        End Function
    End Class

End Namespace
