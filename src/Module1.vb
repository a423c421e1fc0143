''' <summary>
''' Holds module-level state read and written by the forms and the plug-in, and computes the
''' smallest circle enclosing a region. MEC explodes the region, gathers candidate points and
''' shuffles them. It then grows a circle through three nested loops: Outside tests each point
''' against the current circle, and new circles come from a midpoint or from Circumcentre. Its only
''' result goes to the shared MinCirDia.
''' </summary>
Module Module1
    ' Shared by SectionTableMacro.test() and the forms
    Public ProfileType, RegVal, Tryme, MyUnits As String
    Public Measure As Integer
    Public xpoint(2), xxpoint(2), ypoint(2), yypoint(2) As Double
    Public returnPnt1, returnPnt2 As Object
    Public MinCirDia, yMax, FirstmaxExt, SecondminExt As Double

    ' Sets MinCirDia to the diameter of the smallest circle that encloses the region:
    ' the end points of its exploded curves (a circle gives its four extreme points),
    ' enclosed by the randomised incremental method
    Public Sub MEC(reg As Region)
        Dim curves As New DBObjectCollection
        Dim pts As New List(Of Point2d)
        reg.Explode(curves)
        For Each ent As Entity In curves
            If TypeOf ent Is Circle Then
                Dim acCircle As Circle = ent
                Dim cx As Double = acCircle.Center.Coordinate(0), cy As Double = acCircle.Center.Coordinate(1), r As Double = acCircle.Radius
                pts.AddRange({New Point2d(cx - r, cy), New Point2d(cx + r, cy), New Point2d(cx, cy - r), New Point2d(cx, cy + r)})
            Else
                ' Any entity that is not a circle is cast to Curve, so anything else in the
                ' exploded set makes this cast throw.
                Dim cv As Curve = ent
                pts.Add(New Point2d(cv.StartPoint.Coordinate(0), cv.StartPoint.Coordinate(1)))
                pts.Add(New Point2d(cv.EndPoint.Coordinate(0), cv.EndPoint.Coordinate(1)))
            End If
        Next

        Dim rnd As New Random()
        ' A Fisher-Yates shuffle gives the incremental method its expected linear running time;
        ' the smallest enclosing circle is the same whatever the order.
        For i As Integer = pts.Count - 1 To 1 Step -1
            Dim j As Integer = rnd.Next(i + 1)
            Dim tmp As Point2d = pts(i)
            pts(i) = pts(j)
            pts(j) = tmp
        Next

        ' With no points the loop never runs and MinCirDia ends as 0; otherwise the zero circle at
        ' the origin holds only a first point lying within the tolerance of the origin.
        Dim centre As New Point2d(0, 0)
        Dim radius As Double = 0
        For i As Integer = 0 To pts.Count - 1
            ' A point outside the circle of the points before it must lie on the new circle, so
            ' the circle is rebuilt from that point, then through it and one earlier point, then
            ' through three points.
            If Outside(pts(i), centre, radius) Then
                centre = pts(i)
                radius = 0
                For j As Integer = 0 To i - 1
                    If Outside(pts(j), centre, radius) Then
                        centre = New Point2d((pts(i).Coordinate(0) + pts(j).Coordinate(0)) / 2, (pts(i).Coordinate(1) + pts(j).Coordinate(1)) / 2)
                        radius = Distance(centre, pts(i))
                        For k As Integer = 0 To j - 1
                            If Outside(pts(k), centre, radius) Then
                                centre = Circumcentre(pts(i), pts(j), pts(k))
                                radius = Distance(centre, pts(i))
                            End If
                        Next
                    End If
                Next
            End If
        Next
        MinCirDia = 2 * radius
    End Sub

    Private Function Distance(a As Point2d, b As Point2d) As Double
        Return Math.Sqrt((a.Coordinate(0) - b.Coordinate(0)) ^ 2 + (a.Coordinate(1) - b.Coordinate(1)) ^ 2)
    End Function

    Private Function Outside(p As Point2d, centre As Point2d, radius As Double) As Boolean
        ' A relative and an absolute margin keep rounding from pushing boundary points outside;
        ' with radius 10, a point counts as outside only beyond about 10.0000000011.
        Return Distance(p, centre) > radius * (1 + 0.0000000001) + 0.0000000001
    End Function

    Private Function Circumcentre(a As Point2d, b As Point2d, c As Point2d) As Point2d
        Dim bx As Double = b.Coordinate(0) - a.Coordinate(0), by As Double = b.Coordinate(1) - a.Coordinate(1)
        Dim cx As Double = c.Coordinate(0) - a.Coordinate(0), cy As Double = c.Coordinate(1) - a.Coordinate(1)
        ' The work is done relative to a; for a (0,0), b (2,0), c (0,2): bx 2, cy 2, d 8, ux 1, uy
        ' 1, so the centre is (1,1).
        Dim d As Double = 2 * (bx * cy - by * cx)
        Dim ux As Double = (cy * (bx * bx + by * by) - by * (cx * cx + cy * cy)) / d
        Dim uy As Double = (bx * (cx * cx + cy * cy) - cx * (bx * bx + by * by)) / d
        Return New Point2d(a.Coordinate(0) + ux, a.Coordinate(1) + uy)
    End Function
End Module
