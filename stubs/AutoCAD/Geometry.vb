' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Geometry): only what the plug-in calls, working in memory.
Imports System.Globalization

Namespace Autodesk.AutoCAD.Geometry

    Friend Module GeHelper
        Friend Const GeEps As Double = 0.0000000001

        ' Number as printed inside "(x,y,z)": general format (15 digits), invariant culture.
        Friend Function GeFmt(ByVal v As Double) As String
            Return v.ToString(CultureInfo.InvariantCulture)
        End Function

        ' Angle brought into [0, 2π).
        Friend Function GeNorm2Pi(ByVal a As Double) As Double
            a = a Mod (2 * Math.PI)
            If a < 0 Then a += 2 * Math.PI
            If a >= 2 * Math.PI Then a = 0
            Return a
        End Function
    End Module

    Public Structure Point2d
        Private ReadOnly mX, mY As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            mX = x : mY = y
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return mX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return mY
            End Get
        End Property

        Public Function GetVectorTo(ByVal p As Point2d) As Vector2d
            Return New Vector2d(p.X - mX, p.Y - mY)
        End Function

        Public Function GetDistanceTo(ByVal p As Point2d) As Double
            Return GetVectorTo(p).Length
        End Function

        Public Shared Operator -(ByVal a As Point2d, ByVal b As Point2d) As Vector2d
            Return New Vector2d(a.X - b.X, a.Y - b.Y)
        End Operator

        Public Shared Operator =(ByVal a As Point2d, ByVal b As Point2d) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y
        End Operator

        Public Shared Operator <>(ByVal a As Point2d, ByVal b As Point2d) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is Point2d AndAlso Me = DirectCast(obj, Point2d)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return mX.GetHashCode() Xor (mY.GetHashCode() << 1)
        End Function

        Public Overrides Function ToString() As String
            Return "(" & GeFmt(mX) & "," & GeFmt(mY) & ")"
        End Function
    End Structure

    Public Structure Vector2d
        Private ReadOnly mX, mY As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            mX = x : mY = y
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return mX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return mY
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(mX * mX + mY * mY)
            End Get
        End Property

        ' Angle to the X axis, counterclockwise, in [0, 2π).
        Public ReadOnly Property Angle As Double
            Get
                Return GeNorm2Pi(Math.Atan2(mY, mX))
            End Get
        End Property

    End Structure

    Public Structure Point3d
        Private ReadOnly mX, mY, mZ As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            mX = x : mY = y : mZ = z
        End Sub

        ' From an array {x, y, z}.
        Public Sub New(ByVal xyz As Double())
            If xyz Is Nothing OrElse xyz.Length <> 3 Then Throw New ArgumentException("Point3d needs an array of 3 values.")
            mX = xyz(0) : mY = xyz(1) : mZ = xyz(2)
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return mX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return mY
            End Get
        End Property

        Public ReadOnly Property Z As Double
            Get
                Return mZ
            End Get
        End Property

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        Public Function GetVectorTo(ByVal p As Point3d) As Vector3d
            Return New Vector3d(p.X - mX, p.Y - mY, p.Z - mZ)
        End Function

        Public Function DistanceTo(ByVal p As Point3d) As Double
            Return GetVectorTo(p).Length
        End Function

        Public Function GetAsVector() As Vector3d
            Return New Vector3d(mX, mY, mZ)
        End Function

        ' Same point within the global tolerance (Tolerance.Global.EqualPoint).
        Public Function IsEqualTo(ByVal p As Point3d) As Boolean
            Return DistanceTo(p) <= Tolerance.Global.EqualPoint
        End Function

        Public Function TransformBy(ByVal m As Matrix3d) As Point3d
            Return m * Me
        End Function

        ' Point scaled by factor about the given center.
        Public Function ScaleBy(ByVal factor As Double, ByVal center As Point3d) As Point3d
            Return center + center.GetVectorTo(Me) * factor
        End Function

        ' Coordinates in the plane's own 2D system (for the default plane: X and Y).
        Public Function Convert2d(ByVal pl As Plane) As Point2d
            Dim o As Point3d = pl.PointOnPlane, u As Vector3d = Nothing, v As Vector3d = Nothing
            pl.GetAxes(u, v)
            Dim d As Vector3d = o.GetVectorTo(Me)
            Return New Point2d(d.DotProduct(u), d.DotProduct(v))
        End Function

        Public Shared Operator +(ByVal p As Point3d, ByVal v As Vector3d) As Point3d
            Return New Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z)
        End Operator

        Public Shared Operator -(ByVal p As Point3d, ByVal v As Vector3d) As Point3d
            Return New Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z)
        End Operator

        Public Shared Operator -(ByVal a As Point3d, ByVal b As Point3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator /(ByVal p As Point3d, ByVal f As Double) As Point3d
            Return New Point3d(p.X / f, p.Y / f, p.Z / f)
        End Operator

        Public Shared Operator =(ByVal a As Point3d, ByVal b As Point3d) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator

        Public Shared Operator <>(ByVal a As Point3d, ByVal b As Point3d) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is Point3d AndAlso Me = DirectCast(obj, Point3d)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return mX.GetHashCode() Xor (mY.GetHashCode() << 1) Xor (mZ.GetHashCode() << 2)
        End Function

        Public Overrides Function ToString() As String
            Return "(" & GeFmt(mX) & "," & GeFmt(mY) & "," & GeFmt(mZ) & ")"
        End Function
    End Structure

    Public Structure Vector3d
        Private ReadOnly mX, mY, mZ As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            mX = x : mY = y : mZ = z
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return mX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return mY
            End Get
        End Property

        Public ReadOnly Property Z As Double
            Get
                Return mZ
            End Get
        End Property

        Public Shared ReadOnly Property XAxis As Vector3d
            Get
                Return New Vector3d(1, 0, 0)
            End Get
        End Property

        Public Shared ReadOnly Property YAxis As Vector3d
            Get
                Return New Vector3d(0, 1, 0)
            End Get
        End Property

        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(mX * mX + mY * mY + mZ * mZ)
            End Get
        End Property

        Public Function Negate() As Vector3d
            Return New Vector3d(-mX, -mY, -mZ)
        End Function

        Public Function GetNormal() As Vector3d
            Dim l As Double = Length
            If l = 0 Then Return Me
            Return New Vector3d(mX / l, mY / l, mZ / l)
        End Function

        Public Function DotProduct(ByVal v As Vector3d) As Double
            Return mX * v.X + mY * v.Y + mZ * v.Z
        End Function

        Public Function CrossProduct(ByVal v As Vector3d) As Vector3d
            Return New Vector3d(mY * v.Z - mZ * v.Y, mZ * v.X - mX * v.Z, mX * v.Y - mY * v.X)
        End Function

        Public Function TransformBy(ByVal m As Matrix3d) As Vector3d
            Return m * Me
        End Function

        ' Angle of the vector projected onto the plane, measured counterclockwise about the plane
        ' normal from the plane's X axis (for the default plane: the WCS X axis), in [0, 2π).
        Public Function AngleOnPlane(ByVal pl As Plane) As Double
            Dim u As Vector3d = Nothing, v As Vector3d = Nothing
            pl.GetAxes(u, v)
            Return GeNorm2Pi(Math.Atan2(DotProduct(v), DotProduct(u)))
        End Function

        Public Shared Operator +(ByVal a As Vector3d, ByVal b As Vector3d) As Vector3d
            Return New Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Shared Operator -(ByVal a As Vector3d, ByVal b As Vector3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator -(ByVal a As Vector3d) As Vector3d
            Return a.Negate()
        End Operator

        Public Shared Operator *(ByVal a As Vector3d, ByVal f As Double) As Vector3d
            Return New Vector3d(a.X * f, a.Y * f, a.Z * f)
        End Operator

        Public Shared Operator /(ByVal a As Vector3d, ByVal f As Double) As Vector3d
            Return New Vector3d(a.X / f, a.Y / f, a.Z / f)
        End Operator

        Public Shared Operator =(ByVal a As Vector3d, ByVal b As Vector3d) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator

        Public Shared Operator <>(ByVal a As Vector3d, ByVal b As Vector3d) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is Vector3d AndAlso Me = DirectCast(obj, Vector3d)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return mX.GetHashCode() Xor (mY.GetHashCode() << 1) Xor (mZ.GetHashCode() << 2)
        End Function

        Public Overrides Function ToString() As String
            Return "(" & GeFmt(mX) & "," & GeFmt(mY) & "," & GeFmt(mZ) & ")"
        End Function
    End Structure

    Public Structure Scale3d
        Private ReadOnly mX, mY, mZ As Double

        Public Sub New(ByVal factor As Double)
            Me.New(factor, factor, factor)
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            mX = x : mY = y : mZ = z
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return mX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return mY
            End Get
        End Property

        Public ReadOnly Property Z As Double
            Get
                Return mZ
            End Get
        End Property

        Public Shared Operator *(ByVal s As Scale3d, ByVal f As Double) As Scale3d
            Return New Scale3d(s.X * f, s.Y * f, s.Z * f)
        End Operator

        Public Shared Operator =(ByVal a As Scale3d, ByVal b As Scale3d) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator

        Public Shared Operator <>(ByVal a As Scale3d, ByVal b As Scale3d) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is Scale3d AndAlso Me = DirectCast(obj, Scale3d)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return mX.GetHashCode() Xor (mY.GetHashCode() << 1) Xor (mZ.GetHashCode() << 2)
        End Function

        Public Overrides Function ToString() As String
            Return "(" & GeFmt(mX) & "," & GeFmt(mY) & "," & GeFmt(mZ) & ")"
        End Function
    End Structure

    ' Affine 3D transformation as a 4x4 matrix (row-major, points as columns). A default (Nothing)
    ' value acts as the identity.
    Public Structure Matrix3d
        Private ReadOnly m As Double(,)

        Private Sub New(ByVal values As Double(,))
            m = values
        End Sub

        Private Function Cell(ByVal r As Integer, ByVal c As Integer) As Double
            If m Is Nothing Then Return If(r = c, 1.0, 0.0)
            Return m(r, c)
        End Function

        Private Shared Function FromAxes(ByVal u As Vector3d, ByVal v As Vector3d, ByVal w As Vector3d, ByVal t As Vector3d) As Matrix3d
            Return New Matrix3d(New Double(,) {{u.X, v.X, w.X, t.X}, {u.Y, v.Y, w.Y, t.Y}, {u.Z, v.Z, w.Z, t.Z}, {0, 0, 0, 1}})
        End Function

        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                Return FromAxes(Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis, New Vector3d(0, 0, 0))
            End Get
        End Property

        Public Shared Function Displacement(ByVal v As Vector3d) As Matrix3d
            Return FromAxes(Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis, v)
        End Function

        ' Uniform scaling about a center point.
        Public Shared Function Scaling(ByVal factor As Double, ByVal center As Point3d) As Matrix3d
            Dim c As Vector3d = center.GetAsVector()
            Return FromAxes(Vector3d.XAxis * factor, Vector3d.YAxis * factor, Vector3d.ZAxis * factor, c - c * factor)
        End Function

        ' Maps the coordinate system (fromOrigin, fromX/Y/Z) onto (toOrigin, toX/Y/Z).
        Public Shared Function AlignCoordinateSystem(ByVal fromOrigin As Point3d, ByVal fromXAxis As Vector3d, ByVal fromYAxis As Vector3d, ByVal fromZAxis As Vector3d,
                                                     ByVal toOrigin As Point3d, ByVal toXAxis As Vector3d, ByVal toYAxis As Vector3d, ByVal toZAxis As Vector3d) As Matrix3d
            Dim src As Matrix3d = FromAxes(fromXAxis, fromYAxis, fromZAxis, fromOrigin.GetAsVector())
            Return FromAxes(toXAxis, toYAxis, toZAxis, toOrigin.GetAsVector()) * src.Inverse()
        End Function

        ' Rotation by angle (radians, right hand rule) about an axis through a center point.
        Public Shared Function Rotation(ByVal angle As Double, ByVal axis As Vector3d, ByVal center As Point3d) As Matrix3d
            Dim a As Vector3d = axis.GetNormal()
            Dim cs As Double = Math.Cos(angle), sn As Double = Math.Sin(angle), t As Double = 1 - cs
            Dim r As New Matrix3d(New Double(,) {
                {t * a.X * a.X + cs, t * a.X * a.Y - sn * a.Z, t * a.X * a.Z + sn * a.Y, 0},
                {t * a.X * a.Y + sn * a.Z, t * a.Y * a.Y + cs, t * a.Y * a.Z - sn * a.X, 0},
                {t * a.X * a.Z - sn * a.Y, t * a.Y * a.Z + sn * a.X, t * a.Z * a.Z + cs, 0},
                {0, 0, 0, 1}})
            Dim c As Vector3d = center.GetAsVector()
            Return Displacement(c) * r * Displacement(-c)
        End Function

        ' The coordinate system the matrix maps the WCS onto (origin and transformed axes).
        Public ReadOnly Property CoordinateSystem3d As CoordinateSystem3d
            Get
                Return New CoordinateSystem3d(Me * Point3d.Origin, Me * Vector3d.XAxis, Me * Vector3d.YAxis, Me * Vector3d.ZAxis)
            End Get
        End Property

        Public Function Inverse() As Matrix3d
            ' Gauss-Jordan elimination with partial pivoting on [M | I].
            Dim a(3, 7) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    a(r, c) = Cell(r, c)
                Next
                a(r, r + 4) = 1
            Next
            For col As Integer = 0 To 3
                Dim piv As Integer = col
                For r As Integer = col + 1 To 3
                    If Math.Abs(a(r, col)) > Math.Abs(a(piv, col)) Then piv = r
                Next
                If Math.Abs(a(piv, col)) < 1.0E-300 Then Throw New InvalidOperationException("Matrix3d is singular.")
                If piv <> col Then
                    For c As Integer = 0 To 7
                        Dim tmp As Double = a(col, c) : a(col, c) = a(piv, c) : a(piv, c) = tmp
                    Next
                End If
                Dim p As Double = a(col, col)
                For c As Integer = 0 To 7
                    a(col, c) /= p
                Next
                For r As Integer = 0 To 3
                    If r <> col AndAlso a(r, col) <> 0 Then
                        Dim f As Double = a(r, col)
                        For c As Integer = 0 To 7
                            a(r, c) -= f * a(col, c)
                        Next
                    End If
                Next
            Next
            Dim res(3, 3) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    res(r, c) = a(r, c + 4)
                Next
            Next
            Return New Matrix3d(res)
        End Function

        Public Shared Operator *(ByVal a As Matrix3d, ByVal b As Matrix3d) As Matrix3d
            Dim res(3, 3) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    Dim s As Double = 0
                    For k As Integer = 0 To 3
                        s += a.Cell(r, k) * b.Cell(k, c)
                    Next
                    res(r, c) = s
                Next
            Next
            Return New Matrix3d(res)
        End Operator

        Public Shared Operator *(ByVal a As Matrix3d, ByVal p As Point3d) As Point3d
            Return New Point3d(a.Cell(0, 0) * p.X + a.Cell(0, 1) * p.Y + a.Cell(0, 2) * p.Z + a.Cell(0, 3),
                               a.Cell(1, 0) * p.X + a.Cell(1, 1) * p.Y + a.Cell(1, 2) * p.Z + a.Cell(1, 3),
                               a.Cell(2, 0) * p.X + a.Cell(2, 1) * p.Y + a.Cell(2, 2) * p.Z + a.Cell(2, 3))
        End Operator

        ' Vectors take no translation.
        Public Shared Operator *(ByVal a As Matrix3d, ByVal v As Vector3d) As Vector3d
            Return New Vector3d(a.Cell(0, 0) * v.X + a.Cell(0, 1) * v.Y + a.Cell(0, 2) * v.Z,
                                a.Cell(1, 0) * v.X + a.Cell(1, 1) * v.Y + a.Cell(1, 2) * v.Z,
                                a.Cell(2, 0) * v.X + a.Cell(2, 1) * v.Y + a.Cell(2, 2) * v.Z)
        End Operator

    End Structure

    Public Structure CoordinateSystem3d
        Private ReadOnly mOrigin As Point3d
        Private ReadOnly mX, mY As Vector3d

        ''' <summary>
        ''' The zAxis argument is dropped and no Zaxis property is kept in this stub, unlike
        ''' AutoCAD, whose CoordinateSystem3d stores the Z axis too and returns it through Zaxis.
        ''' </summary>
        Public Sub New(ByVal origin As Point3d, ByVal xAxis As Vector3d, ByVal yAxis As Vector3d, ByVal zAxis As Vector3d)
            mOrigin = origin : mX = xAxis : mY = yAxis
        End Sub

        Public ReadOnly Property Origin As Point3d
            Get
                Return mOrigin
            End Get
        End Property

        Public ReadOnly Property Xaxis As Vector3d
            Get
                Return mX
            End Get
        End Property

        Public ReadOnly Property Yaxis As Vector3d
            Get
                Return mY
            End Get
        End Property

    End Structure

    ' Tolerances for geometric comparisons; Global holds AutoCAD's defaults.
    Public Class Tolerance
        ''' <summary>
        ''' Only EqualPoint is held in this stub, unlike AutoCAD, whose Tolerance also carries
        ''' EqualVector for comparing vectors.
        ''' </summary>
        Private ReadOnly mEqualPoint As Double

        Private Sub New(ByVal equalPoint As Double)
            mEqualPoint = equalPoint
        End Sub

        Public Shared ReadOnly Property [Global] As New Tolerance(0.0000000001)

        Public ReadOnly Property EqualPoint As Double
            Get
                Return mEqualPoint
            End Get
        End Property
    End Class

    ' Infinite plane through a point with a normal; New Plane() is the WCS XY plane.
    Public Class Plane
        Private ReadOnly mOrigin As Point3d
        Private ReadOnly mNormal As Vector3d

        Public Sub New()
            Me.New(Point3d.Origin, Vector3d.ZAxis)
        End Sub

        Public Sub New(ByVal origin As Point3d, ByVal normal As Vector3d)
            mOrigin = origin : mNormal = normal.GetNormal()
        End Sub

        Public ReadOnly Property PointOnPlane As Point3d
            Get
                Return mOrigin
            End Get
        End Property

        Public ReadOnly Property Normal As Vector3d
            Get
                Return mNormal
            End Get
        End Property

        ' In-plane axes by AutoCAD's arbitrary axis algorithm (for the WCS XY plane: X and Y).
        Friend Sub GetAxes(ByRef u As Vector3d, ByRef v As Vector3d)
            ArbitraryAxes(mNormal, u, v)
        End Sub

        ' The same for a unit normal n (also the OCS axes of the entities).
        Friend Shared Sub ArbitraryAxes(ByVal n As Vector3d, ByRef u As Vector3d, ByRef v As Vector3d)
            If Math.Abs(n.X) < 1.0 / 64 AndAlso Math.Abs(n.Y) < 1.0 / 64 Then
                u = Vector3d.YAxis.CrossProduct(n).GetNormal()
            Else
                u = Vector3d.ZAxis.CrossProduct(n).GetNormal()
            End If
            v = n.CrossProduct(u).GetNormal()
        End Sub
    End Class

    ' Circular arc in 2D through three points (start, a point on the arc, end).
    Public Class CircularArc2d
        Implements IDisposable
        Private ReadOnly mStart, mEnd, mCenter As Point2d

        Public Sub New(ByVal startPoint As Point2d, ByVal pointOnArc As Point2d, ByVal endPoint As Point2d)
            Dim ax As Double = startPoint.X, ay As Double = startPoint.Y
            Dim bx As Double = pointOnArc.X, by As Double = pointOnArc.Y
            Dim cx As Double = endPoint.X, cy As Double = endPoint.Y
            Dim d As Double = 2 * (ax * (by - cy) + bx * (cy - ay) + cx * (ay - by))
            If Math.Abs(d) < GeEps Then Throw New ArgumentException("The three points lie on a line.")
            Dim a2 As Double = ax * ax + ay * ay, b2 As Double = bx * bx + by * by, c2 As Double = cx * cx + cy * cy
            mCenter = New Point2d((a2 * (by - cy) + b2 * (cy - ay) + c2 * (ay - by)) / d,
                                  (a2 * (cx - bx) + b2 * (ax - cx) + c2 * (bx - ax)) / d)
            mStart = startPoint : mEnd = endPoint
        End Sub

        Public ReadOnly Property Center As Point2d
            Get
                Return mCenter
            End Get
        End Property

        Public ReadOnly Property StartPoint As Point2d
            Get
                Return mStart
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point2d
            Get
                Return mEnd
            End Get
        End Property

        ''' <summary>
        ''' Disposing does nothing in this stub, unlike AutoCAD, where CircularArc2d wraps a native
        ''' curve object and Dispose releases it.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Point3dCollection
        Inherits System.Collections.ObjectModel.Collection(Of Point3d)
    End Class

    Public Class Point2dCollection
        Inherits System.Collections.ObjectModel.Collection(Of Point2d)
    End Class

    Public Class DoubleCollection
        Inherits System.Collections.ObjectModel.Collection(Of Double)
    End Class

End Namespace
