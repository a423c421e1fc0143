' One test for each job of the command, run as the CAD program runs it; expected figures are worked out
' by hand from the geometry.
Public Class CommandTests
    ''' <summary>
    ''' These are scripts for the dialogs in the order they open: Trial goes to FormReg, then Cold
    ''' goes to Form1, as run.Dialogs shows in the first test.
    ''' </summary>
    Private Const Trial As String = "ButtonTrial"
    Private Const Cold As String = "RadioCold+ButtonOK"

    Public Sub New()
        ' Each test starts as a fresh install: the trial begins at the first run.
        Settings.Reset()
    End Sub

    Private Shared Function Profile(measurement As Integer) As Document
        ' The drawing is a 100 × 50 rectangle with a 60 × 30 rectangle from (20,10) to (80,40)
        ' inside it, so the area is 5000 − 1800 = 3200 and the centroid is (50,25).
        Return Open(measurement, 2, Rect(0, 0, 100, 50), Rect(20, 10, 80, 40))
    End Function

    <Fact>
    Public Sub Trial_within_the_period_goes_on_and_is_saved()
        ' The console input is empty: this test checks only the dialogs and the saved trial
        ' settings.
        Dim run As New CommandRun(Profile(1), "", Trial, Cold)

        Assert.Equal({"FormReg", "Form1"}, run.Dialogs)
        Settings.Reload()
        Assert.Equal("ok", Settings.resetTrial)
        ' The trial lasts fifteen days from the first run; the lower bound leaves 0.01 day, about
        ' 14 minutes, for the time the run takes after saving.
        Assert.InRange(Settings.TrialExDate, Now.AddDays(14.99), Now.AddDays(15))
    End Sub

    <Fact>
    Public Sub Trial_after_its_date_is_refused()
        Settings("resetTrial") = "ok"
        ' The stored expiry is one minute in the past, so only the date can cause the refusal.
        Settings("TrialExDate") = Now.AddMinutes(-1)
        Tryme = "trial" ' left by an earlier run: only what is chosen in the dialog counts
        Dim run As New CommandRun(Profile(1), "50,5" & vbLf & "200,0" & vbLf, Trial, Cold)

        Assert.Equal({"The trial period has expired."}, run.Messages)
        Assert.Equal({"FormReg"}, run.Dialogs)
        Assert.Empty(run.Items)
    End Sub

    <Fact>
    Public Sub Wrong_or_empty_key_is_refused()
        ' There are two key attempts, one wrong and one empty, and each gives one message. Cold is
        ' never used because no attempt gets past FormReg.
        Dim run As New CommandRun(Profile(1), "50,5" & vbLf & "200,0" & vbLf, "TextBoxKey=12345+ButtonRegister", "TextBoxKey=+ButtonRegister", Cold)

        Assert.Equal({"The key is not valid.", "The key is not valid."}, run.Messages)
        Assert.Equal({"FormReg"}, run.Dialogs)
        Assert.Empty(run.Items)
        ' A refused key leaves the stored serial empty.
        Assert.Equal("", Settings.SerialN)
    End Sub

    <Fact>
    Public Sub Units_other_than_decimal_stop_the_command()
        ' LUNITS is 4 here, in place of the 2 that every other test passes, and that alone stops
        ' the command before any point is read.
        Dim run As New CommandRun(Open(1, 4, Rect(0, 0, 100, 50)), "50,5" & vbLf & "200,0" & vbLf, Trial, Cold)

        Assert.Single(run.Messages)
        Assert.EndsWith(" only works if drawing units is set to <Decimal> Please correct and re-run the macro.", run.Messages(0))
        Assert.Equal({"FormReg"}, run.Dialogs)
        Assert.Empty(run.Items)
    End Sub

    <Fact>
    Public Sub Cold_metric_profile_by_internal_point()
        Dim run As New CommandRun(Profile(1), "50,5" & vbLf & "200,0" & vbLf, Trial, Cold)

        Assert.Equal({"Click where to paste the table"}, run.Messages)
        ' Both axes pass through the centroid (50,25) and run 5 past the shape on each side: x
        ' from −5 to 105 and y from −5 to 55.
        Assert.Equal({"New_Layer: -5,25 105,25", "New_Layer: 50,-5 50,55"}, run.Lines)
        Assert.Equal(AcColor.acRed, run.Drawing.Layers.Add("New_Layer").color)
        Assert.Equal("0", run.Table.Layer)
        Assert.Equal({200.0, 0, 0}, CType(run.Table.InsertionPoint, Double()))
        Assert.Equal(21, run.Table.Rows)
        Assert.Equal("PROFILE DATA", run.Table.GetText(0, 0))
        ' These are the hand figures. The perimeters are 2·(100+50) = 300 and 2·(60+30) = 180. Wx
        ' = 90.67 / 2.5 cm and Wy = 362.67 / 5 cm. Radii = √(I/A), e.g. √(3626667/3200) = 33.67.
        ' Weight 8640 = 3200 × 2.7. The circle is the diagonal √(100²+50²) = 111.80. Average
        ' thickness = 3200 / (480/2) = 13.33. The ex and ey values are the distances from the
        ' centroid to the edges.
        Dim expected As String() = {"Height", "50 mm", "Width", "100 mm", "Ex.Perimeter", "300.00 mm", "In.Perimeter", "180.00 mm",
            "Total Perimeter", "480.00 mm", "Ix", "90.67 cm4", "Iy", "362.67 cm4", "Wx", "36.27 cm3", "Wy", "72.53 cm3",
            "Radii(x)", "16.83 mm", "Radii(y)", "33.67 mm", "Area", "3200.00 mm2", "Weight", "8640.00 gr",
            "Min Circumscribing Circle", "111.80 mm", "Average thickness", "13.33 mm", "ex1", "50 mm", "ex2", "50 mm", "ey1", "25 mm", "ey2", "25 mm"}
        ' Each label is joined to its value so that a failure names the row that differs.
        For i As Integer = 0 To expected.Length - 1 Step 2
            Assert.Equal(expected(i) & " = " & expected(i + 1), expected(i) & " = " & run.Value(expected(i)))
        Next
    End Sub

    <Fact>
    Public Sub Cold_imperial_profile_by_internal_point()
        ' The drawing is in inches, a 2 × 1 rectangle. The axes through (1,0.5) overrun the shape
        ' by 1 here rather than 5.
        Dim run As New CommandRun(Open(0, 2, Rect(0, 0, 2, 1)), "1,0.5" & vbLf & "5,0" & vbLf, Trial, Cold)

        Assert.Equal({"New_Layer: -1,0.5 3,0.5", "New_Layer: 1,-1 1,2"}, run.Lines)
        Assert.Equal(21, run.Table.Rows)
        Assert.Equal("1.0000 in", run.Value("Height"))
        ' Ix = 2·1³/12 = 0.1667 and Iy = 1·2³/12 = 0.6667.
        Assert.Equal("0.1667 in4", run.Value("Ix"))
        Assert.Equal("0.6667 in4", run.Value("Iy"))
        Assert.Equal("0.3334 in3", run.Value("Wx"))
        Assert.Equal("2.0000 in2", run.Value("Area"))
        ' Weight 0.1950 = 2 in² × 0.0975.
        Assert.Equal("0.1950 lb/in", run.Value("Weight"))
        ' The circle is the diagonal √(2²+1²) = 2.2361.
        Assert.Equal("2.2361 in", run.Value("Min Circumscribing Circle"))
    End Sub

    <Fact>
    Public Sub Cold_profile_by_selection_when_no_boundary_holds_the_point()
        ' The point 200,200 is outside every shape, so the command asks for a selection instead.
        ' The next line picks the rectangle at 50,0 and the circle at 60,25, and 300,0 places the
        ' table.
        Dim run As New CommandRun(Open(1, 2, Rect(0, 0, 100, 50), Circ(50, 25, 10)), "200,200" & vbLf & "50,0 60,25" & vbLf & "300,0" & vbLf, Trial, Cold)

        Assert.Equal("There was a problem creating the boundary. Please select all polylines of the profile", run.Messages(0))
        ' Area = 5000 − π·10² = 4685.84. In.Perimeter = 2π·10 = 62.83. Ix = (100·50³/12 − π·10⁴/4)
        ' / 10⁴ = 103.38 cm4.
        Assert.Equal("4685.84 mm2", run.Value("Area"))
        Assert.Equal("103.38 cm4", run.Value("Ix"))
        Assert.Equal("62.83 mm", run.Value("In.Perimeter"))
        Assert.Equal(2, run.Lines.Count)
    End Sub

    <Fact>
    Public Sub Selecting_other_than_polylines_or_circles_stops()
        ' The second pick, 50,100, lands on the plain segment, which refuses the whole selection.
        Dim run As New CommandRun(Open(1, 2, Rect(0, 0, 100, 50), Seg(0, 100, 100, 100)), "200,200" & vbLf & "50,0 50,100" & vbLf & "300,0" & vbLf, Trial, Cold)

        Assert.Equal("All section must be polylines or circle.", run.Messages.Last())
        Assert.Empty(run.Items)
    End Sub

    <Fact>
    Public Sub Thermal_break_profile_of_outer_and_inner_section()
        Dim run As New CommandRun(Open(1, 2, Rect(0, 0, 40, 10), Rect(0, 20, 40, 30)), "20,5" & vbLf & "20,25" & vbLf & "100,0" & vbLf, Trial, "RadioThermo+ButtonOK")

        ' There is one axis through each bar's centroid, y = 5 and y = 25, and one through their
        ' common centroid, y = 15.
        Assert.Equal({"New_Layer: -5,5 45,5", "New_Layer: -5,25 45,25", "New_Layer: -5,15 45,15"}, run.Lines)
        Assert.Equal(11, run.Table.Rows)
        ' IxL = 2 × 40·10³/12 = 6667 mm4, each bar about its own axis. IxR adds 400 mm² × 10² for
        ' each bar about y = 15, giving 86667 mm4.
        Assert.Equal("0.67 cm4", run.Value("IxL"))
        Assert.Equal("8.67 cm4", run.Value("IxR"))
        ' D1 and D2 are the 10 mm from each bar's centroid to y = 15.
        Assert.Equal("10.00 mm", run.Value("D1"))
        Assert.Equal("10.00 mm", run.Value("D2"))
        Assert.Equal("400.00 mm2", run.Value("A1"))
        ' Aluminium Weight = 800 mm² × 2.7 = 2160.
        Assert.Equal("2160.00 gr", run.Value("Aluminium Weight"))
    End Sub

    <Fact>
    Public Sub Thermal_break_profile_by_aluminium_and_polyamide_parts()
        Dim input As String = "Aluminium" & vbLf & "20,0" & vbLf & "Polyamide" & vbLf & "20,14" & vbLf & "Finish" & vbLf & "100,0" & vbLf
        ' The script names each part, picks a point inside it, then says Finish and places the
        ' table at 100,0. The part is a 40 × 10 aluminium bar with a 20 × 4 polyamide strip on its
        ' top edge.
        Dim run As New CommandRun(Open(1, 2, Rect(0, 0, 40, 10), Rect(10, 10, 30, 14)), input, Trial, "RadioThermoSimple+ButtonOK")

        Assert.Equal(12, run.Table.Rows)
        ' Weight = 400 × 2.7 + 80 × 1.3 = 1080 + 104 = 1184.
        Assert.Equal("1184.00 gr/m", run.Value("Weight"))
        ' External perimeter = the bar's 100 plus the strip's two 4 mm sides, which rise from its
        ' top edge.
        Assert.Equal("108.00 mm", run.Value("External perimeter"))
        Assert.Equal("0.67 cm4", run.Value("Ix"))

        Dim inches As New CommandRun(Open(0, 2, Rect(0, 0, 4, 1), Rect(1, 1, 3, 1.4)), input.Replace("20,14", "2,1.4").Replace("20,0", "2,0"), Trial, "RadioThermoSimple+ButtonOK")
        Assert.Equal("0.6707 in4", inches.Value("Ix"))
    End Sub

    <Fact>
    Public Sub Profile_with_steel_reinforcement_counts_the_steel_three_times()
        Dim input As String = "Profile" & vbLf & "20,0" & vbLf & "Steel-Reinforcement" & vbLf & "20,22" & vbLf & "Finish" & vbLf & "100,0" & vbLf
        ' The aluminium is 40 × 10 at y 0–10 and the steel is 40 × 2 at y 20–22.
        Dim run As New CommandRun(Open(1, 2, Rect(0, 0, 40, 10), Rect(0, 20, 40, 22)), input, Trial, "RadioComplex+ButtonOK")

        Assert.Equal(3, run.Table.Rows)
        ' With the steel counted as 240 mm², the centroid is (400·5 + 240·21)/640 = 11. Ix = 3333
        ' + 400·6² + 3·26.67 + 240·10² = 41813 mm4, which is 4.18 cm4.
        Assert.Equal("4.18 cm4", run.Value("Ix"))
        ' The axis lies at the weighted centroid y = 11 and overruns the 40 wide shape by 30 on
        ' each side.
        Assert.Equal("New_Layer: -30,11 70,11", run.Lines(0))
    End Sub

    <Fact>
    Public Sub Cancelled_table_placement_pastes_nothing_and_restores_the_layer()
        ' The empty second line makes the stub's GetPoint throw, as a cancelled pick does, so the
        ' table is never placed.
        Dim run As New CommandRun(Profile(1), "50,5" & vbLf & vbLf, Trial, Cold)

        Assert.Equal("An unexpected error has occurred.Please re-run the command.", run.Messages.Last())
        Assert.Null(run.Table)
        Assert.Equal("0", run.Drawing.ActiveLayer.Name)
    End Sub

    <Fact>
    Public Sub Min_circumscribing_circle_of_a_triangle_and_of_a_tube()
        ' The right angle of the triangle puts its hypotenuse, 50, as the circle's diameter. The
        ' tube's point 100,100 is outside it, so both circles are picked, and the outer diameter
        ' is 40.
        Dim triangle As New CommandRun(Open(1, 2, Poly({0, 0, 40, 0, 0, 30})), "5,5" & vbLf & "100,0" & vbLf, Trial, Cold)
        Dim tube As New CommandRun(Open(1, 2, Circ(0, 0, 20), Circ(0, 0, 15)), "100,100" & vbLf & "20,0 15,0" & vbLf & "100,0" & vbLf, Trial, Cold)

        Assert.Equal("50.00 mm", triangle.Value("Min Circumscribing Circle"))
        Assert.Equal("40.00 mm", tube.Value("Min Circumscribing Circle"))
    End Sub
