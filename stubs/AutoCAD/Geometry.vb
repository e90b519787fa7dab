' Stand-in for the host's Autodesk.AutoCAD.Geometry: points, vectors and matrices that compute.
Namespace Autodesk.AutoCAD.Geometry

    Public Structure Tolerance
        Public ReadOnly EqualPoint As Double
        ''' <summary>
        ''' equalVector is dropped, so only the point tolerance exists here, while AutoCAD's
        ''' Tolerance keeps both.
        ''' </summary>
        Public Sub New(equalVector As Double, equalPoint As Double)
            Me.EqualPoint = equalPoint
        End Sub
    End Structure

    Public Structure Point2d
        Public ReadOnly X As Double, Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub
        Public Function GetVectorTo(p As Point2d) As Vector2d
            Return New Vector2d(p.X - X, p.Y - Y)
        End Function
    End Structure

    Public Structure Vector2d
        Public ReadOnly X As Double, Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub
        ''' <summary>Angle from the X axis, 0 to 2π.</summary>
        Public ReadOnly Property Angle As Double
            Get
                Dim a = Math.Atan2(Y, X)
                Return If(a < 0, a + 2 * Math.PI, a)
            End Get
        End Property
    End Structure

    Public Structure Vector3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property
    End Structure

    Public Structure Point3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property
        Public Function GetAsVector() As Vector3d
            Return New Vector3d(X, Y, Z)
        End Function
        Public Function IsEqualTo(p As Point3d, tol As Tolerance) As Boolean
            Return Math.Sqrt((p.X - X) ^ 2 + (p.Y - Y) ^ 2 + (p.Z - Z) ^ 2) <= tol.EqualPoint
        End Function
        ''' <summary>The point in the plane's coordinates (planes here are parallel to XY).</summary>
        Public Function Convert2d(pl As Plane) As Point2d
            Return New Point2d(X - pl.Origin.X, Y - pl.Origin.Y)
        End Function
        Public Function TransformBy(m As Matrix3d) As Point3d
            Return m.Apply(X, Y, Z, 1)
        End Function
        Public Shared Operator +(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z)
        End Operator
    End Structure

    Public Class Point3dCollection
        Inherits List(Of Point3d)
    End Class

    Public Class Plane
        Public ReadOnly Origin As Point3d
        ''' <summary>
        ''' The normal is discarded, so every plane here is parallel to XY whatever normal is given,
        ''' unlike AutoCAD, where the plane keeps its normal.
        ''' </summary>
        Public Sub New(origin As Point3d, normal As Vector3d)
            Me.Origin = origin
        End Sub
    End Class

    Public Structure Scale3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure

    Public Class CoordinateSystem3d
        ''' <summary>
        ''' Only the Z axis is held; AutoCAD's CoordinateSystem3d also carries an origin and X and Y
        ''' axes.
        ''' </summary>
        Public ReadOnly Zaxis As Vector3d
        Public Sub New(zaxis As Vector3d)
            Me.Zaxis = zaxis
        End Sub
    End Class

    ''' <summary>A 4×4 matrix acting on column vectors.</summary>
    Public Structure Matrix3d
        Private m(,) As Double

        Private Function Cell(r As Integer, c As Integer) As Double
            If m Is Nothing Then Return If(r = c, 1, 0)
            Return m(r, c)
        End Function

        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                Return New Matrix3d With {.m = New Double(,) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}}}
            End Get
        End Property

        Friend Function Apply(x As Double, y As Double, z As Double, w As Double) As Point3d
            Dim v = {x, y, z, w}, r(2) As Double
            For i = 0 To 2
                For j = 0 To 3
                    r(i) += Cell(i, j) * v(j)
                Next
            Next
            Return New Point3d(r(0), r(1), r(2))
        End Function

        Public Shared Operator *(a As Matrix3d, b As Matrix3d) As Matrix3d
            Dim r(3, 3) As Double
            For i = 0 To 3
                For j = 0 To 3
                    For k = 0 To 3
                        r(i, j) += a.Cell(i, k) * b.Cell(k, j)
                    Next
                Next
            Next
            Return New Matrix3d With {.m = r}
        End Operator

        Friend Shared Function Displacement(v As Vector3d) As Matrix3d
            Return New Matrix3d With {.m = New Double(,) {{1, 0, 0, v.X}, {0, 1, 0, v.Y}, {0, 0, 1, v.Z}, {0, 0, 0, 1}}}
        End Function

        ''' <summary>Turns by angle (radians, right-handed) about the axis through center.</summary>
        Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
            Dim n = Math.Sqrt(axis.X ^ 2 + axis.Y ^ 2 + axis.Z ^ 2)
            Dim x = axis.X / n, y = axis.Y / n, z = axis.Z / n
            Dim c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c
            Dim rot As New Matrix3d With {.m = New Double(,) {
                {t * x * x + c, t * x * y - s * z, t * x * z + s * y, 0},
                {t * x * y + s * z, t * y * y + c, t * y * z - s * x, 0},
                {t * x * z - s * y, t * y * z + s * x, t * z * z + c, 0},
                {0, 0, 0, 1}}}
            Return Displacement(center.GetAsVector()) * rot * Displacement(New Vector3d(-center.X, -center.Y, -center.Z))
        End Function

        Friend Shared Function Scaling(s As Scale3d) As Matrix3d
            Return New Matrix3d With {.m = New Double(,) {{s.X, 0, 0, 0}, {0, s.Y, 0, 0}, {0, 0, s.Z, 0}, {0, 0, 0, 1}}}
        End Function

        ''' <summary>The angle in the XY plane that this matrix gives a direction at angle a.</summary>
        Friend Function TurnAngle(a As Double) As Double
            Dim p = Apply(Math.Cos(a), Math.Sin(a), 0, 0)
            Return Math.Atan2(p.Y, p.X)
        End Function

        Public ReadOnly Property CoordinateSystem3d As CoordinateSystem3d
            Get
                Dim z = Apply(0, 0, 1, 0)
                Return New CoordinateSystem3d(New Vector3d(z.X, z.Y, z.Z))
            End Get
        End Property
    End Structure
End Namespace
