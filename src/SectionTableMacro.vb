Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime
Imports Microsoft.Win32
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Computes section properties of profiles drawn as closed polylines and circles in the active
''' drawing and inserts them into the drawing as a table. The command method checks registration
''' settings and decimal units, then shows a form that sets ProfileType. One of four branches then
''' turns traced or selected contours into regions, keeping the largest contour of each group as the
''' outline and subtracting the rest as holes. Centroid, moments, extents and radii come from the
''' region's area properties, and MEASUREMENT chooses millimetre or inch offsets, precision and
''' labels. RegionToPolyline measures the longest curve that PolylineFromRegion rebuilds from
''' exploded edges, using BulgeFromCurve for arcs.
''' </summary>
Public Class SectionTableMacro
    Public ReadOnly Property ThisDrawing() As AcadDocument
        Get
            ' Each read wraps whichever document is active at that moment as its COM AcadDocument,
            ' so every call in the command works on the current drawing; the value is fetched anew
            ' on every use rather than kept.
            Return DocumentExtension.GetAcadDocument(Application.DocumentManager.MdiActiveDocument)
        End Get
    End Property

    ''' <summary>
    ''' Registers test as the AutoCAD command named in the attribute. It uses unstructured error
    ''' handling: errors before the table stage jump to Erriko and later ones to Erriko1. Both show
    ''' a message and restore the layer that was current at the start. A normal run jumps to Torra
    ''' to skip them.
    ''' </summary>
    <CommandMethod("selnebex")>
    Public Sub test()
        ' All these Doubles start at zero. The running-maximum tests on MaxArea and InnerMaxArea
        ' and the sum in Perimeter rely on that. Only MaxArea is reset explicitly, in the
        ' selection-based branches.
        Dim MaxPer, Perimeter, OuterArea, InnerArea, IxOuter, IxInner, MaxArea, InnerMaxArea, elongx, ElongXx, elongy, minElong As Double
        Dim Scentroid2Polyline, Scentroid1Polyline As Point2d
        Dim counter As Integer
        ' Holds the hole regions of the current contour group at indices 0 to 50, filled through
        ' the module-level Measure counter, so one group can have at most 51 inner contours before
        ' the index overflows and the error handler takes over.
        Dim MyRegion(50) As Region
        ' Plays the same role as MyRegion for the holes of the inner section in the thermo branch,
        ' filled through MyRemain.
        Dim Aluminium(50) As Region
        ' Single-slot arrays used as named holders. Alu keeps the outline region of the cold
        ' branch. Poly and MyRemain carry each freshly built hole region before it is copied into
        ' MyRegion or Aluminium.
        Dim Alu(0) As Region
        Dim Poly(0) As Region
        Dim MyRemain(0) As Region
        Dim perms As Double
        Dim Mypline(0), CenBoundry(0) As AcadEntity
        Dim acolObj(50) As AcadObject
        Dim Selection1 As AcadEntity = Nothing
        Dim Selection2 As AcadEntity = Nothing
        Dim varErrorObject1 As Object = Nothing
        Dim varErrorObject2 As Object = Nothing
        ' ArCen holds the outline region being built in the thermo, thermosimple and complex
        ' branches, and CenB holds the inner section of the thermo branch. ShiftedLeft and
        ' ShiftedRight receive displaced copies of a steel part.
        Dim ArCen(0) As Region
        Dim CenB(0) As Region
        Dim ShiftedLeft(0) As Region
        Dim ShiftedRight(0) As Region
        Dim acRegionio As Region
        Dim SolidArea, Weight, AluWeight, PolWeight, D1, D2, Ix, Iy, Wx, Wy, IxL, IxR As Double
        Dim Polyy, Polyy2 As Polyline
        Dim mySolidLayer, myFirstLayer As AcadLayer
        Dim sglayer, sglayer1 As String
        Dim myValue, msunits1 As Object
        ' si is the AutoCAD color index given to traced boundaries; index 1 is red.
        Dim si As Integer = 1
        Dim Rx, Ry As Double
        Dim CutLine1, CutLine2 As AcadLine
        Dim MyTable, MyTable1 As AcadTable
        ' Holds one region per part selected in the thermosimple and complex loops, indexed by
        ' counter. Entries 0 to counter - 1 are united once the user chooses Finish.
        Dim acRegion(50) As Region
        Dim polyamSum, aluSum As Double
        ' acDoc, acCurDb and acEd are captured once here. The point picks, boundary traces and
        ' selections in every branch go through this Editor, even where a branch fetches the
        ' document again.
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acEd As Editor = acDoc.Editor

        Dim SumZero As Point3d
        Dim initialPoint As Point3d
        Dim BelowPoint As Point3d
        Dim ZeroCentr As Vector3d
        Dim CentrBelow As Vector3d
        '---
        SumZero = New Point3d(0, 0, 0)
        ' These displacement vectors point 500 units along +X and -X from the origin. Worked: a
        ' steel part centred at x = 20 gets copies centred at x = 520 and x = -480 in the complex
        ' branch.
        initialPoint = New Point3d(500, 0, 0)
        BelowPoint = New Point3d(-500, 0, 0)
        ZeroCentr = SumZero.GetVectorTo(initialPoint)
        CentrBelow = SumZero.GetVectorTo(BelowPoint)

        'trial period check

        If My.Settings("TrialExDate") Is Nothing Then
            My.Settings("TrialExDate") = Now.AddDays(15)
            My.Settings.Save()
        End If

        ' When the resetTrial flag has never been written, the expiry is moved to 15 days from now
        ' and the flag is set to ok. This reset therefore happens once per settings store.
        If My.Settings("resetTrial") = "" Then
            My.Settings("TrialExDate") = Now.AddDays(15)
            My.Settings("resetTrial") = "ok"
            My.Settings.Save()
        End If

        ' Unless the settings already say registered, the registration form runs modally.
        ' Afterwards, RegVal equal to ok marks the install as registered. The command carries on
        ' only when Tryme equals trial; any other value returns here, before the drawing is
        ' touched.
        If My.Settings("SerialN") <> "registered" Then
            Dim ShowForm2 As New FormReg
            ShowForm2.ShowDialog()
            If RegVal = "ok" Then
                My.Settings("SerialN") = "registered"
                My.Settings.Save()
            End If
            If Tryme = "trial" Then

            Else
                Exit Sub
            End If
        End If

        'set error handler
        On Error GoTo Erriko

        ' The LUNITS value 2 means Decimal. Architectural, engineering, fractional and scientific
        ' units end the command with a message before the layer is created or anything is drawn.
        sglayer = "LUNITS"
        myValue = ThisDrawing.GetVariable(sglayer)

        If myValue <> "2" Then
            MsgBox("Selnebex only works if drawing units is set to <Decimal> Please correct and re-run the macro.", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")
            Exit Sub
        End If

        ' The current layer is remembered so that each branch can switch back after drawing the
        ' axis lines, and so that both error handlers can restore it.
        myFirstLayer = ThisDrawing.ActiveLayer
        ' This layer receives the centroid axis lines and is coloured red. Its name is fixed, so
        ' repeated runs target the same layer name.
        mySolidLayer = ThisDrawing.Layers.Add("New_Layer")
        mySolidLayer.color = AcColor.acRed

        ' MEASUREMENT 1 means metric and 0 means imperial; the result is kept in MyUnits as mm or
        ' in.
        sglayer1 = "MEASUREMENT"
        msunits1 = ThisDrawing.GetVariable(sglayer1)

        If msunits1 = "1" Then
            MyUnits = "mm"
        Else : MyUnits = "in"

        End If

        'start form here

        Dim newForm As New Form1
        ' ShowDialog blocks until the form closes, and ProfileType is read only after that. The
        ' four If blocks below compare it with cold, thermo, thermosimple and complex, so any
        ' other value ends the command without output.
        newForm.ShowDialog() ' First form must be closed before continuing

        If ProfileType = "cold" Then
            ' Cold profile: the user clicks inside the solid material of the profile. Esc or any
            ' other non-OK status ends the command without a message.
            Dim SelectResult As PromptPointResult = acEd.GetPoint(vbLf & "Select internal point: ")
            If SelectResult.Status <> PromptStatus.OK Then Exit Sub
            ' TraceBoundary with island detection returns the outer contour and every island
            ' contour around the picked point as new curves that are not in the database. An empty
            ' result means no closed boundary was found and sends control to the manual selection
            ' path.
            Dim ents As DBObjectCollection = acEd.TraceBoundary(SelectResult.Value, True)
            If ents.Count > 0 Then
                Dim ents0 As New ObjectIdCollection
                Dim origin As Point3d
                Dim xDir, yDir As Vector3d
                Dim centroid As Point2d
                Dim MaxCentr, MinCentr As Double
                Dim moments As Vector2d
                Dim extents As Extents3d
                Dim radii As Vector2d
                For Each ent As DBObject In ents
                    ' Each traced boundary is recoloured red with a 0.50 mm lineweight. Its area
                    ' feeds the running maximum that identifies the outer contour.
                    Dim m_pline As Polyline = TryCast(ent, Entity)
                    If Not m_pline Is Nothing Then
                        m_pline.ColorIndex = si 'change color to red
                        m_pline.LineWeight = LineWeight.LineWeight050

                        ' IIf keeps the larger of the stored and current areas. Worked: areas
                        ' 1200, 80 and 300 leave MaxArea at 1200, so only the 1200 contour becomes
                        ' the outline in the next pass.
                        MaxArea = IIf(MaxArea > m_pline.Area, MaxArea, m_pline.Area) 'get the biggest polyline
                    End If
                Next

                ' Measure is the module-level fill count of MyRegion and must restart at zero for
                ' each contour group.
                Measure = 0
                Dim myLowerSection, myAluSec, myUpperSection, myUpperRegions As DBObjectCollection
                ' This second pass runs over the same boundaries. The contour whose area equals
                ' the maximum becomes the outline region in Alu(0), and its length becomes MaxPer.
                ' Every other contour becomes a hole region whose perimeter is added to Perimeter.
                ' Worked: a 40 by 20 outline with one 10 by 5 hole gives MaxPer 120, Perimeter 30
                ' and a total perimeter row of 150.
                For Each Polyy In ents
                    If Polyy.Area = MaxArea Then
                        myLowerSection = New DBObjectCollection
                        myLowerSection.Add(Polyy)
                        myAluSec = New DBObjectCollection
                        ' CreateFromCurves builds one region per closed loop in the collection;
                        ' with a single closed curve, item 0 is that region.
                        myAluSec = Region.CreateFromCurves(myLowerSection)
                        Alu(0) = myAluSec.Item(0)
                        MaxPer = Alu(0).Perimeter
                    Else
                        myUpperSection = New DBObjectCollection
                        myUpperSection.Add(Polyy)
                        myUpperRegions = New DBObjectCollection
                        myUpperRegions = Region.CreateFromCurves(myUpperSection)
                        Poly(0) = myUpperRegions.Item(0)
                        MyRegion(Measure) = Poly(0)
                        Perimeter = Perimeter + MyRegion(Measure).Perimeter
                        Measure = Measure + 1
                    End If
                Next

                ' Runs ents.Count - 1 times, which equals the number of holes when exactly one
                ' contour has the maximum area. Each step subtracts a hole from the outline in
                ' place, so Alu(0) ends as the net material area.
                For i As Integer = 0 To ents.Count - 2

                    Alu(0).BooleanOperation(BooleanOperationType.BoolSubtract, MyRegion(i))

                Next

                origin = Point3d.Origin
                xDir = Vector3d.XAxis
                yDir = Vector3d.YAxis
                ' This first area query uses the world origin and axes only to locate the centroid
                ' in world coordinates.
                centroid = Alu(0).AreaProperties(origin, xDir, yDir).Centroid
                SolidArea = Alu(0).Area

                MaxCentr = Alu(0).Perimeter 'get the perimeter of the region
                ' Average wall thickness is taken as twice the area over the full perimeter of the
                ' holed region, which approaches the wall thickness for thin walls. Worked: a 100
                ' by 2 strip has area 200 and perimeter 204, giving 400 / 204 ≈ 1.96.
                MinCentr = (2 * SolidArea) / MaxCentr ' divide the 2*area with the perimeter
                ' Weight is the net area times the AluminiumDensity setting; the metric table
                ' labels the result in grams.
                Weight = SolidArea * My.Settings("AluminiumDensity") 'calculate the weight multiplying area with density

                ' Moving the query origin onto the centroid makes the following moments and radii
                ' centroidal, about axes parallel to world X and Y. Coordinate(0) of the moments
                ' is Ix and Coordinate(1) is Iy.
                origin = New Point3d(centroid.Coordinate(0), centroid.Coordinate(1), 0)

                moments = Alu(0).AreaProperties(origin, xDir, yDir).MomentsOfInertia
                extents = Alu(0).GeometricExtents

                ' MEC receives the finished region here, before MinCirDia is written into the Min
                ' Circumscribing Circle row.
                MEC(Alu(0))

                radii = Alu(0).AreaProperties(origin, xDir, yDir).RadiiOfGyration

                ' Axis lines go on the red layer; the original layer is restored before the table
                ' is inserted.
                ThisDrawing.ActiveLayer = mySolidLayer

                ' MEASUREMENT is read again here to choose the layout. Metric uses a 5-unit
                ' overhang for the axis lines, two decimals and mm/cm labels. The imperial branch
                ' uses a 1-unit overhang and four decimals.
                sglayer1 = "MEASUREMENT"
                msunits1 = ThisDrawing.GetVariable(sglayer1)
                If msunits1 = "1" Then

                    ' The horizontal axis runs through the centroid and overhangs the extents by 5
                    ' on each side. Worked: extents x from 0 to 40 with the centroid at (18, 9)
                    ' give a line from (-5, 9) to (45, 9). The vertical line is built the same way
                    ' in Y.
                    xpoint(0) = extents.MinPoint.Coordinate(0) - 5
                    xpoint(1) = centroid.Coordinate(1)
                    xpoint(2) = 0
                    xxpoint(0) = extents.MaxPoint.Coordinate(0) + 5
                    xxpoint(1) = centroid.Coordinate(1)
                    xxpoint(2) = 0

                    ypoint(0) = centroid.Coordinate(0)
                    ypoint(1) = extents.MinPoint.Coordinate(1) - 5
                    ypoint(2) = 0
                    yypoint(0) = centroid.Coordinate(0)
                    yypoint(1) = extents.MaxPoint.Coordinate(1) + 5
                    yypoint(2) = 0

                    CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)
                    CutLine2 = ThisDrawing.ModelSpace.AddLine(ypoint, yypoint)


                    ' Format returns rounded text that is converted back into the Double, so Ix
                    ' and Iy carry two decimals from here on. Worked: 12345.678 becomes 12345.68.
                    Ix = Format(moments.Coordinate(0), "###0.00")
                    Iy = Format(moments.Coordinate(1), "###0.00")
                    ' These are the distances from the centroid to the left, right, bottom and top
                    ' of the extents, in that order. Their pairwise sums fill the height and width
                    ' rows, and each one fills its own ex or ey row.
                    elongx = Format(Math.Abs(extents.MinPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.00")
                    ElongXx = Format(Math.Abs(extents.MaxPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.00")
                    elongy = Format(Math.Abs(extents.MinPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.00")
                    minElong = Format(Math.Abs(extents.MaxPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.00")

                    ' The section modulus divides by the larger extreme-fibre distance. Worked: Ix
                    ' 8000 with 12 to the bottom and 8 to the top gives Wx = 8000 / 12 = 666.67;
                    ' Wy follows the same rule with the left and right distances.
                    If elongy > minElong Then
                        Wx = Format(Ix / elongy, "###0.00")
                    Else : Wx = Format(Ix / minElong, "###0.00")
                    End If

                    If elongx > ElongXx Then
                        Wy = Format(Iy / elongx, "###0.00")
                    Else : Wy = Format(Iy / ElongXx, "###0.00")
                    End If

                    Rx = Format(radii.Coordinate(0), "###0.00")
                    Ry = Format(radii.Coordinate(1), "###0.00")


                    ThisDrawing.ActiveLayer = myFirstLayer

                    ' From here on, errors go to Erriko1 instead of Erriko, including the error
                    ' the COM point prompt raises when the user cancels it.
                    On Error GoTo Erriko1
                    MsgBox("Click where to paste the table", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")

                    ' Utility.GetPoint returns a point variant that becomes the table's insertion
                    ' point.
                    returnPnt1 = ThisDrawing.Utility.GetPoint(, "Click to paste the Table: ")
                    ' Creates a table of 21 rows by 2 columns, with row height 5 and column width
                    ' 40 in drawing units. Row 0 holds the title, rows 1 to 19 the label-value
                    ' pairs and row 20 the credit line.
                    MyTable = ThisDrawing.ModelSpace.AddTable(returnPnt1, 21, 2, 5, 40)

                    ' SetTextHeight takes row-type flags: 1 for data rows, 2 for the title row and
                    ' 4 for header rows. Data and header text are therefore 2 high and the title 3
                    ' high.
                    MyTable.SetTextHeight(1, 2)
                    MyTable.SetTextHeight(2, 3)
                    MyTable.SetTextHeight(4, 2)
                    MyTable.RowHeight = 5

                    ' Merging columns 0 and 1 of the last row lets the credit text span the full
                    ' table width.
                    MyTable.MergeCells(20, 20, 0, 1)
                    MyTable.SetText(0, 0, "PROFILE DATA")
                    MyTable.SetText(1, 0, "Height")
                    MyTable.SetText(2, 0, "Width")
                    MyTable.SetText(3, 0, "Ex.Perimeter")
                    MyTable.SetText(4, 0, "In.Perimeter")
                    MyTable.SetText(5, 0, "Total Perimeter")
                    MyTable.SetText(6, 0, "Ix")
                    MyTable.SetText(7, 0, "Iy")
                    MyTable.SetText(8, 0, "Wx")
                    MyTable.SetText(9, 0, "Wy")
                    MyTable.SetText(10, 0, "Radii(x)")
                    MyTable.SetText(11, 0, "Radii(y)")
                    MyTable.SetText(12, 0, "Area")
                    MyTable.SetText(13, 0, "Weight")
                    MyTable.SetText(14, 0, "Min Circumscribing Circle")
                    MyTable.SetText(15, 0, "Average thickness")
                    MyTable.SetText(16, 0, "ex1")
                    MyTable.SetText(17, 0, "ex2")
                    MyTable.SetText(18, 0, "ey1")
                    MyTable.SetText(19, 0, "ey2")
                    MyTable.SetText(20, 0, "Created with Selnebex.                www.profilesections.example")
                    ' elongy + minElong is added as numbers before & turns the result into text.
                    ' Worked: 12 and 8 give "20 mm".
                    MyTable.SetText(1, 1, elongy + minElong & " mm")
                    MyTable.SetText(2, 1, elongx + ElongXx & " mm")
                    MyTable.SetText(3, 1, Format(MaxPer, "###0.00") & " mm")
                    MyTable.SetText(4, 1, Format(Perimeter, "###0.00") & " mm")
                    MyTable.SetText(5, 1, Format(MaxPer + Perimeter, "###0.00") & " mm")
                    ' Moments are in mm4, and 1 cm4 equals 10000 mm4; section moduli in mm3 are
                    ' divided by 1000 for cm3. Worked: an Ix of 187500 shows as 18.75 cm4.
                    MyTable.SetText(6, 1, Format(Ix / 10000, "###0.00") & " cm4")
                    MyTable.SetText(7, 1, Format(Iy / 10000, "###0.00") & " cm4")
                    MyTable.SetText(8, 1, Format(Wx / 1000, "###0.00") & " cm3")
                    MyTable.SetText(9, 1, Format(Wy / 1000, "###0.00") & " cm3")
                    MyTable.SetText(10, 1, Rx & " mm")
                    MyTable.SetText(11, 1, Ry & " mm")
                    MyTable.SetText(12, 1, Format(SolidArea, "###0.00") & " mm2")
                    MyTable.SetText(13, 1, Format(Weight, "###0.00") & " gr")
                    MyTable.SetText(14, 1, Format(MinCirDia, "###0.00") & " mm")
                    MyTable.SetText(15, 1, Format(MinCentr, "###0.00") & " mm")
                    MyTable.SetText(16, 1, elongx & " mm")
                    MyTable.SetText(17, 1, ElongXx & " mm")
                    MyTable.SetText(18, 1, elongy & " mm")
                    MyTable.SetText(19, 1, minElong & " mm")

                Else
                    ' The imperial weight replaces the one computed above, using the
                    ' AluminiumDensityImp setting, and is labelled lb/in.
                    Weight = SolidArea * My.Settings("AluminiumDensityImp")

                    xpoint(0) = extents.MinPoint.Coordinate(0) - 1
                    xpoint(1) = centroid.Coordinate(1)
                    xpoint(2) = 0
                    xxpoint(0) = extents.MaxPoint.Coordinate(0) + 1
                    xxpoint(1) = centroid.Coordinate(1)
                    xxpoint(2) = 0

                    ypoint(0) = centroid.Coordinate(0)
                    ypoint(1) = extents.MinPoint.Coordinate(1) - 1
                    ypoint(2) = 0
                    yypoint(0) = centroid.Coordinate(0)
                    yypoint(1) = extents.MaxPoint.Coordinate(1) + 1
                    yypoint(2) = 0

                    CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)
                    CutLine2 = ThisDrawing.ModelSpace.AddLine(ypoint, yypoint)


                    ' Imperial values keep four decimals and are shown in inch units without
                    ' further scaling.
                    Ix = Format(moments.Coordinate(0), "###0.0000")
                    Iy = Format(moments.Coordinate(1), "###0.0000")
                    elongx = Format(Math.Abs(extents.MinPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.0000")
                    ElongXx = Format(Math.Abs(extents.MaxPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.0000")
                    elongy = Format(Math.Abs(extents.MinPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.0000")
                    minElong = Format(Math.Abs(extents.MaxPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.0000")


                    If elongy > minElong Then
                        Wx = Format(Ix / elongy, "###0.0000")
                    Else : Wx = Format(Ix / minElong, "###0.0000")
                    End If

                    If elongx > ElongXx Then
                        Wy = Format(Iy / elongx, "###0.0000")
                    Else : Wy = Format(Iy / ElongXx, "###0.0000")
                    End If


                    Rx = Format(radii.Coordinate(0), "###0.0000")
                    Ry = Format(radii.Coordinate(1), "###0.0000")

                    ThisDrawing.ActiveLayer = myFirstLayer

                    On Error GoTo Erriko1
                    MsgBox("Click where to paste the table", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")
                    returnPnt2 = ThisDrawing.Utility.GetPoint(, "Click to paste the Table: ")
                    ' Row height 0.5 and column width 3 suit inch-sized drawings; this table keeps
                    ' the default text heights.
                    MyTable1 = ThisDrawing.ModelSpace.AddTable(returnPnt2, 21, 2, 0.5, 3)

                    MyTable1.MergeCells(20, 20, 0, 1)
                    MyTable1.SetText(0, 0, "PROFILE DATA")
                    MyTable1.SetText(1, 0, "Height")
                    MyTable1.SetText(2, 0, "Width")
                    MyTable1.SetText(3, 0, "Ex.Perimeter")
                    MyTable1.SetText(4, 0, "In.Perimeter")
                    MyTable1.SetText(5, 0, "Total Perimeter")
                    MyTable1.SetText(6, 0, "Ix")
                    MyTable1.SetText(7, 0, "Iy")
                    MyTable1.SetText(8, 0, "Wx")
                    MyTable1.SetText(9, 0, "Wy")
                    MyTable1.SetText(10, 0, "Radii(x)")
                    MyTable1.SetText(11, 0, "Radii(y)")
                    MyTable1.SetText(12, 0, "Area")
                    MyTable1.SetText(13, 0, "Weight")
                    MyTable1.SetText(14, 0, "Min Circumscribing Circle")
                    MyTable1.SetText(15, 0, "Average thickness")
                    MyTable1.SetText(16, 0, "ex1")
                    MyTable1.SetText(17, 0, "ex2")
                    MyTable1.SetText(18, 0, "ey1")
                    MyTable1.SetText(19, 0, "ey2")
                    MyTable1.SetText(20, 0, "Created with Selnebex.                www.profilesections.example")
                    ' Ix, Iy, Wx and Wy already carry four decimals, so they are concatenated
                    ' directly with their unit labels.
                    MyTable1.SetText(1, 1, Format(elongy + minElong, "###0.0000") & " in")
                    MyTable1.SetText(2, 1, Format(elongx + ElongXx, "###0.0000") & " in")
                    MyTable1.SetText(3, 1, Format(MaxPer, "###0.0000") & " in")
                    MyTable1.SetText(4, 1, Format(Perimeter, "###0.0000") & " in")
                    MyTable1.SetText(5, 1, Format(MaxPer + Perimeter, "###0.0000") & " in")
                    MyTable1.SetText(6, 1, Ix & " in4")
                    MyTable1.SetText(7, 1, Iy & " in4")
                    MyTable1.SetText(8, 1, Wx & " in3")
                    MyTable1.SetText(9, 1, Wy & " in3")
                    MyTable1.SetText(10, 1, Rx & " in")
                    MyTable1.SetText(11, 1, Ry & " in")
                    MyTable1.SetText(12, 1, Format(SolidArea, "###0.0000") & " in2")
                    MyTable1.SetText(13, 1, Format(Weight, "###0.0000") & " lb/in")
                    MyTable1.SetText(14, 1, Format(MinCirDia, "###0.0000") & " in")
                    MyTable1.SetText(15, 1, Format(MinCentr, "###0.0000") & " in")
                    MyTable1.SetText(16, 1, elongx & " in")
                    MyTable1.SetText(17, 1, ElongXx & " in")
                    MyTable1.SetText(18, 1, elongy & " in")
                    MyTable1.SetText(19, 1, minElong & " in")
                End If

            Else 'the boundary could not be created

                ' This path runs when no boundary could be traced. The user selects every contour
                ' of the profile, outline and holes alike, and the same outline-minus-holes region
                ' is built from the selection.
                MsgBox("There was a problem creating the boundary. Please select all polylines of the profile")

                Dim acDoc1 As Document = Application.DocumentManager.MdiActiveDocument
                Dim acCurDb1 As Database = acDoc1.Database
                Dim origin As Point3d
                Dim xDir, yDir As Vector3d
                Dim centroid As Point2d
                Dim MaxCentr, MinCentr As Double
                Dim moments As Vector2d
                Dim extents As Extents3d
                Dim radii As Vector2d
                ' The selected curves are opened through this transaction. The regions built from
                ' them are new objects that are never added to the database, and they are used
                ' after the commit.
                Using acTrans As Transaction = acCurDb1.TransactionManager.StartTransaction()
                    MaxArea = 0
                    ' Any non-OK selection status, such as Esc, ends the command.
                    Dim Res As PromptSelectionResult = acEd.GetSelection()
                    If Res.Status <> PromptStatus.OK Then Exit Sub

                    Dim sset As SelectionSet = Res.Value

                    ' The first pass finds the largest enclosed area. If anything other than a
                    ' circle or polyline is in the selection, it shows a message and returns.
                    If sset.Count > 0 Then
                        Dim ffs As New ObjectIdCollection
                        For Each nris As SelectedObject In sset
                            Dim myObj As DBObject = acTrans.GetObject(nris.ObjectId, OpenMode.ForWrite)
                            If TypeOf myObj Is Circle Then ' (test if entity is circle)
                                Dim acCircle As Circle
                                acCircle = CType(myObj, Circle)
                                If Not acCircle Is Nothing Then 'and if test ok
                                    MaxArea = IIf(MaxArea > acCircle.Area, MaxArea, acCircle.Area)
                                End If 'close test
                            ElseIf TypeOf myObj Is Polyline Then
                                Dim acPoly As Polyline
                                acPoly = CType(myObj, Polyline)
                                If Not acPoly Is Nothing Then 'and if test ok
                                    MaxArea = IIf(MaxArea > acPoly.Area, MaxArea, acPoly.Area)
                                End If 'close test
                            Else
                                MsgBox("All section must be polylines or circle.")
                                Exit Sub
                            End If 'close test

                        Next

                        Measure = 0
                        Dim myLowerSection, myAluSec, myUpperSection, myUpperRegions As DBObjectCollection

                        For Each nris As SelectedObject In sset
                            Dim myObj As DBObject = acTrans.GetObject(nris.ObjectId, OpenMode.ForWrite)
                            If TypeOf myObj Is Circle Then
                                Dim acCircle As Circle
                                acCircle = CType(myObj, Circle)

                                ' Uses the same split as the traced path. The contour with the
                                ' maximum area becomes Alu(0) and sets MaxPer; every other circle
                                ' or polyline becomes a hole whose perimeter adds to Perimeter.
                                If acCircle.Area = MaxArea Then
                                    myLowerSection = New DBObjectCollection
                                    myLowerSection.Add(acCircle)
                                    myAluSec = New DBObjectCollection
                                    myAluSec = Region.CreateFromCurves(myLowerSection)
                                    Alu(0) = myAluSec.Item(0)
                                    MaxPer = Alu(0).Perimeter
                                Else

                                    myUpperSection = New DBObjectCollection
                                    myUpperSection.Add(acCircle)
                                    myUpperRegions = New DBObjectCollection
                                    myUpperRegions = Region.CreateFromCurves(myUpperSection)
                                    Poly(0) = myUpperRegions.Item(0)
                                    MyRegion(Measure) = Poly(0)
                                    Perimeter = Perimeter + MyRegion(Measure).Perimeter
                                    Measure = Measure + 1

                                End If
                            Else
                                Dim acPoly As Polyline
                                acPoly = CType(myObj, Polyline)

                                If acPoly.Area = MaxArea Then
                                    myLowerSection = New DBObjectCollection
                                    myLowerSection.Add(acPoly)
                                    myAluSec = New DBObjectCollection
                                    myAluSec = Region.CreateFromCurves(myLowerSection)
                                    Alu(0) = myAluSec.Item(0)
                                    MaxPer = Alu(0).Perimeter
                                Else

                                    myUpperSection = New DBObjectCollection
                                    myUpperSection.Add(acPoly)
                                    myUpperRegions = New DBObjectCollection
                                    myUpperRegions = Region.CreateFromCurves(myUpperSection)
                                    Poly(0) = myUpperRegions.Item(0)
                                    MyRegion(Measure) = Poly(0)
                                    Perimeter = Perimeter + MyRegion(Measure).Perimeter
                                    Measure = Measure + 1

                                End If
                            End If
                        Next

                        ' Performs sset.Count - 1 subtractions, one per hole when only one contour
                        ' has the maximum area.
                        For i As Integer = 0 To sset.Count - 2

                            Alu(0).BooleanOperation(BooleanOperationType.BoolSubtract, MyRegion(i))

                        Next

                    End If

                    ' Commits before the area queries; everything after this works on the
                    ' in-memory region Alu(0).
                    acTrans.Commit()
                End Using
                ' From here on, this path repeats the cold-profile calculations and tables line
                ' for line, so any change to one copy needs the same change in the other.
                origin = Point3d.Origin
                xDir = Vector3d.XAxis
                yDir = Vector3d.YAxis
                centroid = Alu(0).AreaProperties(origin, xDir, yDir).Centroid
                SolidArea = Alu(0).Area

                MaxCentr = Alu(0).Perimeter
                MinCentr = (2 * SolidArea) / MaxCentr
                Weight = SolidArea * My.Settings("AluminiumDensity")

                origin = New Point3d(centroid.Coordinate(0), centroid.Coordinate(1), 0)

                moments = Alu(0).AreaProperties(origin, xDir, yDir).MomentsOfInertia
                extents = Alu(0).GeometricExtents

                MEC(Alu(0))

                radii = Alu(0).AreaProperties(origin, xDir, yDir).RadiiOfGyration

                ThisDrawing.ActiveLayer = mySolidLayer


                sglayer1 = "MEASUREMENT"
                msunits1 = ThisDrawing.GetVariable(sglayer1)
                If msunits1 = "1" Then

                    xpoint(0) = extents.MinPoint.Coordinate(0) - 5
                    xpoint(1) = centroid.Coordinate(1)
                    xpoint(2) = 0
                    xxpoint(0) = extents.MaxPoint.Coordinate(0) + 5
                    xxpoint(1) = centroid.Coordinate(1)
                    xxpoint(2) = 0

                    ypoint(0) = centroid.Coordinate(0)
                    ypoint(1) = extents.MinPoint.Coordinate(1) - 5
                    ypoint(2) = 0
                    yypoint(0) = centroid.Coordinate(0)
                    yypoint(1) = extents.MaxPoint.Coordinate(1) + 5
                    yypoint(2) = 0

                    CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)
                    CutLine2 = ThisDrawing.ModelSpace.AddLine(ypoint, yypoint)


                    Ix = Format(moments.Coordinate(0), "###0.00")
                    Iy = Format(moments.Coordinate(1), "###0.00")
                    elongx = Format(Math.Abs(extents.MinPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.00")
                    ElongXx = Format(Math.Abs(extents.MaxPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.00")
                    elongy = Format(Math.Abs(extents.MinPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.00")
                    minElong = Format(Math.Abs(extents.MaxPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.00")

                    If elongy > minElong Then
                        Wx = Format(Ix / elongy, "###0.00")
                    Else : Wx = Format(Ix / minElong, "###0.00")
                    End If

                    If elongx > ElongXx Then
                        Wy = Format(Iy / elongx, "###0.00")
                    Else : Wy = Format(Iy / ElongXx, "###0.00")
                    End If


                    Rx = Format(radii.Coordinate(0), "###0.00")
                    Ry = Format(radii.Coordinate(1), "###0.00")

                    ThisDrawing.ActiveLayer = myFirstLayer

                    On Error GoTo Erriko1

                    MsgBox("Click where to paste the table", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")

                    returnPnt1 = ThisDrawing.Utility.GetPoint(, "Click to paste the Table: ")
                    MyTable = ThisDrawing.ModelSpace.AddTable(returnPnt1, 21, 2, 5, 40)

                    MyTable.SetTextHeight(1, 2)
                    MyTable.SetTextHeight(2, 3)
                    MyTable.SetTextHeight(4, 2)
                    MyTable.RowHeight = 5

                    MyTable.MergeCells(20, 20, 0, 1)
                    MyTable.SetText(0, 0, "PROFILE DATA")
                    MyTable.SetText(1, 0, "Height")
                    MyTable.SetText(2, 0, "Width")
                    MyTable.SetText(3, 0, "Ex.Perimeter")
                    MyTable.SetText(4, 0, "In.Perimeter")
                    MyTable.SetText(5, 0, "Total Perimeter")
                    MyTable.SetText(6, 0, "Ix")
                    MyTable.SetText(7, 0, "Iy")
                    MyTable.SetText(8, 0, "Wx")
                    MyTable.SetText(9, 0, "Wy")
                    MyTable.SetText(10, 0, "Radii(x)")
                    MyTable.SetText(11, 0, "Radii(y)")
                    MyTable.SetText(12, 0, "Area")
                    MyTable.SetText(13, 0, "Weight")
                    MyTable.SetText(14, 0, "Min Circumscribing Circle")
                    MyTable.SetText(15, 0, "Average thickness")
                    MyTable.SetText(16, 0, "ex1")
                    MyTable.SetText(17, 0, "ex2")
                    MyTable.SetText(18, 0, "ey1")
                    MyTable.SetText(19, 0, "ey2")
                    MyTable.SetText(20, 0, "Created with Selnebex.                www.profilesections.example")
                    MyTable.SetText(1, 1, elongy + minElong & " mm")
                    MyTable.SetText(2, 1, elongx + ElongXx & " mm")
                    MyTable.SetText(3, 1, Format(MaxPer, "###0.00") & " mm")
                    MyTable.SetText(4, 1, Format(Perimeter, "###0.00") & " mm")
                    MyTable.SetText(5, 1, Format(MaxPer + Perimeter, "###0.00") & " mm")
                    MyTable.SetText(6, 1, Format(Ix / 10000, "###0.00") & " cm4")
                    MyTable.SetText(7, 1, Format(Iy / 10000, "###0.00") & " cm4")
                    MyTable.SetText(8, 1, Format(Wx / 1000, "###0.00") & " cm3")
                    MyTable.SetText(9, 1, Format(Wy / 1000, "###0.00") & " cm3")
                    MyTable.SetText(10, 1, Rx & " mm")
                    MyTable.SetText(11, 1, Ry & " mm")
                    MyTable.SetText(12, 1, Format(SolidArea, "###0.00") & " mm2")
                    MyTable.SetText(13, 1, Format(Weight, "###0.00") & " gr")
                    MyTable.SetText(14, 1, Format(MinCirDia, "###0.00") & " mm")
                    MyTable.SetText(15, 1, Format(MinCentr, "###0.00") & " mm")
                    MyTable.SetText(16, 1, elongx & " mm")
                    MyTable.SetText(17, 1, ElongXx & " mm")
                    MyTable.SetText(18, 1, elongy & " mm")
                    MyTable.SetText(19, 1, minElong & " mm")

                Else
                    Weight = SolidArea * My.Settings("AluminiumDensityImp")

                    xpoint(0) = extents.MinPoint.Coordinate(0) - 1
                    xpoint(1) = centroid.Coordinate(1)
                    xpoint(2) = 0
                    xxpoint(0) = extents.MaxPoint.Coordinate(0) + 1
                    xxpoint(1) = centroid.Coordinate(1)
                    xxpoint(2) = 0

                    ypoint(0) = centroid.Coordinate(0)
                    ypoint(1) = extents.MinPoint.Coordinate(1) - 1
                    ypoint(2) = 0
                    yypoint(0) = centroid.Coordinate(0)
                    yypoint(1) = extents.MaxPoint.Coordinate(1) + 1
                    yypoint(2) = 0

                    CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)
                    CutLine2 = ThisDrawing.ModelSpace.AddLine(ypoint, yypoint)


                    Ix = Format(moments.Coordinate(0), "###0.0000")
                    Iy = Format(moments.Coordinate(1), "###0.0000")
                    elongx = Format(Math.Abs(extents.MinPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.0000")
                    ElongXx = Format(Math.Abs(extents.MaxPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.0000")
                    elongy = Format(Math.Abs(extents.MinPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.0000")
                    minElong = Format(Math.Abs(extents.MaxPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.0000")

                    If elongy > minElong Then
                        Wx = Format(Ix / elongy, "###0.0000")
                    Else : Wx = Format(Ix / minElong, "###0.0000")
                    End If

                    If elongx > ElongXx Then
                        Wy = Format(Iy / elongx, "###0.0000")
                    Else : Wy = Format(Iy / ElongXx, "###0.0000")
                    End If

                    Rx = Format(radii.Coordinate(0), "###0.0000")
                    Ry = Format(radii.Coordinate(1), "###0.0000")

                    ThisDrawing.ActiveLayer = myFirstLayer

                    On Error GoTo Erriko1

                    MsgBox("Click where to paste the table", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")
                    returnPnt2 = ThisDrawing.Utility.GetPoint(, "Click to paste the Table: ")
                    MyTable1 = ThisDrawing.ModelSpace.AddTable(returnPnt2, 21, 2, 0.5, 3)

                    MyTable1.MergeCells(20, 20, 0, 1)
                    MyTable1.SetText(0, 0, "PROFILE DATA")
                    MyTable1.SetText(1, 0, "Height")
                    MyTable1.SetText(2, 0, "Width")
                    MyTable1.SetText(3, 0, "Ex.Perimeter")
                    MyTable1.SetText(4, 0, "In.Perimeter")
                    MyTable1.SetText(5, 0, "Total Perimeter")
                    MyTable1.SetText(6, 0, "Ix")
                    MyTable1.SetText(7, 0, "Iy")
                    MyTable1.SetText(8, 0, "Wx")
                    MyTable1.SetText(9, 0, "Wy")
                    MyTable1.SetText(10, 0, "Radii(x)")
                    MyTable1.SetText(11, 0, "Radii(y)")
                    MyTable1.SetText(12, 0, "Area")
                    MyTable1.SetText(13, 0, "Weight")
                    MyTable1.SetText(14, 0, "Min Circumscribing Circle")
                    MyTable1.SetText(15, 0, "Average thickness")
                    MyTable1.SetText(16, 0, "ex1")
                    MyTable1.SetText(17, 0, "ex2")
                    MyTable1.SetText(18, 0, "ey1")
                    MyTable1.SetText(19, 0, "ey2")
                    MyTable1.SetText(20, 0, "Created with Selnebex.                www.profilesections.example")
                    MyTable1.SetText(1, 1, Format(elongy + minElong, "###0.0000") & " in")
                    MyTable1.SetText(2, 1, Format(elongx + ElongXx, "###0.0000") & " in")
                    MyTable1.SetText(3, 1, Format(MaxPer, "###0.0000") & " in")
                    MyTable1.SetText(4, 1, Format(Perimeter, "###0.0000") & " in")
                    MyTable1.SetText(5, 1, Format(MaxPer + Perimeter, "###0.0000") & " in")
                    MyTable1.SetText(6, 1, Ix & " in4")
                    MyTable1.SetText(7, 1, Iy & " in4")
                    MyTable1.SetText(8, 1, Wx & " in3")
                    MyTable1.SetText(9, 1, Wy & " in3")
                    MyTable1.SetText(10, 1, Rx & " in")
                    MyTable1.SetText(11, 1, Ry & " in")
                    MyTable1.SetText(12, 1, Format(SolidArea, "###0.0000") & " in2")
                    MyTable1.SetText(13, 1, Format(Weight, "###0.0000") & " lb/in")
                    MyTable1.SetText(14, 1, Format(MinCirDia, "###0.0000") & " in")
                    MyTable1.SetText(15, 1, Format(MinCentr, "###0.0000") & " in")
                    MyTable1.SetText(16, 1, elongx & " in")
                    MyTable1.SetText(17, 1, ElongXx & " in")
                    MyTable1.SetText(18, 1, elongy & " in")
                    MyTable1.SetText(19, 1, minElong & " in")

                End If

            End If
        End If


        'Thermo profile
        If ProfileType = "thermo" Then
            ' Thermo profile: the outer and inner sections are picked separately, and each is
            ' reduced to an outline-minus-holes region. The two are then combined with the
            ' parallel-axis rule about the centroid of their union.
            Dim SelectResult As PromptPointResult = acEd.GetPoint(vbLf & "Select outer section internal point: ")
            If SelectResult.Status <> PromptStatus.OK Then Exit Sub
            ' If nothing is traced here, the block below is skipped and the command still
            ' continues to the inner-section prompt.
            Dim ents As DBObjectCollection = acEd.TraceBoundary(SelectResult.Value, True)
            Dim SelectResult2 As PromptPointResult
            Dim ents2 As DBObjectCollection
            Dim finalOrigin As Point3d
            Dim finalX, finalY As Vector3d
            Dim finalCentroid As Point2d
            Dim finalExtents As Extents3d

            If ents.Count > 0 Then
                Dim ents0 As New ObjectIdCollection
                Dim origin As Point3d
                Dim xDir, yDir As Vector3d
                Dim moments As Vector2d
                Dim extents As Extents3d
                Dim radii As Vector2d
                For Each ent As DBObject In ents
                    Dim m_pline As Polyline = TryCast(ent, Entity)
                    If Not m_pline Is Nothing Then
                        m_pline.ColorIndex = si 'change color to red
                        'change polyline to 0.5mm
                        m_pline.LineWeight = LineWeight.LineWeight050

                        ' Running maximum over the outer section's contours; MaxArea is still zero
                        ' from its declaration at this point.
                        MaxArea = IIf(MaxArea > m_pline.Area, MaxArea, m_pline.Area) 'get the biggest polyline
                    End If
                Next

                Measure = 0
                Dim myOuterSection, myOuterRegions, myUpperSection, myUpperRegions As DBObjectCollection
                For Each Polyy In ents
                    ' The outer section's largest contour becomes ArCen(0), and its other contours
                    ' are subtracted as holes. Unlike the cold branch, no perimeters are
                    ' accumulated here.
                    If Polyy.Area = MaxArea Then
                        myOuterSection = New DBObjectCollection
                        myOuterSection.Add(Polyy)
                        myOuterRegions = New DBObjectCollection
                        myOuterRegions = Region.CreateFromCurves(myOuterSection)
                        ArCen(0) = myOuterRegions.Item(0)
                    Else
                        myUpperSection = New DBObjectCollection
                        myUpperSection.Add(Polyy)
                        myUpperRegions = New DBObjectCollection
                        myUpperRegions = Region.CreateFromCurves(myUpperSection)
                        Poly(0) = myUpperRegions.Item(0)
                        MyRegion(Measure) = Poly(0)
                        Measure = Measure + 1

                    End If
                Next

                For i As Integer = 0 To ents.Count - 2

                    ArCen(0).BooleanOperation(BooleanOperationType.BoolSubtract, MyRegion(i))

                Next

                origin = Point3d.Origin
                xDir = Vector3d.XAxis
                yDir = Vector3d.YAxis
                ' Computes the centroid, area and centroidal moments of the outer section on its
                ' own. Only its Ix and area are carried into the combined result.
                Scentroid1Polyline = ArCen(0).AreaProperties(origin, xDir, yDir).Centroid
                OuterArea = ArCen(0).Area
                origin = New Point3d(Scentroid1Polyline.Coordinate(0), Scentroid1Polyline.Coordinate(1), 0)
                moments = ArCen(0).AreaProperties(origin, xDir, yDir).MomentsOfInertia
                extents = ArCen(0).GeometricExtents

                ' The lowest Y of the outer section is kept in the module-level FirstmaxExt.
                FirstmaxExt = extents.MinPoint.Coordinate(1)

                radii = ArCen(0).AreaProperties(origin, xDir, yDir).RadiiOfGyration

                ThisDrawing.ActiveLayer = mySolidLayer

                sglayer1 = "MEASUREMENT"
                msunits1 = ThisDrawing.GetVariable(sglayer1)
                ' For each thermo part, only the horizontal line through that part's own centroid
                ' is drawn, overhanging its extents by 5 in metric or 1 in imperial.
                If msunits1 = "1" Then
                    xpoint(0) = extents.MinPoint.Coordinate(0) - 5
                    xpoint(1) = Scentroid1Polyline.Coordinate(1)
                    xpoint(2) = 0
                    xxpoint(0) = extents.MaxPoint.Coordinate(0) + 5
                    xxpoint(1) = Scentroid1Polyline.Coordinate(1)
                    xxpoint(2) = 0

                    ypoint(0) = Scentroid1Polyline.Coordinate(0)
                    ypoint(1) = extents.MinPoint.Coordinate(1) - 5
                    ypoint(2) = 0
                    yypoint(0) = Scentroid1Polyline.Coordinate(0)
                    yypoint(1) = extents.MaxPoint.Coordinate(1) + 5
                    yypoint(2) = 0

                    CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)

                    ' IxOuter is the outer part's moment about its own centroidal horizontal axis,
                    ' rounded to two decimals in metric or four in imperial.
                    IxOuter = Format(moments.Coordinate(0), "###0.00")
                    ThisDrawing.ActiveLayer = myFirstLayer
                Else
                    xpoint(0) = extents.MinPoint.Coordinate(0) - 1
                    xpoint(1) = Scentroid1Polyline.Coordinate(1)
                    xpoint(2) = 0
                    xxpoint(0) = extents.MaxPoint.Coordinate(0) + 1
                    xxpoint(1) = Scentroid1Polyline.Coordinate(1)
                    xxpoint(2) = 0

                    ypoint(0) = Scentroid1Polyline.Coordinate(0)
                    ypoint(1) = extents.MinPoint.Coordinate(1) - 1
                    ypoint(2) = 0
                    yypoint(0) = Scentroid1Polyline.Coordinate(0)
                    yypoint(1) = extents.MaxPoint.Coordinate(1) + 1
                    yypoint(2) = 0

                    CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)

                    IxOuter = Format(moments.Coordinate(0), "###0.0000")

                    ThisDrawing.ActiveLayer = myFirstLayer
                End If
            End If

            '------create second polyline
            SelectResult2 = acEd.GetPoint(vbLf & "Select inner section internal point: ")
            ' The inner section is picked and traced the same way; Esc ends the command.
            If SelectResult2.Status <> PromptStatus.OK Then Exit Sub
            '--
            ents2 = acEd.TraceBoundary(SelectResult2.Value, True)
            If ents2.Count > 0 Then
                Dim ents0 As New ObjectIdCollection
                Dim origin As Point3d
                Dim xDir, yDir As Vector3d
                Dim moments As Vector2d
                Dim extents As Extents3d

                For Each ent As DBObject In ents2
                    Dim m_pline As Polyline = TryCast(ent, Entity)
                    If Not m_pline Is Nothing Then
                        m_pline.ColorIndex = si 'change color to red
                        'change polyline to 0.5mm
                        m_pline.LineWeight = LineWeight.LineWeight050

                        ' InnerMaxArea keeps its own running maximum, so the inner section's
                        ' outline is found independently of the outer one.
                        InnerMaxArea = IIf(InnerMaxArea > m_pline.Area, InnerMaxArea, m_pline.Area) 'get the biggest polyline

                    End If
                Next

                Measure = 0
                Dim myInnerSection, myInnerRegions, myUpperSection, myUpperRegions As DBObjectCollection

                For Each Polyy2 In ents2
                    ' The largest inner contour becomes CenB(0). The others go through MyRemain
                    ' into Aluminium and are subtracted from it.
                    If Polyy2.Area = InnerMaxArea Then 'if this polyline is the biggest

                        myInnerSection = New DBObjectCollection
                        myInnerSection.Add(Polyy2)
                        myInnerRegions = New DBObjectCollection
                        myInnerRegions = Region.CreateFromCurves(myInnerSection)
                        CenB(0) = myInnerRegions.Item(0)

                    Else
                        myUpperSection = New DBObjectCollection
                        myUpperSection.Add(Polyy2)
                        myUpperRegions = New DBObjectCollection
                        myUpperRegions = Region.CreateFromCurves(myUpperSection)
                        MyRemain(0) = myUpperRegions.Item(0)
                        Aluminium(Measure) = MyRemain(0)
                        Measure = Measure + 1

                    End If
                Next
                For i As Integer = 0 To ents2.Count - 2

                    CenB(0).BooleanOperation(BooleanOperationType.BoolSubtract, Aluminium(i))

                Next
                origin = Point3d.Origin
                xDir = Vector3d.XAxis
                yDir = Vector3d.YAxis
                ' Computes the inner section's centroid, area and centroidal moments the same way
                ' as for the outer section.
                Scentroid2Polyline = CenB(0).AreaProperties(origin, xDir, yDir).Centroid
                InnerArea = CenB(0).Area
                origin = New Point3d(Scentroid2Polyline.Coordinate(0), Scentroid2Polyline.Coordinate(1), 0)
                moments = CenB(0).AreaProperties(origin, xDir, yDir).MomentsOfInertia
                extents = CenB(0).GeometricExtents

                ' The lowest Y of the inner section is kept in SecondminExt.
                SecondminExt = extents.MinPoint.Coordinate(1)

                ThisDrawing.ActiveLayer = mySolidLayer

                sglayer1 = "MEASUREMENT"
                msunits1 = ThisDrawing.GetVariable(sglayer1)
                If msunits1 = "1" Then
                    xpoint(0) = extents.MinPoint.Coordinate(0) - 5
                    xpoint(1) = Scentroid2Polyline.Coordinate(1)
                    xpoint(2) = 0
                    xxpoint(0) = extents.MaxPoint.Coordinate(0) + 5
                    xxpoint(1) = Scentroid2Polyline.Coordinate(1)
                    xxpoint(2) = 0

                    ypoint(0) = Scentroid2Polyline.Coordinate(0)
                    ypoint(1) = extents.MinPoint.Coordinate(1) - 5
                    ypoint(2) = 0
                    yypoint(0) = Scentroid2Polyline.Coordinate(0)
                    yypoint(1) = extents.MaxPoint.Coordinate(1) + 5
                    yypoint(2) = 0

                    CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)

                    IxInner = Format(moments.Coordinate(0), "###0.00")
                    ThisDrawing.ActiveLayer = myFirstLayer
                Else
                    xpoint(0) = extents.MinPoint.Coordinate(0) - 1
                    xpoint(1) = Scentroid2Polyline.Coordinate(1)
                    xpoint(2) = 0
                    xxpoint(0) = extents.MaxPoint.Coordinate(0) + 1
                    xxpoint(1) = Scentroid2Polyline.Coordinate(1)
                    xxpoint(2) = 0

                    ypoint(0) = Scentroid2Polyline.Coordinate(0)
                    ypoint(1) = extents.MinPoint.Coordinate(1) - 1
                    ypoint(2) = 0
                    yypoint(0) = Scentroid2Polyline.Coordinate(0)
                    yypoint(1) = extents.MaxPoint.Coordinate(1) + 1
                    yypoint(2) = 0

                    CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)

                    IxInner = Format(moments.Coordinate(0), "###0.0000")

                    ThisDrawing.ActiveLayer = myFirstLayer

                End If
            End If
            '-----
            acRegionio = ArCen(0)
            ' acRegionio points at the same region object as ArCen(0), so the union reshapes the
            ' outer region in place. OuterArea and IxOuter were read beforehand, so they still
            ' describe the outer part alone.
            acRegionio.BooleanOperation(BooleanOperationType.BoolUnite, CenB(0))
            finalOrigin = Point3d.Origin
            finalX = Vector3d.XAxis
            finalY = Vector3d.YAxis
            ' The centroid of the union, queried at the world origin, gives the combined
            ' neutral-axis height used for D1 and D2.
            finalCentroid = acRegionio.AreaProperties(finalOrigin, finalX, finalY).Centroid
            finalExtents = acRegionio.GeometricExtents

            ' D1 and D2 are the vertical distances from each part's centroid to the combined
            ' centroid, rounded to two decimals in both unit systems.
            D1 = Format(Math.Abs(Scentroid1Polyline.Coordinate(1) - finalCentroid.Coordinate(1)), "###0.00")
            D2 = Format(Math.Abs(Scentroid2Polyline.Coordinate(1) - finalCentroid.Coordinate(1)), "###0.00")

            sglayer1 = "MEASUREMENT"
            msunits1 = ThisDrawing.GetVariable(sglayer1)
            If msunits1 = "1" Then

                ThisDrawing.ActiveLayer = mySolidLayer

                ' The combined centroid line spans the union's extents with a 5-unit overhang.
                xpoint(0) = finalExtents.MinPoint.Coordinate(0) - 5
                xpoint(1) = finalCentroid.Coordinate(1)
                xpoint(2) = 0
                xxpoint(0) = finalExtents.MaxPoint.Coordinate(0) + 5
                xxpoint(1) = finalCentroid.Coordinate(1)
                xxpoint(2) = 0

                CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)

                ' IxL adds the two parts' own moments. IxR adds each part's area times its
                ' distance squared. Worked: IxOuter 50000, IxInner 30000, A1 400 with D1 10, and
                ' A2 300 with D2 15 give IxL 80000 and IxR = 80000 + 40000 + 67500 = 187500 mm4.
                ' These show as 8.00 and 18.75 cm4.
                IxL = Format(IxOuter + IxInner, "###0.00")
                IxR = Format(IxL + OuterArea * D1 * D1 + InnerArea * D2 * D2, "###0.00")
                IxL = Format(IxL / 10000, "###0.00")
                IxR = Format(IxR / 10000, "###0.00")

                ' Both parts are weighed with the aluminium density setting.
                Weight = OuterArea * My.Settings("AluminiumDensity") + InnerArea * My.Settings("AluminiumDensity")

                ' yMax is the larger distance from the combined centroid to the bottom or top of
                ' the union. It is divided by 10 to convert mm to cm, matching IxR in cm4.
                If Math.Abs(finalExtents.MinPoint.Coordinate(1) - finalCentroid.Coordinate(1)) > Math.Abs(finalCentroid.Coordinate(1) - finalExtents.MaxPoint.Coordinate(1)) Then
                    yMax = Math.Abs(finalExtents.MinPoint.Coordinate(1) - finalCentroid.Coordinate(1)) / 10
                Else
                    yMax = Math.Abs(finalCentroid.Coordinate(1) - finalExtents.MaxPoint.Coordinate(1)) / 10
                End If

                On Error GoTo Erriko1
                ThisDrawing.ActiveLayer = myFirstLayer
                MsgBox("Click where to paste the table", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")

                returnPnt1 = ThisDrawing.Utility.GetPoint(, "Click to paste the Table: ")
                MyTable = ThisDrawing.ModelSpace.AddTable(returnPnt1, 11, 2, 5, 40)

                MyTable.SetTextHeight(1, 2)
                MyTable.SetTextHeight(2, 3)
                MyTable.SetTextHeight(4, 2)
                MyTable.RowHeight = 5
                MyTable.MergeCells(10, 10, 0, 1)
                MyTable.SetText(0, 0, "PROFILE DATA")
                MyTable.SetText(1, 0, "IxL")
                MyTable.SetText(2, 0, "IxR")
                MyTable.SetText(3, 0, "IxE(75%)")
                MyTable.SetText(4, 0, "WxE")
                MyTable.SetText(5, 0, "D1")
                MyTable.SetText(6, 0, "D2")
                MyTable.SetText(7, 0, "A1")
                MyTable.SetText(8, 0, "A2")
                MyTable.SetText(9, 0, "Aluminium Weight")
                MyTable.SetText(10, 0, "Created with Selnebex.                www.profilesections.example")
                MyTable.SetText(1, 1, Format(IxL, "###0.00") & " cm4")
                MyTable.SetText(2, 1, Format(IxR, "###0.00") & " cm4")
                ' IxE is 75% of IxR, and WxE divides that by yMax. Worked: IxR 18.75 cm4 and a 25
                ' mm extreme fibre (yMax 2.5) give 14.0625 and 5.625, each shown rounded to two
                ' decimals.
                MyTable.SetText(3, 1, Format(IxR * 0.75, "###0.00") & " cm4")
                MyTable.SetText(4, 1, Format((IxR * 0.75) / yMax, "###0.00") & " cm3")
                MyTable.SetText(5, 1, Format(D1, "###0.00") & " mm")
                MyTable.SetText(6, 1, Format(D2, "###0.00") & " mm")
                MyTable.SetText(7, 1, Format(OuterArea, "###0.00") & " mm2")
                MyTable.SetText(8, 1, Format(InnerArea, "###0.00") & " mm2")
                MyTable.SetText(9, 1, Format(Weight, "###0.00") & " gr")

                '''''''''''''''''' imperial
            Else

                ' The imperial thermo path draws the combined centroid line with a 1-unit
                ' overhang.
                ThisDrawing.ActiveLayer = mySolidLayer

                xpoint(0) = finalExtents.MinPoint.Coordinate(0) - 1
                xpoint(1) = finalCentroid.Coordinate(1)
                xpoint(2) = 0
                xxpoint(0) = finalExtents.MaxPoint.Coordinate(0) + 1
                xxpoint(1) = finalCentroid.Coordinate(1)
                xxpoint(2) = 0

                CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)

                ' Val parses each rounded moment through its text before the sum is rounded to
                ' four decimals. The parallel-axis step that follows stays in inch units with no
                ' unit division.
                IxL = Format(Val(IxOuter) + Val(IxInner), "###0.0000")

                IxR = Format(IxL + OuterArea * D1 * D1 + InnerArea * D2 * D2, "###0.0000")

                On Error GoTo Erriko1
                ThisDrawing.ActiveLayer = myFirstLayer
                MsgBox("Click where to paste the table", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")
                returnPnt2 = ThisDrawing.Utility.GetPoint(, "Click to paste the Table: ")
                ' The imperial thermo table has 8 rows: title, IxL, IxR, D1, D2, A1, A2 and the
                ' merged credit line. It has no 75% or weight rows.
                MyTable1 = ThisDrawing.ModelSpace.AddTable(returnPnt2, 8, 2, 1, 3)
                MyTable1.MergeCells(7, 7, 0, 1)
                MyTable1.SetText(0, 0, "PROFILE DATA")
                MyTable1.SetText(1, 0, "IxL")
                MyTable1.SetText(2, 0, "IxR")
                MyTable1.SetText(3, 0, "D1")
                MyTable1.SetText(4, 0, "D2")
                MyTable1.SetText(5, 0, "A1")
                MyTable1.SetText(6, 0, "A2")
                MyTable1.SetText(7, 0, "Created with Selnebex.                www.profilesections.example")
                MyTable1.SetText(1, 1, IxL & " in4")
                MyTable1.SetText(2, 1, IxR & " in4")
                MyTable1.SetText(3, 1, Format(D1, "###0.00") & " in")
                MyTable1.SetText(4, 1, Format(D2, "###0.00") & " in")
                MyTable1.SetText(5, 1, Format(OuterArea, "###0.00") & " in2")
                MyTable1.SetText(6, 1, Format(InnerArea, "###0.00") & " in2")

            End If

        End If

        ' Thermosimple profile: the user adds parts one at a time, tagging each as aluminium or
        ' polyamide, until choosing Finish. Each part becomes an outline-minus-holes region, and
        ' its net area is summed per material. All parts are then united for the stiffness values.
        If ProfileType = "thermosimple" Then
            Dim acDoc2 As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb2 As Database = acDoc2.Database
            counter = 0
            polyamSum = 0
            aluSum = 0
            Dim regionsio, ReC As DBObjectCollection
            Dim origin As Point3d
            Dim xDir, yDir As Vector3d
            Dim centroid As Point2d
            Dim extents As Extents3d
            Dim moments As Vector2d
            Using acTrans As Transaction = acCurDb2.TransactionManager.StartTransaction()
                'prompt for the section type and add each selected section to the region list.
                'If the section is aluminium add its area to aluSum, if it is polyamide to polyamSum
                Do While True

                    ' A fresh keyword prompt is built on every pass; AllowNone False means a bare
                    ' Enter is not accepted as an answer.
                    Dim myPrompt As New PromptKeywordOptions("")
                    myPrompt.Message = vbLf & "Select section type "
                    myPrompt.Keywords.Add("Aluminium")
                    myPrompt.Keywords.Add("Polyamide")
                    myPrompt.Keywords.Add("Finish")
                    myPrompt.AllowNone = False

                    Dim myResult As PromptResult = acDoc2.Editor.GetKeywords(myPrompt)

                    ' Finish leaves the loop; Aluminium or Polyamide leads on to a selection for
                    ' that part.
                    If myResult.StringResult = "Finish" Then
                        Exit Do
                    End If

                    Dim Res As PromptSelectionResult = acEd.GetSelection()
                    If Res.Status <> PromptStatus.OK Then
                        Exit Sub
                    End If

                    ' MaxArea is reset for every part; otherwise a later, smaller part would never
                    ' reach the stored maximum and would get no outline.
                    MaxArea = 0

                    Dim sset As SelectionSet = Res.Value

                    ' A part is recorded only when the selection holds at least one object.
                    ' Otherwise the loop simply asks for the next section type.
                    If sset.Count > 0 Then
                        Dim ffs As New ObjectIdCollection
                        For Each nris As SelectedObject In sset
                            Dim myObj As DBObject = acTrans.GetObject(nris.ObjectId, OpenMode.ForWrite)
                            If TypeOf myObj Is Circle Then ' (test if entity is circle)
                                Dim acCircle As Circle
                                acCircle = CType(myObj, Circle)
                                If Not acCircle Is Nothing Then 'and if test ok
                                    MaxArea = IIf(MaxArea > acCircle.Area, MaxArea, acCircle.Area)
                                End If 'close test
                            ElseIf TypeOf myObj Is Polyline Then 'else if test ok
                                Dim acPoly As Polyline
                                acPoly = CType(myObj, Polyline)
                                If Not acPoly Is Nothing Then 'and if test ok
                                    MaxArea = IIf(MaxArea > acPoly.Area, MaxArea, acPoly.Area)
                                End If 'close test
                            Else
                                MsgBox("All section must be polylines or circle.")
                                Exit Sub
                            End If 'close test

                        Next

                        Measure = 0
                        Dim myLowerSection, myAluSec, myUpperSection, myUpperRegions As DBObjectCollection

                        For Each nris As SelectedObject In sset
                            Dim myObj As DBObject = acTrans.GetObject(nris.ObjectId, OpenMode.ForWrite)
                            If TypeOf myObj Is Circle Then
                                Dim acCircle As Circle
                                acCircle = CType(myObj, Circle)

                                If acCircle.Area = MaxArea Then
                                    myLowerSection = New DBObjectCollection
                                    myLowerSection.Add(acCircle)
                                    myAluSec = New DBObjectCollection
                                    myAluSec = Region.CreateFromCurves(myLowerSection)
                                    ArCen(0) = myAluSec.Item(0)
                                Else

                                    myUpperSection = New DBObjectCollection
                                    myUpperSection.Add(acCircle)
                                    myUpperRegions = New DBObjectCollection
                                    myUpperRegions = Region.CreateFromCurves(myUpperSection)
                                    Poly(0) = myUpperRegions.Item(0)
                                    MyRegion(Measure) = Poly(0)
                                    Measure = Measure + 1

                                End If
                            Else
                                Dim acPoly As Polyline
                                acPoly = CType(myObj, Polyline)

                                If acPoly.Area = MaxArea Then
                                    myLowerSection = New DBObjectCollection
                                    myLowerSection.Add(acPoly)
                                    myAluSec = New DBObjectCollection
                                    myAluSec = Region.CreateFromCurves(myLowerSection)
                                    ArCen(0) = myAluSec.Item(0)
                                Else

                                    myUpperSection = New DBObjectCollection
                                    myUpperSection.Add(acPoly)
                                    myUpperRegions = New DBObjectCollection
                                    myUpperRegions = Region.CreateFromCurves(myUpperSection)
                                    Poly(0) = myUpperRegions.Item(0)
                                    MyRegion(Measure) = Poly(0)
                                    Measure = Measure + 1

                                End If
                            End If
                        Next

                        ' Subtracts the part's holes from its outline; sset.Count - 1 matches the
                        ' hole count when only one contour has the maximum area.
                        For i As Integer = 0 To sset.Count - 2

                            ArCen(0).BooleanOperation(BooleanOperationType.BoolSubtract, MyRegion(i))

                        Next
                        ' The part's net area, with holes already removed, goes into aluSum or
                        ' polyamSum according to the keyword chosen for this pass.
                        If myResult.StringResult = "Aluminium" Then

                            aluSum = aluSum + ArCen(0).Area

                        ElseIf myResult.StringResult = "Polyamide" Then

                            polyamSum = polyamSum + ArCen(0).Area

                        End If
                        ' Parts are stored in acRegion in selection order. counter is both the
                        ' next index and the number of parts, capped by the 51-slot array.
                        acRegion(counter) = ArCen(0)
                        counter = counter + 1

                    End If
                Loop
                acTrans.Commit()
            End Using

            ' All parts are united into acRegion(0), which acRegionio references. The combined
            ' properties below therefore treat aluminium and polyamide as one material, with no
            ' stiffness weighting.
            acRegionio = acRegion(0)
            For i As Integer = 1 To counter - 1
                acRegionio.BooleanOperation(BooleanOperationType.BoolUnite, acRegion(i))
            Next
            perms = 0
            regionsio = New DBObjectCollection
            ' Exploding the union into its edges and rebuilding a region per closed loop separates
            ' the outer loop from the holes. The longest loop perimeter is reported as the
            ' external perimeter. Worked: loops of 300, 120 and 40 give 300.
            acRegionio.Explode(regionsio)
            ReC = New DBObjectCollection
            ReC = Region.CreateFromCurves(regionsio)

            ' Keeps the longest perimeter seen; perms starts at zero, so the first loop always
            ' replaces it.
            For Each myEnt1 As Entity In ReC
                Dim myReg1 As Region = myEnt1
                If perms < myReg1.Perimeter Then
                    perms = myReg1.Perimeter
                End If
            Next

            '''''''''''''''''''''''The properties of the aluminium region

            origin = Point3d.Origin
            xDir = Vector3d.XAxis
            yDir = Vector3d.YAxis
            ' Centroid of all united parts. The second query, made at that centroid, gives the
            ' combined centroidal Ix and Iy.
            centroid = acRegionio.AreaProperties(origin, xDir, yDir).Centroid
            extents = acRegionio.GeometricExtents
            origin = New Point3d(centroid.Coordinate(0), centroid.Coordinate(1), 0)
            moments = acRegionio.AreaProperties(origin, xDir, yDir).MomentsOfInertia

            ' Ix and Iy are rounded to four decimals here, and both unit branches use them as they
            ' stand.
            Ix = Format(moments.Coordinate(0), "###0.0000")
            Iy = Format(moments.Coordinate(1), "###0.0000")

            sglayer1 = "MEASUREMENT"
            msunits1 = ThisDrawing.GetVariable(sglayer1)
            If msunits1 = "1" Then

                ThisDrawing.ActiveLayer = mySolidLayer

                xpoint(0) = extents.MinPoint.Coordinate(0) - 5
                xpoint(1) = centroid.Coordinate(1)
                xpoint(2) = 0
                xxpoint(0) = extents.MaxPoint.Coordinate(0) + 5
                xxpoint(1) = centroid.Coordinate(1)
                xxpoint(2) = 0

                ypoint(0) = centroid.Coordinate(0)
                ypoint(1) = extents.MinPoint.Coordinate(1) - 5
                ypoint(2) = 0
                yypoint(0) = centroid.Coordinate(0)
                yypoint(1) = extents.MaxPoint.Coordinate(1) + 5
                yypoint(2) = 0

                CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)
                CutLine2 = ThisDrawing.ModelSpace.AddLine(ypoint, yypoint)


                elongx = Format(Math.Abs(extents.MinPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.00")
                ElongXx = Format(Math.Abs(extents.MaxPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.00")
                elongy = Format(Math.Abs(extents.MinPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.00")
                minElong = Format(Math.Abs(extents.MaxPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.00")


                ' Applies the same extreme-fibre rule as the cold branch: Wx uses the larger of
                ' the bottom and top distances, and Wy the larger of the left and right distances.
                If elongy > minElong Then
                    Wx = Format(Ix / elongy, "###0.00")
                Else : Wx = Format(Ix / minElong, "###0.00")
                End If

                If elongx > ElongXx Then
                    Wy = Format(Iy / elongx, "###0.00")
                Else : Wy = Format(Iy / ElongXx, "###0.00")
                End If

                '---
                If Math.Abs(extents.MinPoint.Coordinate(1) - centroid.Coordinate(1)) > Math.Abs(centroid.Coordinate(1) - extents.MaxPoint.Coordinate(1)) Then
                    ' The metric yMax is converted to cm by dividing by 10, while the imperial
                    ' branch below keeps it in drawing units.
                    yMax = Math.Abs(extents.MinPoint.Coordinate(1) - centroid.Coordinate(1)) / 10
                Else
                    yMax = Math.Abs(centroid.Coordinate(1) - extents.MaxPoint.Coordinate(1)) / 10
                End If
                '------
                AluWeight = aluSum * My.Settings("AluminiumDensity")
                PolWeight = polyamSum * My.Settings("PolyamideDensity")

                On Error GoTo Erriko1
                ThisDrawing.ActiveLayer = myFirstLayer
                MsgBox("Click where to paste the table", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")

                returnPnt1 = ThisDrawing.Utility.GetPoint(, "Click to paste the Table: ")
                ' The table has 12 rows: title, ten property rows and the merged credit row 11.
                MyTable = ThisDrawing.ModelSpace.AddTable(returnPnt1, 12, 2, 5, 40)

                MyTable.SetTextHeight(1, 2)
                MyTable.SetTextHeight(2, 3)
                MyTable.SetTextHeight(4, 2)
                MyTable.RowHeight = 5

                MyTable.MergeCells(11, 11, 0, 1)
                MyTable.SetText(0, 0, "PROFILE DATA")
                MyTable.SetText(1, 0, "Ix")
                MyTable.SetText(2, 0, "Iy")
                MyTable.SetText(3, 0, "Wx")
                MyTable.SetText(4, 0, "Wy")
                MyTable.SetText(5, 0, "Weight")
                MyTable.SetText(6, 0, "External perimeter")
                MyTable.SetText(7, 0, "ex1")
                MyTable.SetText(8, 0, "ex2")
                MyTable.SetText(9, 0, "ey1")
                MyTable.SetText(10, 0, "ey2")
                MyTable.SetText(11, 0, "Created with Selnebex.                www.profilesections.example")

                MyTable.SetText(1, 1, Format(Ix / 10000, "###0.00") & " cm4")
                MyTable.SetText(2, 1, Format(Iy / 10000, "###0.00") & " cm4")
                MyTable.SetText(3, 1, Format(Wx / 1000, "###0.00") & " cm3")
                MyTable.SetText(4, 1, Format(Wy / 1000, "###0.00") & " cm3")
                MyTable.SetText(5, 1, Format(AluWeight + PolWeight, "###0.00") & " gr/m")
                MyTable.SetText(6, 1, Format(perms, "###0.00") & " mm")
                MyTable.SetText(7, 1, Format(elongx, "###0.00") & " mm")
                MyTable.SetText(8, 1, Format(ElongXx, "###0.00") & " mm")
                MyTable.SetText(9, 1, Format(elongy, "###0.00") & " mm")
                MyTable.SetText(10, 1, Format(minElong, "###0.00") & " mm")

            Else
                ThisDrawing.ActiveLayer = mySolidLayer

                xpoint(0) = extents.MinPoint.Coordinate(0) - 1
                xpoint(1) = centroid.Coordinate(1)
                xpoint(2) = 0
                xxpoint(0) = extents.MaxPoint.Coordinate(0) + 1
                xxpoint(1) = centroid.Coordinate(1)
                xxpoint(2) = 0

                ypoint(0) = centroid.Coordinate(0)
                ypoint(1) = extents.MinPoint.Coordinate(1) - 1
                ypoint(2) = 0
                yypoint(0) = centroid.Coordinate(0)
                yypoint(1) = extents.MaxPoint.Coordinate(1) + 1
                yypoint(2) = 0

                CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)
                CutLine2 = ThisDrawing.ModelSpace.AddLine(ypoint, yypoint)

                elongx = Format(Math.Abs(extents.MinPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.0000")
                ElongXx = Format(Math.Abs(extents.MaxPoint.Coordinate(0) - centroid.Coordinate(0)), "###0.0000")
                elongy = Format(Math.Abs(extents.MinPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.0000")
                minElong = Format(Math.Abs(extents.MaxPoint.Coordinate(1) - centroid.Coordinate(1)), "###0.0000")

                If elongy > minElong Then
                    Wx = Format(Ix / elongy, "###0.0000")
                Else : Wx = Format(Ix / minElong, "###0.0000")
                End If

                If elongx > ElongXx Then
                    Wy = Format(Iy / elongx, "###0.0000")
                Else : Wy = Format(Iy / ElongXx, "###0.0000")
                End If
                '---
                If Math.Abs(extents.MinPoint.Coordinate(1) - centroid.Coordinate(1)) > Math.Abs(centroid.Coordinate(1) - extents.MaxPoint.Coordinate(1)) Then
                    yMax = Math.Abs(extents.MinPoint.Coordinate(1) - centroid.Coordinate(1))
                Else
                    yMax = Math.Abs(centroid.Coordinate(1) - extents.MaxPoint.Coordinate(1))
                End If
                '------
                AluWeight = aluSum * My.Settings("AluminiumDensityImp")
                PolWeight = polyamSum * My.Settings("PolyamideDensityImp")

                On Error GoTo Erriko1
                ThisDrawing.ActiveLayer = myFirstLayer
                MsgBox("Click where to paste the table", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")
                returnPnt2 = ThisDrawing.Utility.GetPoint(, "Click to paste the Table: ")
                ' The imperial thermosimple table has 13 rows, adding an Area row taken from the
                ' united region.
                MyTable1 = ThisDrawing.ModelSpace.AddTable(returnPnt2, 13, 2, 1, 3)
                MyTable1.MergeCells(12, 12, 0, 1)
                MyTable1.SetText(0, 0, "PROFILE DATA")
                MyTable1.SetText(1, 0, "Ix")
                MyTable1.SetText(2, 0, "Iy")
                MyTable1.SetText(3, 0, "Wx")
                MyTable1.SetText(4, 0, "Wy")
                MyTable1.SetText(5, 0, "Area")
                MyTable1.SetText(6, 0, "Weight")
                MyTable1.SetText(7, 0, "External perimeter")
                MyTable1.SetText(8, 0, "ex1")
                MyTable1.SetText(9, 0, "ex2")
                MyTable1.SetText(10, 0, "ey1")
                MyTable1.SetText(11, 0, "ey2")
                MyTable1.SetText(12, 0, "Created with Selnebex.                www.profilesections.example")
                MyTable1.SetText(1, 1, Ix & " in4")
                MyTable1.SetText(2, 1, Iy & " in4")
                MyTable1.SetText(3, 1, Wx & " in3")
                MyTable1.SetText(4, 1, Wy & " in3")
                MyTable1.SetText(5, 1, Format(acRegionio.Area, "###0.0000") & " in2")
                MyTable1.SetText(6, 1, Format(AluWeight + PolWeight, "###0.0000") & " lb/in")
                MyTable1.SetText(7, 1, Format(perms, "###0.0000") & " in")
                MyTable1.SetText(8, 1, Format(elongx, "###0.0000") & " in")
                MyTable1.SetText(9, 1, Format(ElongXx, "###0.0000") & " in")
                MyTable1.SetText(10, 1, Format(elongy, "###0.0000") & " in")
                MyTable1.SetText(11, 1, Format(minElong, "###0.0000") & " in")

            End If
        End If

        ' Complex profile: parts are tagged Profile, Aluminium-Reinforcement or
        ' Steel-Reinforcement and united as in the thermosimple case. Steel parts are first
        ' widened with shifted copies, and only Ix is reported.
        If ProfileType = "complex" Then
            Dim acDoc3 As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb3 As Database = acDoc3.Database
            Using acTrans As Transaction = acCurDb3.TransactionManager.StartTransaction()
                Dim origin As Point3d
                Dim xDir, yDir As Vector3d
                Dim centroid As Point2d
                Dim extents As Extents3d
                Dim moments As Vector2d

                Do While True
                    Dim myPrompt As New PromptKeywordOptions("")
                    myPrompt.Message = vbLf & "Select section type "
                    myPrompt.Keywords.Add("Profile")
                    myPrompt.Keywords.Add("Aluminium-Reinforcement")
                    myPrompt.Keywords.Add("Steel-Reinforcement")
                    myPrompt.Keywords.Add("Finish")
                    myPrompt.AllowNone = False

                    Dim myResult As PromptResult = acDoc3.Editor.GetKeywords(myPrompt)

                    If myResult.StringResult = "Finish" Then
                        Exit Do
                    End If

                    Dim Res As PromptSelectionResult = acEd.GetSelection()
                    If Res.Status <> PromptStatus.OK Then
                        Exit Sub
                    End If

                    ' MaxArea is reset for each part so that every part finds its own outline
                    ' contour.
                    MaxArea = 0

                    Dim sset As SelectionSet = Res.Value

                    If sset.Count > 0 Then
                        Dim ffs As New ObjectIdCollection
                        For Each nris As SelectedObject In sset
                            ' Uses the same two-pass circle-or-polyline handling as the
                            ' thermosimple loop; anything else ends the command after a message.
                            Dim myObj As DBObject = acTrans.GetObject(nris.ObjectId, OpenMode.ForWrite)
                            If TypeOf myObj Is Circle Then ' (test if entity is circle)
                                Dim acCircle As Circle
                                acCircle = CType(myObj, Circle)
                                If Not acCircle Is Nothing Then 'and if test ok
                                    MaxArea = IIf(MaxArea > acCircle.Area, MaxArea, acCircle.Area)
                                End If 'close test
                            ElseIf TypeOf myObj Is Polyline Then 'else if test ok
                                Dim acPoly As Polyline
                                acPoly = CType(myObj, Polyline)
                                If Not acPoly Is Nothing Then 'and if test ok
                                    MaxArea = IIf(MaxArea > acPoly.Area, MaxArea, acPoly.Area)
                                End If 'close test
                            Else
                                MsgBox("All section must be polylines or circle.")
                                Exit Sub
                            End If 'close test

                        Next

                        Measure = 0
                        Dim myLowerSection, myAluSec, myUpperSection, myUpperRegions As DBObjectCollection

                        For Each nris As SelectedObject In sset
                            Dim myObj As DBObject = acTrans.GetObject(nris.ObjectId, OpenMode.ForWrite)
                            If TypeOf myObj Is Circle Then
                                Dim acCircle As Circle
                                acCircle = CType(myObj, Circle)

                                If acCircle.Area = MaxArea Then
                                    myLowerSection = New DBObjectCollection
                                    myLowerSection.Add(acCircle)
                                    myAluSec = New DBObjectCollection
                                    myAluSec = Region.CreateFromCurves(myLowerSection)
                                    ArCen(0) = myAluSec.Item(0)
                                Else

                                    myUpperSection = New DBObjectCollection
                                    myUpperSection.Add(acCircle)
                                    myUpperRegions = New DBObjectCollection
                                    myUpperRegions = Region.CreateFromCurves(myUpperSection)
                                    Poly(0) = myUpperRegions.Item(0)
                                    MyRegion(Measure) = Poly(0)
                                    Measure = Measure + 1

                                End If
                            Else
                                Dim acPoly As Polyline
                                acPoly = CType(myObj, Polyline)

                                If acPoly.Area = MaxArea Then
                                    myLowerSection = New DBObjectCollection
                                    myLowerSection.Add(acPoly)
                                    myAluSec = New DBObjectCollection
                                    myAluSec = Region.CreateFromCurves(myLowerSection)
                                    ArCen(0) = myAluSec.Item(0)
                                Else

                                    myUpperSection = New DBObjectCollection
                                    myUpperSection.Add(acPoly)
                                    myUpperRegions = New DBObjectCollection
                                    myUpperRegions = Region.CreateFromCurves(myUpperSection)
                                    Poly(0) = myUpperRegions.Item(0)
                                    MyRegion(Measure) = Poly(0)
                                    Measure = Measure + 1

                                End If
                            End If
                        Next

                        ' Subtracts the part's holes from its outline before any steel copies are
                        ' made, so the copies carry the holes too.
                        For i As Integer = 0 To sset.Count - 2

                            ArCen(0).BooleanOperation(BooleanOperationType.BoolSubtract, MyRegion(i))

                        Next
                        ' A steel part is cloned, the copies are moved 500 units right and 500
                        ' units left, and both are united with it. Because the shift is purely
                        ' horizontal, each copy has the same vertical distribution. For a part
                        ' narrower than 500, the union therefore holds three disjoint copies, and
                        ' the part counts three times in area and in Ix about the horizontal
                        ' centroidal axis.
                        If myResult.StringResult = "Steel-Reinforcement" Then

                            ShiftedRight(0) = ArCen(0).Clone()
                            ShiftedRight(0).TransformBy(Matrix3d.Displacement(ZeroCentr))
                            ShiftedLeft(0) = ArCen(0).Clone()
                            ShiftedLeft(0).TransformBy(Matrix3d.Displacement(CentrBelow))
                            ArCen(0).BooleanOperation(BooleanOperationType.BoolUnite, ShiftedRight(0))
                            ArCen(0).BooleanOperation(BooleanOperationType.BoolUnite, ShiftedLeft(0))

                        End If
                        acRegion(counter) = ArCen(0)
                        counter = counter + 1
                    End If
                Loop

                ' Every stored part is united into acRegion(0). The two aluminium keywords get no
                ' special handling, so Profile and Aluminium-Reinforcement parts are treated
                ' alike.
                acRegionio = acRegion(0)
                For i As Integer = 1 To counter - 1

                    acRegionio.BooleanOperation(BooleanOperationType.BoolUnite, acRegion(i))
                Next

                '''''''''''''''''''''''The properties of the aluminium region

                origin = Point3d.Origin
                xDir = Vector3d.XAxis
                yDir = Vector3d.YAxis
                ' Centroid of the united parts, including any steel copies; the second query at
                ' that point gives the centroidal moments.
                centroid = acRegionio.AreaProperties(origin, xDir, yDir).Centroid
                extents = acRegionio.GeometricExtents
                origin = New Point3d(centroid.Coordinate(0), centroid.Coordinate(1), 0)
                moments = acRegionio.AreaProperties(origin, xDir, yDir).MomentsOfInertia

                sglayer1 = "MEASUREMENT"
                msunits1 = ThisDrawing.GetVariable(sglayer1)
                ThisDrawing.ActiveLayer = mySolidLayer
                If msunits1 = "1" Then

                    ' The vertical axis line spans the extents, but the horizontal one spans only
                    ' 50 units (1 in imperial) on each side of the centroid. The extents here also
                    ' take in any steel copies 500 units away.
                    ypoint(0) = centroid.Coordinate(0)
                    ypoint(1) = extents.MinPoint.Coordinate(1) - 5
                    ypoint(2) = 0
                    yypoint(0) = centroid.Coordinate(0)
                    yypoint(1) = extents.MaxPoint.Coordinate(1) + 5
                    yypoint(2) = 0


                    xpoint(0) = centroid.Coordinate(0) - 50
                    xpoint(1) = centroid.Coordinate(1)
                    xpoint(2) = 0
                    xxpoint(0) = centroid.Coordinate(0) + 50
                    xxpoint(1) = centroid.Coordinate(1)
                    xxpoint(2) = 0

                    CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)
                    CutLine2 = ThisDrawing.ModelSpace.AddLine(ypoint, yypoint)

                    ' Ix and Iy of the combined section about its centroidal axes, rounded; only
                    ' Ix reaches the table.
                    Ix = Format(moments.Coordinate(0), "###0.00")
                    Iy = Format(moments.Coordinate(1), "###0.00")
                    ThisDrawing.ActiveLayer = myFirstLayer

                    MsgBox("Click where to paste the table", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")
                    returnPnt1 = ThisDrawing.Utility.GetPoint(, "Click to paste the Table: ")
                    ' Three-row table holding the title, Ix and the merged credit row, with column
                    ' width 35.
                    MyTable = ThisDrawing.ModelSpace.AddTable(returnPnt1, 3, 2, 5, 35)

                    MyTable.SetTextHeight(1, 2)
                    MyTable.SetTextHeight(2, 3)
                    MyTable.SetTextHeight(4, 2)
                    MyTable.RowHeight = 5

                    MyTable.MergeCells(2, 2, 0, 1)
                    MyTable.SetText(0, 0, "PROFILE DATA")
                    MyTable.SetText(1, 0, "Ix")
                    MyTable.SetText(2, 0, "Created with Selnebex.                www.profilesections.example")
                    MyTable.SetText(1, 1, Format(Ix / 10000, "###0.00") & " cm4")

                Else
                    ypoint(0) = centroid.Coordinate(0)
                    ypoint(1) = extents.MinPoint.Coordinate(1) - 1
                    ypoint(2) = 0
                    yypoint(0) = centroid.Coordinate(0)
                    yypoint(1) = extents.MaxPoint.Coordinate(1) + 1
                    yypoint(2) = 0


                    xpoint(0) = centroid.Coordinate(0) - 1
                    xpoint(1) = centroid.Coordinate(1)
                    xpoint(2) = 0
                    xxpoint(0) = centroid.Coordinate(0) + 1
                    xxpoint(1) = centroid.Coordinate(1)
                    xxpoint(2) = 0

                    CutLine1 = ThisDrawing.ModelSpace.AddLine(xpoint, xxpoint)
                    CutLine2 = ThisDrawing.ModelSpace.AddLine(ypoint, yypoint)


                    Ix = Format(moments.Coordinate(0), "###0.0000")
                    Iy = Format(moments.Coordinate(1), "###0.0000")

                    ThisDrawing.ActiveLayer = myFirstLayer

                    MsgBox("Click where to paste the table", MsgBoxStyle.Information, "Selnebex by www.profilesections.example")
                    returnPnt2 = ThisDrawing.Utility.GetPoint(, "Click to paste the Table: ")
                    MyTable1 = ThisDrawing.ModelSpace.AddTable(returnPnt2, 3, 2, 0.5, 3)

                    MyTable1.MergeCells(2, 2, 0, 1)
                    MyTable1.SetText(0, 0, "PROFILE DATA")
                    MyTable1.SetText(1, 0, "Ix")
                    MyTable1.SetText(2, 0, "Created with Selnebex.                www.profilesections.example")

                    MyTable1.SetText(1, 1, Ix & " in4")

                End If
                ' Commits only after the table is written; the regions used are in memory and not
                ' part of the database.
                acTrans.Commit()
            End Using
        End If

        ' A normal run jumps past both error handlers.
        GoTo Torra

' Reached for runtime errors raised before the error target switches to Erriko1. It reports the
' failure and restores the original layer, leaving any axis lines already drawn in place.
Erriko:

        MsgBox("An unexpected error has occurred.Please re-run the command.", MsgBoxStyle.Critical, "Selnebex by www.profilesections.example")
        ThisDrawing.ActiveLayer = myFirstLayer
        Exit Sub
' Reached for errors from the table stage onwards, including a cancelled insertion-point prompt;
' it behaves like Erriko.
Erriko1:


        MsgBox("An unexpected error has occurred.Please re-run the command.", MsgBoxStyle.Critical, "Selnebex by www.profilesections.example")
        ThisDrawing.ActiveLayer = myFirstLayer
        Exit Sub


Torra:

    End Sub

    ''' <summary>
    ''' Builds the registry path of the current AutoCAD release under the current user. The CurVer
    ''' value under the AutoCAD key names the release subkey, and the CurVer value inside that
    ''' subkey names the product subkey. Worked: values A and then B give
    ''' Software\Autodesk\AutoCAD\A\B.
    ''' </summary>
    Private Function GetAcadCurVerKey() As String
        ' Create start key of AutoCAD current version
        Dim CompanyKey As RegistryKey = Registry.CurrentUser
        Dim sKey As String = "Software\Autodesk\AutoCAD\"

        Using AcadKey As RegistryKey = CompanyKey.OpenSubKey(sKey)
            ' Open AutoCAD ProductKey
            sKey = CStr(sKey + AcadKey.GetValue("CurVer"))

            Using CurVerKey As RegistryKey = CompanyKey.OpenSubKey(sKey)
                ' Open AutoCAD current version
                Return CStr(sKey + "\" & CurVerKey.GetValue("CurVer"))
                ' Get full CurVer key
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Opens the path from GetAcadCurVerKey under the local machine hive and returns its
    ''' AcadLocation value as a string.
    ''' </summary>
    Private Function GetAcadLocation() As String
        ' Get the LocalMachine
        Dim CompanyKey As RegistryKey = Registry.LocalMachine
        Dim sKey As String = GetAcadCurVerKey()

        Using citaKey As RegistryKey = CompanyKey.OpenSubKey(sKey)
            Return DirectCast(citaKey.GetValue("AcadLocation"), String)
            ' Return AutoCAD location
        End Using
    End Function


    ''' <summary>
    ''' Prompts for one entity with the prompt and reject texts shown, disallows an empty reply and
    ''' accepts objects on locked layers. It returns the raw result, so the caller must check Status
    ''' before using ObjectId.
    ''' </summary>
    Shared Function GetEntity() As PromptEntityResult
        Dim myPromptEntityResult As PromptEntityResult = Nothing
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acEd As Editor = acDoc.Editor
        Dim myPromptEntityOptions As PromptEntityOptions = New PromptEntityOptions(System.Environment.NewLine & "Επιλέξτε εξωτερική polyline")

        With myPromptEntityOptions
            .SetRejectMessage(System.Environment.NewLine & "Δεν είναι σωστή επιλογή")

            .AllowNone = False

            .AllowObjectOnLockedLayer = True

        End With

        myPromptEntityResult = acEd.GetEntity(myPromptEntityOptions)
        Return myPromptEntityResult

    End Function 'GetEntity


    ''' <summary>
    ''' Returns, boxed as Object, the length of the longest curve the region converts into.
    ''' Polylines are measured by Length and other curves as circles by Circumference; a Nothing
    ''' region gives 0.
    ''' </summary>
    Shared Function RegionToPolyline(ByVal MyRegion1 As Region) As Object
        Dim acDoc As Document
        Dim acCurDb As Database
        Dim acEd As Editor
        Dim y As Double
        Dim colPolyline As DBObjectCollection

        acDoc = Application.DocumentManager.MdiActiveDocument
        acCurDb = acDoc.Database
        acEd = acDoc.Editor

        ' Return the length of the longest polyline of the region
        If Not (MyRegion1 Is Nothing) Then
            colPolyline = PolylineFromRegion(MyRegion1)
            For Each obj As Entity In colPolyline
                Dim pline As Polyline = TryCast(obj, Polyline)
                ' PolylineFromRegion returns new polylines plus any closed curves the explode
                ' produced. Anything that is not a polyline is cast as a circle here.
                Dim length As Double = If(pline Is Nothing, DirectCast(obj, Circle).Circumference, pline.Length)
                If y < length Then
                    y = length
                End If
            Next
        End If

        Return y

    End Function 'RegionToPolyline

    ''' <summary>
    ''' Rebuilds a region's boundary as curves. Closed exploded curves are kept as they are, and
    ''' open ones are chained end to end into lightweight polylines on the region's plane. Nested
    ''' regions are converted by recursion.
    ''' </summary>
    Private Shared Function PolylineFromRegion(ByVal reg As Region) As DBObjectCollection
        Dim rCol As New DBObjectCollection
        Dim eCol As New DBObjectCollection
        ' Explode yields the region's edge curves. Non-curve results, such as nested regions, are
        ' counted as invalid and handled recursively below.
        reg.Explode(eCol)
        ' Defines a plane through the world origin with the region's normal. Convert2d projects
        ' vertices onto it, and PlaneToWorld maps the finished polyline back.
        Dim regPlane As New Plane(New Point3d(0, 0, 0), reg.Normal)
        Using regPlane
            Dim bDone As Boolean = False
            Do While Not bDone AndAlso eCol.Count > 0
                Dim numOpen As Integer = 0
                Dim numInvalid As Integer = 0
                Dim idxStart As Integer = -1
                ' The loop bound is evaluated once, so the Exit For guard stops the scan after
                ' removals have shrunk the collection.
                For icurve As Integer = 0 To eCol.Count - 1
                    If icurve >= eCol.Count Then Exit For
                    ' Check for valid (open or closed) curves
                    Dim cv As Curve = TryCast(eCol(icurve), Curve)
                    If cv Is Nothing Then
                        numInvalid += 1
                        Continue For
                    End If
                    If cv.Closed Then
                        ' Store the closed curve in our result collection
                        rCol.Add(CType(cv, DBObject))
                        ' Shrink our remaining curve set
                        eCol.Remove(CType(cv, DBObject))
                        ' Stepping back one index makes the loop re-examine the slot that the next
                        ' curve slid into after the removal.
                        icurve -= 1
                    Else
                        ' It's open: increment the counter and
                        ' record it if it's our first
                        numOpen += 1
                        If idxStart = -1 Then
                            idxStart = icurve
                        End If
                    End If
                Next
                ' The first open curve seeds a new polyline. Its start vertex gets the curve's
                ' bulge, and its end vertex gets a zero bulge that a following arc may overwrite.
                If idxStart >= 0 Then
                    Dim crv As Curve = DirectCast(eCol(idxStart), Curve)
                    Dim pl As New Polyline()
                    pl.SetPropertiesFrom(reg)
                    ' We'll project the OCS points onto the region's plane
                    ' (using ECS->OCS would not necessarily give points
                    ' on the region's plane)
                    Dim p0 As Point2d = crv.StartPoint.Convert2d(regPlane)
                    ' The seed curve is walked from start to end, so its bulge keeps the arc's own
                    ' direction.
                    Dim b As Double = BulgeFromCurve(crv, False)
                    ' Vertices are always appended at index NumberOfVertices, which is the end of
                    ' the polyline.
                    pl.AddVertexAt(pl.NumberOfVertices, _
                                    p0, b, 0, 0)
                    ' In case the final segment is curved, we can initially
                    ' set the ending bulge to 0
                    pl.AddVertexAt(pl.NumberOfVertices, crv.EndPoint.Convert2d(regPlane), 0, 0, 0)
                    eCol.Remove(CType(crv, DBObject))
                    Dim ptQuery As Point3d = crv.EndPoint
                    ' The seed curve came from the explode and is not in the database, so it is
                    ' disposed once its points have been copied.
                    crv.Dispose()
                    ' Starting cCount one above the count forces the first pass. The chain stops
                    ' when a pass finds no curve touching ptQuery or when only non-curve items
                    ' remain.
                    Dim cCount As Integer = eCol.Count + 1
                    Do While eCol.Count > numInvalid AndAlso eCol.Count < cCount
                        cCount = eCol.Count
                        For Each obj As DBObject In eCol
                            Dim crv2 As Curve = TryCast(obj, Curve)
                            If Not crv2 Is Nothing Then
                                ' A curve joins the chain when either of its ends meets the
                                ' current end point. When it is met at its end, it is walked
                                ' backwards and its bulge is negated.
                                If crv2.StartPoint = ptQuery OrElse crv2.EndPoint = ptQuery Then
                                    ' Get the bulge for this section
                                    Dim b2 As Double = BulgeFromCurve(crv2, (crv2.EndPoint = ptQuery))

                                    ' Set the bulge appropriately
                                    If b2 <> 0.0 Then
                                        ' The bulge belongs to the last vertex, which is where
                                        ' this segment starts.
                                        pl.SetBulgeAt(pl.NumberOfVertices - 1, b2)
                                    End If
                                    If crv2.StartPoint = ptQuery Then
                                        ptQuery = crv2.EndPoint
                                    Else
                                        ptQuery = crv2.StartPoint
                                    End If

                                    ' Project the point to 2D using the plane
                                    ' and add it
                                    pl.AddVertexAt(pl.NumberOfVertices, _
                                                     ptQuery.Convert2d(regPlane) _
                                                     , 0, 0, 0)

                                    ' Remove the curve from the list and
                                    ' dispose of it
                                    eCol.Remove(CType(crv2, DBObject))
                                    crv2.Dispose()
                                    ' The collection has just been modified, so the enumeration
                                    ' must end here; the outer Do loop starts a fresh scan from
                                    ' the new end point.
                                    Exit For
                                End If
                            End If
                        Next
                    Loop
                    ' Transform the polyline from the region's plane to world coordinates

                    pl.TransformBy(Matrix3d.PlaneToWorld(regPlane))
                    rCol.Add(CType(pl, DBObject))
                    ' The polyline is complete, and the whole search ends once only non-curve
                    ' items are left.
                    If eCol.Count = numInvalid Then
                        bDone = True
                    End If
                End If

                ' Non-curve items that are regions are converted by a recursive call, and their
                ' results are added; other items stay in eCol.
                If numInvalid > 0 AndAlso eCol.Count > 0 Then
                    For Each obj As DBObject In eCol
                        Dim reg2 As Region = TryCast(obj, Region)
                        If Not reg2 Is Nothing Then
                            ' Recursively call our function on this Region
                            Dim newEnts As DBObjectCollection = PolylineFromRegion(reg2)
                            For Each ent As DBObject In newEnts
                                rCol.Add(ent)
                            Next

                            ' Remove the Region from the list and
                            ' dispose of it
                            eCol.Remove(CType(reg2, DBObject))
                            ' The nested region is disposed after its curves have been collected,
                            ' since it came from the explode.
                            reg2.Dispose()
                        End If
                    Next
                End If

                ' The search also ends when every curve has been consumed.
                If eCol.Count = 0 Then
                    bDone = True
                End If
            Loop
        End Using
        ' The result holds closed curves and new polylines, none of which is added to the
        ' database.
        Return rCol
    End Function

    ''' <summary>
    ''' Returns the bulge of an arc segment, which is the tangent of a quarter of the included
    ''' angle, negated when clockwise is True. Lines and other curves give 0, meaning a straight
    ''' segment.
    ''' </summary>
    Private Shared Function BulgeFromCurve(ByVal cv As Curve, _
                                    ByVal clockwise As Boolean) As Double
        Dim b As Double = 0.0
        Dim arc As Arc = TryCast(cv, Arc)
        If Not arc Is Nothing Then
            ' Here we have to deal with bulges going outside
            ' 0 - 90 degree zone...

            Dim startAng As Double
            ' 8 * Atan(1) is 2π. When the start angle exceeds the end angle, the arc crosses angle
            ' 0, so a full turn is subtracted. Worked: start 3π/2 and end π/2 give startAng -π/2,
            ' an included angle of π and a bulge of tan(π/4) = 1, which is a semicircle.
            If arc.StartAngle > arc.EndAngle Then
                startAng = arc.StartAngle - 8 * Math.Atan(1)
            Else
                startAng = arc.StartAngle
            End If
            b = Math.Tan((arc.EndAngle - startAng) / 4.0)
            If clockwise Then
                b = -b
            End If
        End If
        Return b
    End Function 'BulgeFromCurve

End Class
