' Stand-in for the CAD program's drawing database (Autodesk.AutoCAD.DatabaseServices): entities held in
' memory, exact geometry for straight segments and circles (bulges are kept but not used), and regions
' as lists of signed loops, with only the members that the plug-in calls.
Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' There is no ForNotify member here, unlike the CAD program's enum.
    ''' </summary>
    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    ''' <summary>
    ''' Only this one weight is defined; the CAD program's enum has many more.
    ''' </summary>
    Public Enum LineWeight
        LineWeight050 = 50
    End Enum

    ''' <summary>
    ''' There is no BoolIntersect member here, unlike the CAD program's enum.
    ''' </summary>
    Public Enum BooleanOperationType
        BoolUnite
        BoolSubtract
    End Enum

    ''' <summary>Here an id simply points at its object.</summary>
    Public Structure ObjectId
        Friend ReadOnly Target As DBObject
        Friend Sub New(target As DBObject)
            Me.Target = target
        End Sub
    End Structure

    Public Class ObjectIdCollection
        Inherits System.Collections.ObjectModel.Collection(Of ObjectId)
    End Class

    Public Class DBObjectCollection
        Inherits System.Collections.ObjectModel.Collection(Of DBObject)
    End Class

    ''' <summary>The drawing's model space.</summary>
    Public Class Database
        Friend ReadOnly Entities As New List(Of Entity)
        Public ReadOnly Property TransactionManager As New TransactionManager
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    ''' <summary>Objects are changed in place: there is nothing to commit or undo.</summary>
    Public Class Transaction
        Implements IDisposable
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            ' The mode is ignored, so an object opened ForRead can still be changed; the CAD
            ' program throws when an object that is not open for write is modified.
            Return id.Target
        End Function
        Public Sub Commit()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Structure Extents3d
        Public ReadOnly Property MinPoint As Point3d
        Public ReadOnly Property MaxPoint As Point3d
        Friend Sub New(points As IEnumerable(Of Point2d))
            MinPoint = New Point3d(points.Min(Function(p) p.X), points.Min(Function(p) p.Y), 0)
            MaxPoint = New Point3d(points.Max(Function(p) p.X), points.Max(Function(p) p.Y), 0)
        End Sub
    End Structure

    Public Class DBObject
        Implements IDisposable
        Public ReadOnly Property ObjectId As ObjectId
            Get
                ' Every object gets an id pointing at itself, even one never added to the drawing,
                ' where the CAD program gives ObjectId.Null.
                Return New ObjectId(Me)
            End Get
        End Property
        Public Overridable Function Clone() As Object
            Return MemberwiseClone()
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public MustInherit Class Entity
        Inherits DBObject
        Public Property ColorIndex As Integer
        Public Property LineWeight As LineWeight
        Public Sub SetPropertiesFrom(entity As Entity)
            ' Only colour index and line weight are copied; the CAD program also copies layer,
            ' linetype and the other common entity properties.
            ColorIndex = entity.ColorIndex
            LineWeight = entity.LineWeight
        End Sub
    End Class

    Public MustInherit Class Curve
        Inherits Entity
        Public Property Closed As Boolean
        Public MustOverride ReadOnly Property StartPoint As Point3d
        Public MustOverride ReadOnly Property EndPoint As Point3d
        ''' <summary>The points the curve runs through, straight from one to the next.</summary>
        Friend Overridable Function Points() As List(Of Point2d)
            Return New List(Of Point2d) From {New Point2d(StartPoint.X, StartPoint.Y), New Point2d(EndPoint.X, EndPoint.Y)}
        End Function
        ''' <summary>How far the point lies from the curve, for picks.</summary>
        Friend Overridable Function DistanceTo(x As Double, y As Double) As Double
            Dim pts As List(Of Point2d) = Points()
            If Closed Then pts.Add(pts(0))
            Dim best As Double = Double.MaxValue
            For i As Integer = 0 To pts.Count - 2
                Dim a As Point2d = pts(i), b As Point2d = pts(i + 1)
                Dim dx As Double = b.X - a.X, dy As Double = b.Y - a.Y
                Dim t As Double = If(dx = 0 AndAlso dy = 0, 0, ((x - a.X) * dx + (y - a.Y) * dy) / (dx * dx + dy * dy))
                t = Math.Max(0, Math.Min(1, t))
                best = Math.Min(best, Math.Sqrt((a.X + t * dx - x) ^ 2 + (a.Y + t * dy - y) ^ 2))
            Next
            Return best
        End Function
    End Class

    Public Class Line
        Inherits Curve
        Private ReadOnly startPt, endPt As Point3d
        Friend Sub New(startPoint As Point3d, endPoint As Point3d)
            startPt = startPoint
            endPt = endPoint
        End Sub
        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return startPt
            End Get
        End Property
        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return endPt
            End Get
        End Property
    End Class

    ''' <summary>Read as the straight segment between its ends, as bulges are.</summary>
    Public Class Arc
        Inherits Curve
        Private ReadOnly center As Point3d, radius As Double
        Public ReadOnly Property StartAngle As Double
        Public ReadOnly Property EndAngle As Double
        Friend Sub New(center As Point3d, radius As Double, startAngle As Double, endAngle As Double)
            Me.center = center
            Me.radius = radius
            Me.StartAngle = startAngle
            Me.EndAngle = endAngle
        End Sub
        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return New Point3d(center.X + radius * Math.Cos(StartAngle), center.Y + radius * Math.Sin(StartAngle), 0)
            End Get
        End Property
        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return New Point3d(center.X + radius * Math.Cos(EndAngle), center.Y + radius * Math.Sin(EndAngle), 0)
            End Get
        End Property
    End Class

    Public Class Circle
        Inherits Curve
        Public ReadOnly Property Center As Point3d
        Public ReadOnly Property Radius As Double
        Friend Sub New(center As Point3d, radius As Double)
            Me.Center = center
            Me.Radius = radius
            Closed = True
        End Sub
        Public ReadOnly Property Area As Double
            Get
                Return Math.PI * Radius * Radius
            End Get
        End Property
        Public ReadOnly Property Circumference As Double
            Get
                Return 2 * Math.PI * Radius
            End Get
        End Property
        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return New Point3d(Center.X + Radius, Center.Y, 0)
            End Get
        End Property
        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return StartPoint
            End Get
        End Property
        Friend Overrides Function DistanceTo(x As Double, y As Double) As Double
            Return Math.Abs(Math.Sqrt((x - Center.X) ^ 2 + (y - Center.Y) ^ 2) - Radius)
        End Function
    End Class

    Public Class Polyline
        Inherits Curve
        Private pts As New List(Of Point2d)
        Private bulges As New List(Of Double)
        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            pts.Insert(index, pt)
            ' startWidth and endWidth are ignored here, while the CAD program stores them per
            ' vertex.
            bulges.Insert(index, bulge)
        End Sub
        Public Sub SetBulgeAt(index As Integer, bulge As Double)
            bulges(index) = bulge
        End Sub
        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return pts.Count
            End Get
        End Property
        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return New Point3d(pts(0).X, pts(0).Y, 0)
            End Get
        End Property
        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Dim p As Point2d = If(Closed, pts(0), pts(pts.Count - 1))
                Return New Point3d(p.X, p.Y, 0)
            End Get
        End Property
        ''' <summary>The area enclosed when the last vertex is joined to the first.</summary>
        Public ReadOnly Property Area As Double
            Get
                Return Math.Abs(RegionLoop.Polygon(pts, 1).Integrals(0, 0)(0))
            End Get
        End Property
        Public ReadOnly Property Length As Double
            Get
                Dim all As New List(Of Point2d)(pts)
                If Closed Then all.Add(pts(0))
                Return RegionLoop.PathLength(all)
            End Get
        End Property
        Public Sub TransformBy(transform As Matrix3d)
            ' Only the matrix's translation is applied, so rotation or scaling in the transform
            ' has no effect; the CAD program applies the whole matrix.
            pts = pts.Select(Function(p) New Point2d(p.X + transform.Shift.X, p.Y + transform.Shift.Y)).ToList()
        End Sub
        Public Overrides Function Clone() As Object
            Dim copy As Polyline = CType(MemberwiseClone(), Polyline)
            copy.pts = New List(Of Point2d)(pts)
            copy.bulges = New List(Of Double)(bulges)
            Return copy
        End Function
        Friend Overrides Function Points() As List(Of Point2d)
            Return New List(Of Point2d)(pts)
        End Function
        ''' <summary>Whether the point lies inside the polygon of the vertices (ray casting).</summary>
        Friend Function Contains(x As Double, y As Double) As Boolean
            Dim inside As Boolean = False
            Dim j As Integer = pts.Count - 1
            For i As Integer = 0 To pts.Count - 1
                If (pts(i).Y > y) <> (pts(j).Y > y) AndAlso
                    x < (pts(j).X - pts(i).X) * (y - pts(i).Y) / (pts(j).Y - pts(i).Y) + pts(i).X Then inside = Not inside
                j = i
            Next
            Return inside
        End Function
    End Class

    ''' <summary>
    ''' Carries only centroid, moments and radii of gyration; the CAD program's structure also gives
    ''' area, perimeter, product of inertia, principal moments and axes, and extents.
    ''' </summary>
    Public Structure RegionAreaProperties
        Public ReadOnly Property Centroid As Point2d
        Public ReadOnly Property MomentsOfInertia As Vector2d
        Public ReadOnly Property RadiiOfGyration As Vector2d
        Friend Sub New(centroid As Point2d, moments As Vector2d, radii As Vector2d)
            Me.Centroid = centroid
            MomentsOfInertia = moments
            RadiiOfGyration = radii
        End Sub
    End Structure

    ''' <summary>
    ''' A region is a list of loops, each a polygon or a circle with a sign: subtracting adds the other
    ''' region's loops with the opposite sign, uniting adds them as they are. For areas and moments, holes must lie
    ''' inside and parts must not overlap, as the command uses them; exploding merges the loops into their outline.
    ''' </summary>
    Public Class Region
        Inherits Entity
        Private loops As New List(Of RegionLoop)

        Private Sub New(first As RegionLoop)
            loops.Add(first)
        End Sub

        ''' <summary>One region per closed curve; open curves are chained end to end into closed loops.</summary>
        Public Shared Function CreateFromCurves(curves As DBObjectCollection) As DBObjectCollection
            Dim result As New DBObjectCollection
            Dim open As New List(Of Curve)
            For Each curve As Curve In curves
                Dim circle As Circle = TryCast(curve, Circle)
                If circle IsNot Nothing Then
                    result.Add(New Region(RegionLoop.Round(New Point2d(circle.Center.X, circle.Center.Y), circle.Radius, 1)))
                ElseIf curve.Closed Then
                    result.Add(New Region(RegionLoop.Polygon(curve.Points(), 1)))
                Else
                    open.Add(curve)
                End If
            Next
            Do While open.Count > 0
                ' Each next curve is sought from where the last one stood, so the loops of an exploded region stay apart.
                Dim chain As List(Of Point2d) = open(0).Points()
                Dim at As Integer = 0
                open.RemoveAt(0)
                Do Until chain.Count > 2 AndAlso RegionLoop.Same(chain(chain.Count - 1), chain(0))
                    Dim found As Boolean = False
                    For t As Integer = 0 To open.Count - 1
                        Dim k As Integer = (at + t) Mod open.Count
                        Dim pts As List(Of Point2d) = open(k).Points()
                        If RegionLoop.Same(pts(pts.Count - 1), chain(chain.Count - 1)) Then pts.Reverse()
                        If RegionLoop.Same(pts(0), chain(chain.Count - 1)) Then
                            chain.AddRange(pts.Skip(1))
                            open.RemoveAt(k)
                            at = k
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then Throw New InvalidOperationException("The curves do not form closed loops.")
                Loop
                chain.RemoveAt(chain.Count - 1)
                result.Add(New Region(RegionLoop.Polygon(chain, 1)))
            Loop
            Return result
        End Function

        Private Function Totals(origin As Point3d) As Double()
            Dim sum(4) As Double
            For Each l As RegionLoop In loops
                Dim v As Double() = l.Integrals(origin.X, origin.Y)
                For i As Integer = 0 To 4
                    sum(i) += v(i)
                Next
            Next
            Return sum
        End Function

        Public ReadOnly Property Area As Double
            Get
                Return Totals(Point3d.Origin)(0)
            End Get
        End Property

        ''' <summary>The length of all loops.</summary>
        Public ReadOnly Property Perimeter As Double
            Get
                Return loops.Sum(Function(l) l.Length)
            End Get
        End Property

        Public ReadOnly Property Normal As Vector3d
            Get
                ' Always the Z axis here, whereas the CAD program returns the normal of the
                ' region's actual plane.
                Return Vector3d.ZAxis
            End Get
        End Property

        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                If loops.Count = 0 Then Throw New InvalidOperationException("The region is empty.")
                Return New Extents3d(loops.SelectMany(Function(l) l.Bounds))
            End Get
        End Property

        ''' <summary>Centroid relative to the origin; moments x: integral of (y-oy)^2, y: of (x-ox)^2; radii sqrt(I/A). Axes are the world's.</summary>
        Public Function AreaProperties(ByRef origin As Point3d, ByRef xAxis As Vector3d, ByRef yAxis As Vector3d) As RegionAreaProperties
            Dim t As Double() = Totals(origin)
            Return New RegionAreaProperties(New Point2d(t(1) / t(0), t(2) / t(0)), New Vector2d(t(3), t(4)),
                                            New Vector2d(Math.Sqrt(t(3) / t(0)), Math.Sqrt(t(4) / t(0))))
        End Function

        ''' <summary>Adds the other region's loops to this one (with the opposite sign when subtracting) and leaves it empty.</summary>
        Public Sub BooleanOperation(operation As BooleanOperationType, otherRegion As Region)
            Dim sign As Integer = If(operation = BooleanOperationType.BoolSubtract, -1, 1)
            loops.AddRange(otherRegion.loops.Select(Function(l) l.WithSign(sign * l.Sign)).ToList())
            otherRegion.loops.Clear()
        End Sub

        ''' <summary>
        ''' The region's outline: its polygon loops merged as one union (each oriented by its sign, so positive loops fill and
        ''' negative loops cut holes), a line for each edge; a circle for each circle loop.
        ''' </summary>
        Public Sub Explode(entitySet As DBObjectCollection)
            Dim paths As New PathsD
            For Each l As RegionLoop In loops
                If l.Points Is Nothing Then
                    entitySet.Add(New Circle(New Point3d(l.Center.X, l.Center.Y, 0), l.Radius))
                Else
                    Dim path As New PathD(l.Points.Select(Function(p) New PointD(p.X, p.Y)))
                    If Clipper.IsPositive(path) <> (l.Sign > 0) Then path.Reverse()
                    paths.Add(path)
                End If
            Next
            ' Eight decimal places keep drawings in inches exact enough.
            For Each path As PathD In Clipper.Union(paths, Nothing, FillRule.NonZero, 8)
                For i As Integer = 0 To path.Count - 1
                    Dim a As PointD = path(i), b As PointD = path((i + 1) Mod path.Count)
                    entitySet.Add(New Line(New Point3d(a.x, a.y, 0), New Point3d(b.x, b.y, 0)))
                Next
            Next
        End Sub

        Public Overrides Function Clone() As Object
            Dim copy As Region = CType(MemberwiseClone(), Region)
            copy.loops = New List(Of RegionLoop)(loops)
            Return copy
        End Function

        Public Sub TransformBy(transform As Matrix3d)
            ' As with polylines, only the translation part of the matrix is applied, unlike the
            ' CAD program.
            loops = loops.Select(Function(l) l.Moved(transform.Shift.X, transform.Shift.Y)).ToList()
        End Sub
    End Class

    ''' <summary>One loop of a region: a polygon (Points) or a circle (Center, Radius), counted with its sign.</summary>
    Friend Class RegionLoop
        Public Points As List(Of Point2d)
        Public Center As Point2d
        Public Radius As Double
        Public Sign As Integer

        Public Shared Function Polygon(points As List(Of Point2d), sign As Integer) As RegionLoop
            Return New RegionLoop With {.Points = points, .Sign = sign}
        End Function

        Public Shared Function Round(center As Point2d, radius As Double, sign As Integer) As RegionLoop
            Return New RegionLoop With {.Center = center, .Radius = radius, .Sign = sign}
        End Function

        Public Shared Function Same(a As Point2d, b As Point2d) As Boolean
            Return Math.Abs(a.X - b.X) < 0.000000001 AndAlso Math.Abs(a.Y - b.Y) < 0.000000001
        End Function

        Public Shared Function PathLength(pts As List(Of Point2d)) As Double
            Dim sum As Double = 0
            For i As Integer = 0 To pts.Count - 2
                sum += Math.Sqrt((pts(i + 1).X - pts(i).X) ^ 2 + (pts(i + 1).Y - pts(i).Y) ^ 2)
            Next
            Return sum
        End Function

        Public Function WithSign(newSign As Integer) As RegionLoop
            Return New RegionLoop With {.Points = Points, .Center = Center, .Radius = Radius, .Sign = newSign}
        End Function

        Public Function Moved(dx As Double, dy As Double) As RegionLoop
            If Points Is Nothing Then Return Round(New Point2d(Center.X + dx, Center.Y + dy), Radius, Sign)
            Return Polygon(Points.Select(Function(p) New Point2d(p.X + dx, p.Y + dy)).ToList(), Sign)
        End Function

        Public ReadOnly Property Length As Double
            Get
                If Points Is Nothing Then Return 2 * Math.PI * Radius
                Return PathLength(Points.Concat({Points(0)}).ToList())
            End Get
        End Property

        Public ReadOnly Property Bounds As IEnumerable(Of Point2d)
            Get
                If Points IsNot Nothing Then Return Points
                Return {New Point2d(Center.X - Radius, Center.Y - Radius), New Point2d(Center.X + Radius, Center.Y + Radius)}
            End Get
        End Property

        ''' <summary>Area and the integrals of x, y, y^2 and x^2 over the loop's inside, about (ox, oy), times the sign.</summary>
        Public Function Integrals(ox As Double, oy As Double) As Double()
            Dim a, sx, sy, iyy, ixx As Double
            If Points Is Nothing Then
                Dim cx As Double = Center.X - ox, cy As Double = Center.Y - oy
                a = Math.PI * Radius ^ 2
                sx = a * cx
                sy = a * cy
                ixx = Math.PI * Radius ^ 4 / 4 + a * cy * cy
                iyy = Math.PI * Radius ^ 4 / 4 + a * cx * cx
            Else
                For i As Integer = 0 To Points.Count - 1
                    Dim x0 As Double = Points(i).X - ox, y0 As Double = Points(i).Y - oy
                    Dim x1 As Double = Points((i + 1) Mod Points.Count).X - ox, y1 As Double = Points((i + 1) Mod Points.Count).Y - oy
                    Dim cross As Double = x0 * y1 - x1 * y0
                    a += cross / 2
                    sx += cross * (x0 + x1) / 6
                    sy += cross * (y0 + y1) / 6
                    ixx += cross * (y0 * y0 + y0 * y1 + y1 * y1) / 12
                    iyy += cross * (x0 * x0 + x0 * x1 + x1 * x1) / 12
                Next
                If a < 0 Then
                    a = -a : sx = -sx : sy = -sy : ixx = -ixx : iyy = -iyy
                End If
            End If
            Return {Sign * a, Sign * sx, Sign * sy, Sign * ixx, Sign * iyy}
        End Function
    End Class

End Namespace
