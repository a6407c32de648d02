' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.GraphicsSystem, .GraphicsInterface, UniqueString): only what the
' plug-in calls, working in memory. An off-screen view draws its entities with System.Drawing (curves sampled into
' lines, texts as strings, block references through their exploded parts) into the snapshot bitmap.
Imports System.Drawing
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD

    ''' <summary>A kernel requirement's name (the stand-in's kernel has no requirements to check).</summary>
    Public NotInheritable Class UniqueString
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The value is ignored and each call returns a new object, so interning the same name
        ''' twice gives two different instances, unlike AutoCAD, where Intern hands back one shared
        ''' instance per string.
        ''' </summary>
        Public Shared Function Intern(ByVal value As String) As UniqueString
            Return New UniqueString()
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.GraphicsInterface

    Public Class VisualStyle
    End Class

End Namespace

Namespace Autodesk.AutoCAD.GraphicsSystem

    Public Enum RendererType
        Software = 1
    End Enum

    Public Class KernelDescriptor
        ''' <summary>
        ''' The requirement is dropped here, while AutoCAD records it on the descriptor for kernel
        ''' selection.
        ''' </summary>
        Public Sub addRequirement(ByVal requirement As UniqueString)
        End Sub
    End Class

    Public Class GraphicsKernel
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>Graphics of a document: hands out kernels, off-screen devices and models.</summary>
    Public Class Manager
        Friend Sub New()
        End Sub

        Public Shared Function AcquireGraphicsKernel(ByVal descriptor As KernelDescriptor) As GraphicsKernel
            Return New GraphicsKernel()
        End Function

        Public Function CreateAutoCADOffScreenDevice(ByVal kernel As GraphicsKernel) As Device
            Return New Device()
        End Function

        Public Function CreateAutoCADModel(ByVal kernel As GraphicsKernel) As Model
            Return New Model()
        End Function
    End Class

    Public Class Model
        Friend Sub New()
        End Sub
    End Class

    Public Class Device
        Private ReadOnly m_views As New List(Of View)
        Private m_size As Size

        Friend Sub New()
        End Sub

        Public Property DeviceRenderType As RendererType
        Public Property BackgroundColor As Color = Color.Black

        Public Sub OnSize(ByVal size As Size)
            m_size = size
        End Sub

        Public Sub Add(ByVal view As View)
            m_views.Add(view)
            view.Device = Me
        End Sub

        Public Sub Update()
            For Each v As View In m_views
                v.Size = m_size
            Next
        End Sub

        Public Sub EraseAll()
            For Each v As View In m_views
                v.Device = Nothing
            Next
            m_views.Clear()
        End Sub
    End Class

    ''' <summary>What a device shows: entities seen through a window of the drawing (y up).</summary>
    Public Class View
        Private ReadOnly m_entities As New List(Of DBObject)
        Private m_min As New Point2d(0, 0)
        Private m_max As New Point2d(1, 1)
        Friend Device As Device
        Friend Size As Size

        Public Property VisualStyle As GraphicsInterface.VisualStyle

        Public Sub Add(ByVal drawable As DBObject, ByVal model As Model)
            m_entities.Add(drawable)
        End Sub

        Public Sub EraseAll()
            m_entities.Clear()
        End Sub

        Public Sub ZoomWindow(ByVal lowerLeft As Point2d, ByVal upperRight As Point2d)
            m_min = lowerLeft : m_max = upperRight
        End Sub

        ''' <summary>
        ''' Nothing is redrawn here, unlike AutoCAD's View.Update; this stub draws only when
        ''' GetSnapshot is called, and it draws the entities fresh on each call.
        ''' </summary>
        Public Sub Update()
        End Sub

        ''' <summary>The frame as a bitmap of the device's size, cut to the rectangle.</summary>
        Public Function GetSnapshot(ByVal rect As Rectangle) As Bitmap
            Dim w As Integer = Math.Max(1, Size.Width), h As Integer = Math.Max(1, Size.Height)
            Dim back As Color = If(Device Is Nothing, Color.Black, Device.BackgroundColor)
            Dim pen As Color = If(back.GetBrightness() > 0.5, Color.Black, Color.White)
            Using full As New Bitmap(w, h), g As Graphics = Graphics.FromImage(full)
                g.Clear(back)
                Dim sx As Double = w / Math.Max(1.0E-9, m_max.X - m_min.X), sy As Double = h / Math.Max(1.0E-9, m_max.Y - m_min.Y)
                Dim s As Double = Math.Min(sx, sy)
                ' The window is centred in the frame, as ZoomWindow does.
                Dim ox As Double = (w - (m_max.X - m_min.X) * s) / 2, oy As Double = (h - (m_max.Y - m_min.Y) * s) / 2
                Dim toPx As Func(Of Point3d, PointF) = Function(p) New PointF(CSng(ox + (p.X - m_min.X) * s), CSng(h - oy - (p.Y - m_min.Y) * s))
                Using p As New Pen(pen, 1), b As New SolidBrush(pen)
                    For Each o As DBObject In m_entities
                        Draw(g, o, toPx, s, p, b, 0)
                    Next
                End Using
                Return full.Clone(Rectangle.Intersect(rect, New Rectangle(0, 0, w, h)), full.PixelFormat)
            End Using
        End Function

        Private Shared Sub Draw(ByVal g As Graphics, ByVal o As DBObject, ByVal toPx As Func(Of Point3d, PointF), ByVal scale As Double, ByVal p As Pen, ByVal b As Brush, ByVal depth As Integer)
            Try
                If TypeOf o Is Curve Then
                    g.DrawLines(p, EditorInput.Editor.CurvePoints(CType(o, Curve)).Select(toPx).ToArray())
                ElseIf TypeOf o Is DBText Then
                    Dim t As DBText = CType(o, DBText)
                    Dim size As Single = CSng(Math.Max(1, t.Height * scale))
                    Using f As New Font(FontFamily.GenericSansSerif, size, GraphicsUnit.Pixel)
                        Dim at As PointF = toPx(t.Position)
                        g.DrawString(t.TextString, f, b, at.X, at.Y - size)
                    End Using
                ElseIf TypeOf o Is BlockReference AndAlso depth < 8 Then
                    Dim parts As New DBObjectCollection
                    CType(o, BlockReference).Explode(parts)
                    For Each part As DBObject In parts
                        Draw(g, part, toPx, scale, p, b, depth + 1)
                    Next
                End If
            Catch ex As System.Exception
                ' An entity that cannot be drawn is left out of the picture.
            End Try
        End Sub
    End Class

End Namespace