End Class

Public Class PublicCallTests
    <Fact>
    Public Sub GetEntity_returns_the_pick()
        ' A 100 × 50 rectangle and a 10 × 10 square are drawn. The pick 205,11 lies 1 above the
        ' square.
        Open(1, 2, Rect(0, 0, 100, 50), Rect(200, 0, 210, 10))
        Console.SetIn(New IO.StringReader("205,11" & vbLf))
        ' The output is caught so that prompts do not reach the test log.
        Console.SetOut(New IO.StringWriter())

        Dim result As PromptEntityResult = SectionTableMacro.GetEntity()

        Assert.Equal(PromptStatus.OK, result.Status)
        ' An area of 100 shows that the square, not the large rectangle, was returned.
        Assert.Equal(100.0, CType(New Transaction().GetObject(result.ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Polyline).Area)
    End Sub

    <Fact>
    Public Sub RegionToPolyline_gives_the_longest_loop()
        Open(1, 2)
        Dim outer As New Polyline, hole As New Polyline
        For Each p As Point2d In {New Point2d(0, 0), New Point2d(100, 0), New Point2d(100, 50), New Point2d(0, 50)}
            outer.AddVertexAt(outer.NumberOfVertices, p, 0, 0, 0)
            ' The hole is the outer corners scaled by 0.6 and moved by (20,10), giving (20,10) to
            ' (80,40).
            hole.AddVertexAt(hole.NumberOfVertices, New Point2d(20 + p.Coordinate(0) * 0.6, 10 + p.Coordinate(1) * 0.6), 0, 0, 0)
        Next
        outer.Closed = True
        hole.Closed = True
        Dim region As Region = Region.CreateFromCurves(New DBObjectCollection From {outer}).Item(0)
        region.BooleanOperation(BooleanOperationType.BoolSubtract, Region.CreateFromCurves(New DBObjectCollection From {hole}).Item(0))

        ' The outer loop, 300, is longer than the hole's 180, so the longer loop wins.
        Assert.Equal(300.0, SectionTableMacro.RegionToPolyline(region))

        ' This is a circle of radius 60 about (50,25). It holds the hole, whose farthest corner is
        ' √(30²+15²) ≈ 33.5 from the centre, and the pick 110,25 lies on the circle.
        Open(1, 2, Circ(50, 25, 60))
        Console.SetIn(New IO.StringReader("110,25" & vbLf))
        Console.SetOut(New IO.StringWriter())
        Dim tube As Region = Region.CreateFromCurves(New DBObjectCollection From {New Transaction().GetObject(SectionTableMacro.GetEntity().ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)}).Item(0)
        tube.BooleanOperation(BooleanOperationType.BoolSubtract, Region.CreateFromCurves(New DBObjectCollection From {hole}).Item(0))
        ' The outer loop is 2π·60 = 120π, compared to 6 decimal places.
        Assert.Equal(120 * Math.PI, SectionTableMacro.RegionToPolyline(tube), 6)
    End Sub
End Class
