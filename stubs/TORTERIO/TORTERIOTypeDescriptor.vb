' Replaces the maker's library TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor (not available): only what the plug-in calls.
' TORTERIOTypeDesc: an object whose PropertyGrid rows are the public properties of its class plus properties added at
' run time (AddProperty). TORTERIOTypeDescArray: several such objects shown as one (multi-selection): the properties
' all of them have; a value that differs between them shows as VariiesString, and a change is written to all of them.
Imports System.ComponentModel

Namespace TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor

    ''' <summary>What TORTERIOTypeDesc and TORTERIOTypeDescArray answer alike: all but the properties as
    ''' TypeDescriptor gives them for the object itself.</summary>
    Public MustInherit Class TORTERIOTypeDescBase
        Implements ICustomTypeDescriptor

        Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            Return GetProperties(Nothing)
        End Function
        Public MustOverride Function GetProperties(attributes As Attribute()) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties

        Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
            Return TypeDescriptor.GetAttributes(Me, True)
        End Function
        Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
            Return TypeDescriptor.GetClassName(Me, True)
        End Function
        Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
            Return TypeDescriptor.GetComponentName(Me, True)
        End Function
        Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
            Return TypeDescriptor.GetConverter(Me, True)
        End Function
        Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
            Return TypeDescriptor.GetDefaultEvent(Me, True)
        End Function
        Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(Me, True)
        End Function
        Public Function GetEditor(editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function
        Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, True)
        End Function
        Public Function GetEvents(attributes As Attribute()) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, attributes, True)
        End Function
        Public Function GetPropertyOwner(pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
            Return Me
        End Function

    End Class

    ''' <summary>A row of either grid: fixed type and read-only state; the value is never reset nor serialized.</summary>
    Public MustInherit Class TORTERIOTypeDescRow
        Inherits PropertyDescriptor

        Private ReadOnly pType As Type
        Private ReadOnly pReadOnly As Boolean

        Protected Sub New(Name As String, Attributes As Attribute(), PropertyType As Type, IsReadOnly As Boolean)
            MyBase.New(Name, Attributes)
            pType = PropertyType
            pReadOnly = IsReadOnly
        End Sub
        ''' <summary>A row like First (name, attributes, type).</summary>
        Protected Sub New(First As PropertyDescriptor, IsReadOnly As Boolean)
            MyBase.New(First)
            pType = First.PropertyType
            pReadOnly = IsReadOnly
        End Sub

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return pReadOnly
            End Get
        End Property
        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return pType
            End Get
        End Property
        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return False
        End Function
        Public Overrides Sub ResetValue(component As Object)
        End Sub
        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            Return False
        End Function

    End Class

    Public Class TORTERIOTypeDesc
        Inherits TORTERIOTypeDescBase

        Private ReadOnly pParentClassType As Type
        Private ReadOnly pDynProps As New List(Of TORTERIOTypeDescProperty)
        Private ReadOnly pDynValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>ParentClassType: the class whose public properties are shown (Nothing = the object's own class).</summary>
        Public Sub New(ParentClassType As Type)
            pParentClassType = ParentClassType
        End Sub

        ''' <summary>Adds a property row with its value (EditorType: a UITypeEditor, ConverterType: a TypeConverter,
        ''' both optional). Adding a name again keeps one row; a different value then shows as VariiesString.</summary>
        Public Sub AddProperty(Name As String, DisplayName As String, PropertyType As Type, Description As String, Value As Object,
                               Category As String, EditorType As Type, ConverterType As Type, IsReadOnly As Boolean)
            Dim existing = pDynProps.FirstOrDefault(Function(p) String.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase))
            If existing IsNot Nothing Then
                If Not Object.Equals(pDynValues(Name), Value) Then pDynValues(Name) = TORTERIOTypeDescArray.VariiesString
                Return
            End If
            Dim attrs As New List(Of Attribute)
            If Not String.IsNullOrEmpty(DisplayName) Then attrs.Add(New DisplayNameAttribute(DisplayName))
            If Not String.IsNullOrEmpty(Description) Then attrs.Add(New DescriptionAttribute(Description))
            If Not String.IsNullOrEmpty(Category) Then attrs.Add(New CategoryAttribute(Category))
            If EditorType IsNot Nothing Then attrs.Add(New EditorAttribute(EditorType, GetType(System.Drawing.Design.UITypeEditor)))
            If ConverterType IsNot Nothing Then attrs.Add(New TypeConverterAttribute(ConverterType))
            attrs.Add(New ReadOnlyAttribute(IsReadOnly))
            pDynProps.Add(New TORTERIOTypeDescProperty(Name, If(PropertyType, GetType(Object)), IsReadOnly, attrs.ToArray))
            pDynValues(Name) = Value
        End Sub

        Private Function ReflectedProperties(attributes As Attribute()) As PropertyDescriptorCollection
            Dim t As Type = pParentClassType
            If t Is Nothing OrElse Not t.IsInstanceOfType(Me) Then t = Me.GetType
            Return TypeDescriptor.GetProperties(t, attributes)
        End Function

        ''' <summary>All rows: the class properties, then the added ones (TORTERIOTypeDescProperty).</summary>
        Public Overrides Function GetProperties(attributes As Attribute()) As PropertyDescriptorCollection
            Dim list As New List(Of PropertyDescriptor)
            For Each pd As PropertyDescriptor In ReflectedProperties(attributes)
                If Not pDynProps.Any(Function(d) String.Equals(d.Name, pd.Name, StringComparison.OrdinalIgnoreCase)) Then list.Add(pd)
            Next
            For Each pd In pDynProps
                If attributes Is Nothing OrElse attributes.All(Function(a) pd.Attributes.Contains(a)) Then list.Add(pd)
            Next
            Return New PropertyDescriptorCollection(list.ToArray)
        End Function

        ''' <summary>A row added with AddProperty; its value is kept in the TORTERIOTypeDesc it belongs to.</summary>
        Public Class TORTERIOTypeDescProperty
            Inherits TORTERIOTypeDescRow

            Public Sub New(Name As String, PropertyType As Type, IsReadOnly As Boolean, Attributes As Attribute())
                MyBase.New(Name, Attributes, PropertyType, IsReadOnly)
            End Sub

            Public Overrides ReadOnly Property ComponentType As Type
                Get
                    Return GetType(TORTERIOTypeDesc)
                End Get
            End Property

            Public Overrides Function GetValue(component As Object) As Object
                Dim o = TryCast(component, TORTERIOTypeDesc)
                Dim v As Object = Nothing
                If o IsNot Nothing Then o.pDynValues.TryGetValue(Name, v)
                Return v
            End Function
            Public Overrides Sub SetValue(component As Object, value As Object)
                Dim o = TryCast(component, TORTERIOTypeDesc)
                If o Is Nothing OrElse IsReadOnly Then Return
                o.pDynValues(Name) = value
                OnValueChanged(component, EventArgs.Empty)
            End Sub
        End Class

    End Class

    ''' <summary>Several TORTERIOTypeDesc shown together in one PropertyGrid.</summary>
    Public Class TORTERIOTypeDescArray
        Inherits TORTERIOTypeDescBase

        ''' <summary>Shown for a property whose value differs between the objects.</summary>
        Public Const VariiesString As String = "*verschieden*"

        Private ReadOnly pItems As TORTERIOTypeDesc()

        Private Sub New(Items As TORTERIOTypeDesc())
            pItems = Items
        End Sub

        ''' <summary>The objects, as the array that was passed in (its element type is kept).</summary>
        Public Function Items() As TORTERIOTypeDesc()
            Return pItems
        End Function

        ''' <summary>One object for the grid that shows the properties common to all Items.</summary>
        Public Shared Function getCommonProperties(Items As TORTERIOTypeDesc()) As TORTERIOTypeDescArray
            Return New TORTERIOTypeDescArray(If(Items, New TORTERIOTypeDesc() {}))
        End Function

        Public Overrides Function GetProperties(attributes As Attribute()) As PropertyDescriptorCollection
            Dim list As New List(Of PropertyDescriptor)
            If pItems.Length = 0 Then Return New PropertyDescriptorCollection(list.ToArray)
            Dim perItem = pItems.Select(Function(it) it.GetProperties(attributes)).ToArray
            For Each pd As PropertyDescriptor In perItem(0)
                Dim parts As New List(Of PropertyDescriptor)
                For Each col In perItem
                    Dim other As PropertyDescriptor = col.Find(pd.Name, True)
                    If other Is Nothing OrElse other.PropertyType IsNot pd.PropertyType Then Exit For
                    parts.Add(other)
                Next
                If parts.Count = pItems.Length Then list.Add(New CommonProperty(pd, parts.ToArray))
            Next
            Return New PropertyDescriptorCollection(list.ToArray)
        End Function

        ''' <summary>One row for the same property of every item: common value or VariiesString; set = set on all.</summary>
        Private Class CommonProperty
            Inherits TORTERIOTypeDescRow

            Private ReadOnly pParts As PropertyDescriptor()

            Public Sub New(First As PropertyDescriptor, Parts As PropertyDescriptor())
                MyBase.New(First, Parts.Any(Function(p) p.IsReadOnly))
                pParts = Parts
            End Sub

            Public Overrides ReadOnly Property ComponentType As Type
                Get
                    Return GetType(TORTERIOTypeDescArray)
                End Get
            End Property

            Public Overrides Function GetValue(component As Object) As Object
                Dim arr = DirectCast(component, TORTERIOTypeDescArray).pItems
                Dim first As Object = pParts(0).GetValue(arr(0))
                For i As Integer = 1 To arr.Length - 1
                    If Not Object.Equals(first, pParts(i).GetValue(arr(i))) Then Return VariiesString
                Next
                Return first
            End Function
            Public Overrides Sub SetValue(component As Object, value As Object)
                If IsReadOnly OrElse (TypeOf value Is String AndAlso CStr(value) = VariiesString) Then Return
                Dim arr = DirectCast(component, TORTERIOTypeDescArray).pItems
                For i As Integer = 0 To arr.Length - 1
                    pParts(i).SetValue(arr(i), value)
                Next
                OnValueChanged(component, EventArgs.Empty)
            End Sub
        End Class

    End Class

End Namespace
