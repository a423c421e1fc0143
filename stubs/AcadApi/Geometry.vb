' Stand-in for the CAD program's geometry API (Autodesk.AutoCAD.Geometry): plain points, vectors,
' planes normal to z and displacement matrices, with only the members that the plug-in calls.
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>
    ''' The stub's equality operator behaves like the library's, so no comment is needed; comments
    ''' below go only where the stub departs from the library.
    ''' </summary>
    Public Structure Point2d
        Public ReadOnly X, Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
        Public ReadOnly Property Coordinate(i As Integer) As Double
            Get
                Return If(i = 0, X, Y)
            End Get
        End Property
    End Structure

    Public Structure Point3d
        Public ReadOnly X, Y, Z As Double
        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
        Public ReadOnly Property Coordinate(i As Integer) As Double
            Get
                Return If(i = 0, X, If(i = 1, Y, Z))
            End Get
        End Property
        Public Function GetVectorTo(p As Point3d) As Vector3d
            Return New Vector3d(p.X - X, p.Y - Y, p.Z - Z)
        End Function
        ''' <summary>The point in the plane's own coordinates (its origin and the world x and y axes).</summary>
        Public Function Convert2d(plane As Plane) As Point2d
            Return New Point2d(X - plane.Origin.X, Y - plane.Origin.Y)
        End Function
        Public Shared Operator =(a As Point3d, b As Point3d) As Boolean
            Return Math.Abs(a.X - b.X) < 0.0000000001 AndAlso Math.Abs(a.Y - b.Y) < 0.0000000001 AndAlso Math.Abs(a.Z - b.Z) < 0.0000000001
        End Operator
        Public Shared Operator <>(a As Point3d, b As Point3d) As Boolean
            Return Not a = b
        End Operator
    End Structure

    Public Structure Vector2d
        Public ReadOnly X, Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
        Public ReadOnly Property Coordinate(i As Integer) As Double
            Get
                Return If(i = 0, X, Y)
            End Get
        End Property
    End Structure

    Public Structure Vector3d
        Public ReadOnly X, Y, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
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
    End Structure

    ''' <summary>Only displacements: the transformations that the plug-in makes.</summary>
    Public Structure Matrix3d
        Friend ReadOnly Shift As Vector3d
        Private Sub New(shift As Vector3d)
            Me.Shift = shift
        End Sub
        Public Shared Function Displacement(v As Vector3d) As Matrix3d
            Return New Matrix3d(v)
        End Function
        ''' <summary>Planes here are normal to z, so this is the displacement by the plane's origin.</summary>
        Public Shared Function PlaneToWorld(plane As Plane) As Matrix3d
            Return New Matrix3d(Point3d.Origin.GetVectorTo(plane.Origin))
        End Function
        Friend Function Apply(p As Point3d) As Point3d
            Return New Point3d(p.X + Shift.X, p.Y + Shift.Y, p.Z + Shift.Z)
        End Function
    End Structure

    Public Class Plane
        Implements IDisposable
        Friend ReadOnly Origin As Point3d
        ''' <summary>
        ''' The normal is ignored here, so every plane acts as one normal to z through its origin;
        ''' the library's Plane keeps the given normal, and conversions to and from it use the
        ''' plane's own axes.
        ''' </summary>
        Public Sub New(origin As Point3d, normal As Vector3d)
            Me.Origin = origin
        End Sub
        ''' <summary>
        ''' This is empty here, whereas the library's Plane wraps a native object that Dispose
        ''' releases.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
