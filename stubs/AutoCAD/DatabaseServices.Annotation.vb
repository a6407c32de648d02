' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: annotation scales and object contexts): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum AnnotativeStates
        [True] = 0
        [False] = 1
        NotApplicable = 2
    End Enum

    Public MustInherit Class ObjectContext
        Inherits RXObject

        Public MustOverride ReadOnly Property Name As String
    End Class

    ''' <summary>An annotation scale: paper units per drawing units (1:500 = 1 / 500), stored as a SCALE object
    ''' in the named objects dictionary "ACAD_SCALELIST".</summary>
    Public Class AnnotationScale
        Inherits ObjectContext

        Friend Const CollectionKey As String = "ACDB_ANNOTATIONSCALES"
        Private ReadOnly m_scale As ScaleObject

        Friend Sub New(ByVal scale As ScaleObject)
            m_scale = scale
        End Sub

        ''' <summary>
        ''' In this stub the name is read-only, and AnnotationScale has no public constructor and no
        ''' PaperUnits or DrawingUnits properties, unlike AutoCAD, where a caller can create a new
        ''' AnnotationScale, set its name and units, and add it to the collection.
        ''' </summary>
        Public Overrides ReadOnly Property Name As String
            Get
                Return m_scale.ScaleName
            End Get
        End Property

        Public ReadOnly Property Scale As Double
            Get
                Return If(m_scale.DrawingUnits = 0, 0, m_scale.PaperUnits / m_scale.DrawingUnits)
            End Get
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim o = TryCast(obj, AnnotationScale)
            Return o IsNot Nothing AndAlso o.m_scale Is m_scale
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return m_scale.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>SCALE object (entry of ACAD_SCALELIST).</summary>
    <DxfClass("SCALE", "AcDbScale")> Friend Class ScaleObject
        Inherits DBObject

        Friend ScaleName As String = ""
        Friend PaperUnits As Double = 1
        Friend DrawingUnits As Double = 1

        Friend Sub New()
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            w.Write(70, 0)
            w.Write(300, ScaleName)
            w.Write(140, PaperUnits)
            w.Write(141, DrawingUnits)
            w.Write(290, PaperUnits = 1 AndAlso DrawingUnits = 1)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 300 : ScaleName = value
                Case 140 : PaperUnits = DxfWriter.ToDouble(value)
                Case 141 : DrawingUnits = DxfWriter.ToDouble(value)
            End Select
        End Sub
    End Class

    ''' <summary>The contexts of one kind; "ACDB_ANNOTATIONSCALES" enumerates the drawing's annotation scales.</summary>
    Public Class ObjectContextCollection
        Inherits RXObject
        Implements IEnumerable

        Private ReadOnly m_db As Database

        Friend Sub New(ByVal db As Database)
            m_db = db
        End Sub

        Friend Function Scales() As List(Of AnnotationScale)
            Dim dict = DirectCast(m_db.ScaleListId.Target, DBDictionary)
            Dim r As New List(Of AnnotationScale)
            For Each e In dict.Entries()
                Dim s = TryCast(e.Value.Target, ScaleObject)
                If s IsNot Nothing Then r.Add(New AnnotationScale(s))
            Next
            Return r
        End Function

        ''' <summary>
        ''' GetContext and HasContext are Friend in this stub, whereas AutoCAD's
        ''' ObjectContextCollection offers them publicly together with AddContext and RemoveContext,
        ''' which this stub does not have.
        ''' </summary>
        Friend Function GetContext(ByVal contextName As String) As ObjectContext
            Return Scales().FirstOrDefault(Function(s) String.Equals(s.Name, contextName, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function HasContext(ByVal contextName As String) As Boolean
            Return GetContext(contextName) IsNot Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Scales().GetEnumerator()
        End Function
    End Class

    Public Class ObjectContextManager
        Inherits RXObject

        Private ReadOnly m_db As Database

        Friend Sub New(ByVal db As Database)
            m_db = db
        End Sub

        ''' <summary>The collection by name (only "ACDB_ANNOTATIONSCALES" exists), else Nothing.</summary>
        Public Function GetContextCollection(ByVal collectionName As String) As ObjectContextCollection
            If Not String.Equals(collectionName, AnnotationScale.CollectionKey, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Return New ObjectContextCollection(m_db)
        End Function
    End Class

    Partial Public Class Database

        Public ReadOnly Property ObjectContextManager As ObjectContextManager
            Get
                Return New ObjectContextManager(Me)
            End Get
        End Property

        ''' <summary>ACAD_SCALELIST, filled with AutoCAD's metric default scales when made.</summary>
        Friend ReadOnly Property ScaleListId As ObjectId
            Get
                Dim had = NamedObjects.Contains("ACAD_SCALELIST")
                Dim id = NamedDictionary("ACAD_SCALELIST")
                If Not had Then
                    Dim d = DirectCast(id.Target, DBDictionary)
                    Dim i = 0
                    For Each s In {"1:1", "1:2", "1:4", "1:5", "1:8", "1:10", "1:16", "1:20", "1:30", "1:40", "1:50", "1:100", "2:1", "4:1", "8:1", "10:1", "100:1"}
                        Dim p = s.Split(":"c)
                        Dim o As New ScaleObject With {.ScaleName = s, .PaperUnits = CDbl(p(0)), .DrawingUnits = CDbl(p(1))}
                        d.AddRead("A" & i.ToString(Globalization.CultureInfo.InvariantCulture), AddObject(o, id, 0))
                        i += 1
                    Next
                End If
                Return id
            End Get
        End Property

    End Class

End Namespace
