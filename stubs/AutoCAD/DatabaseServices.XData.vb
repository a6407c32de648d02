' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: TypedValue, ResultBuffer, DxfCode): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' Only these codes are named here, while AutoCAD's DxfCode has many more (Color is 62, for
    ''' one); a TypedValue can still be built from any other code, since it stores a plain number.
    ''' </summary>
    Public Enum DxfCode
        Start = 0
        Text = 1
        LayerName = 8
        Real = 40
        Int16 = 70
        XTextString = 3
        BlockName = 2
        LayoutName = 410
        ExtendedDataAsciiString = 1000
        ExtendedDataRegAppName = 1001
        ExtendedDataHandle = 1005
        ExtendedDataReal = 1040
        ExtendedDataInteger16 = 1070
        ExtendedDataInteger32 = 1071
    End Enum

    Public Structure TypedValue
        Private ReadOnly m_typeCode As Short
        Private ReadOnly m_value As Object

        Public Sub New(ByVal typeCode As Integer)
            m_typeCode = CShort(typeCode)
        End Sub

        Public Sub New(ByVal typeCode As Integer, ByVal value As Object)
            m_typeCode = CShort(typeCode)
            m_value = value
        End Sub

        Public ReadOnly Property TypeCode As Short
            Get
                Return m_typeCode
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                Return m_value
            End Get
        End Property
    End Structure

    Public NotInheritable Class ResultBuffer
        Inherits DisposableWrapper
        Implements IEnumerable

        Private ReadOnly m_items As New List(Of TypedValue)

        Public Sub New()
        End Sub

        Public Sub New(ByVal ParamArray values As TypedValue())
            If values IsNot Nothing Then m_items.AddRange(values)
        End Sub

        Public Sub Add(ByVal value As TypedValue)
            m_items.Add(value)
        End Sub

        Public Function AsArray() As TypedValue()
            Return m_items.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_items.ToArray().GetEnumerator()
        End Function
    End Class

End Namespace
