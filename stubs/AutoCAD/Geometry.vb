' Stand-in for AutoCAD's .NET API, which no registry serves: only the members that the plug-in,
' its host example and its tests call, doing the plain thing on an in-memory drawing.
Namespace Geometry
    Public Structure Point3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function GetVectorTo(ByVal point As Point3d) As Vector3d
            Return New Vector3d(point.X - X, point.Y - Y, point.Z - Z)
        End Function
    End Structure

    Public Structure Point2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Function Add(ByVal vector As Vector2d) As Point2d
            Return New Point2d(X + vector.X, Y + vector.Y)
        End Function
    End Structure

    Public Structure Vector3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function MultiplyBy(ByVal factor As Double) As Vector3d
            Return New Vector3d(X * factor, Y * factor, Z * factor)
        End Function
    End Structure

    Public Structure Vector2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

    ''' <summary>A transformation; here only a displacement, the one that the tests give a block reference.</summary>
    Public Structure Matrix3d
        Private ReadOnly Offset As Vector3d

        Public Shared Function Displacement(ByVal vector As Vector3d) As Matrix3d
            Return New Matrix3d(vector)
        End Function

        Private Sub New(ByVal vector As Vector3d)
            Offset = vector
        End Sub

        Friend Function Apply(ByVal point As Point3d) As Point3d
            Return New Point3d(point.X + Offset.X, point.Y + Offset.Y, point.Z + Offset.Z)
        End Function
    End Structure

    Public Structure Extents3d
        Public Property MinPoint As Point3d
        Public Property MaxPoint As Point3d

        Public Sub New(ByVal min As Point3d, ByVal max As Point3d)
            MinPoint = min
            MaxPoint = max
        End Sub

        Public Sub AddExtents(ByVal other As Extents3d)
            MinPoint = New Point3d(Math.Min(MinPoint.X, other.MinPoint.X), Math.Min(MinPoint.Y, other.MinPoint.Y), Math.Min(MinPoint.Z, other.MinPoint.Z))
            MaxPoint = New Point3d(Math.Max(MaxPoint.X, other.MaxPoint.X), Math.Max(MaxPoint.Y, other.MaxPoint.Y), Math.Max(MaxPoint.Z, other.MaxPoint.Z))
        End Sub

        Public Sub TransformBy(ByVal transform As Matrix3d)
            MinPoint = transform.Apply(MinPoint)
            MaxPoint = transform.Apply(MaxPoint)
        End Sub
    End Structure

    Public Class Rectangle3d
        Public ReadOnly Property UpperLeft As Point3d
        Public ReadOnly Property UpperRight As Point3d
        Public ReadOnly Property LowerLeft As Point3d
        Public ReadOnly Property LowerRight As Point3d

        Public Sub New(ByVal upperLeft As Point3d, ByVal upperRight As Point3d, ByVal lowerLeft As Point3d, ByVal lowerRight As Point3d)
            Me.UpperLeft = upperLeft
            Me.UpperRight = upperRight
            Me.LowerLeft = lowerLeft
            Me.LowerRight = lowerRight
        End Sub
    End Class

    Public Class CoordinateSystem3d
        ''' <summary>
        ''' Here the Z axis is a settable property that starts at the world Z direction (0, 0, 1),
        ''' and the type carries only that axis; AutoCAD's CoordinateSystem3d also holds an origin
        ''' and X and Y axes, which this stub leaves out.
        ''' </summary>
        Public Property Zaxis As New Vector3d(0, 0, 1)
    End Class
End Namespace
