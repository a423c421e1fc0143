' Runs the plug-in's command as the CAD program does, on a drawing written by the test: the editor's
' answers come from standard input, and a timer answers each dialog that opens.
Friend Module Drawing
    Public Function Rect(x0 As Double, y0 As Double, x1 As Double, y1 As Double) As String
        Return Poly({x0, y0, x1, y0, x1, y1, x0, y1})
    End Function

    Public Function Poly(xy As Double()) As String
        Dim s As String = "0|LWPOLYLINE|70|1"
        For i As Integer = 0 To xy.Length - 1 Step 2
            s &= "|10|" & Str(xy(i)) & "|20|" & Str(xy(i + 1))
        Next
        Return s
    End Function

    Public Function Circ(cx As Double, cy As Double, r As Double) As String
        Return "0|CIRCLE|10|" & Str(cx) & "|20|" & Str(cy) & "|40|" & Str(r)
    End Function

    Public Function Seg(x0 As Double, y0 As Double, x1 As Double, y1 As Double) As String
        Return "0|LINE|10|" & Str(x0) & "|20|" & Str(y0) & "|11|" & Str(x1) & "|21|" & Str(y1)
    End Function

    ''' <summary>Writes an ASCII DXF drawing and opens it as the active document.</summary>
    Public Function Open(measurement As Integer, lunits As Integer, ParamArray entities As String()) As Document
        Dim path As String = IO.Path.GetTempFileName()
        Dim text As String = "0|SECTION|2|HEADER|9|$LUNITS|70|" & lunits & "|9|$MEASUREMENT|70|" & measurement & "|0|ENDSEC|0|SECTION|2|ENTITIES|" &
            String.Concat(entities.Select(Function(e) e & "|")) & "0|ENDSEC|0|EOF"
        IO.File.WriteAllLines(path, text.Split("|"c).Select(Function(s) s.Trim()))
        Return Core.Application.DocumentManager.Open(path)
    End Function

    Public ReadOnly Property Settings As Global.mytest_ix1.My.MySettings
        Get
            Return Global.mytest_ix1.My.MySettings.Default
        End Get
    End Property
End Module

Friend Class CommandRun
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Dialogs As New List(Of String)
    Public ReadOnly Drawing As Autodesk.AutoCAD.Interop.AcadDocument
    Private ReadOnly script As Queue(Of String)
    Private pending As Boolean
    Private ReadOnly opened As New HashSet(Of Windows.Forms.Form)

    ''' <summary>
    ''' Runs the command with the typed lines of input; each FormReg or Form1 that opens gets the next step of the
    ''' dialog script ("Name=text" fills a box, a radio button is checked, a button clicked, steps joined by "+"),
    ''' and is closed when the script has run out. Each message box is recorded and closed.
    ''' </summary>
    Public Sub New(doc As Document, input As String, ParamArray dialogScript As String())
        script = New Queue(Of String)(dialogScript)
        Dim console As IO.TextWriter = System.Console.Out
        System.Console.SetIn(New IO.StringReader(input))
        System.Console.SetOut(New IO.StringWriter())
        Using timer As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler timer.Tick, AddressOf Answer
            timer.Start()
            Try
                Call New SectionTableMacro().test()
            Finally
                System.Console.SetOut(console)
            End Try
        End Using
        Drawing = DocumentExtension.GetAcadDocument(doc)
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        Dim forms As Windows.Forms.FormCollection = Windows.Forms.Application.OpenForms
        If forms.Count = 0 OrElse Not forms(forms.Count - 1).Visible Then Return
        Dim top As Windows.Forms.Form = forms(forms.Count - 1)
        Dim text As Reflection.FieldInfo = top.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If text IsNot Nothing Then
            Messages.Add(CStr(text.GetValue(top)))
            top.Close()
            Return
        End If
        If pending Then Return
        If opened.Add(top) Then Dialogs.Add(top.Name)
        If script.Count = 0 Then
            top.Close()
            Return
        End If
        ' The steps run after this tick, so that the timer goes on answering the dialogs they open.
        Dim steps As String() = script.Dequeue().Split("+"c)
        pending = True
        top.BeginInvoke(New Action(Sub() Perform(top, steps)))
    End Sub

    Private Sub Perform(top As Windows.Forms.Form, steps As String())
        pending = False
        For Each stepText As String In steps
            Dim parts As String() = stepText.Split("="c)
            Dim control As Windows.Forms.Control = top.Controls.Find(parts(0), True)(0)
            If parts.Length > 1 Then
                control.Text = parts(1)
            ElseIf TypeOf control Is Windows.Forms.RadioButton Then
                CType(control, Windows.Forms.RadioButton).Checked = True
            Else
                CType(control, Windows.Forms.Button).PerformClick()
            End If
        Next
    End Sub

    Public ReadOnly Property Items As List(Of AcadEntity)
        Get
            Return Enumerable.Range(0, Drawing.ModelSpace.Count).Select(Function(i) Drawing.ModelSpace(i)).ToList()
        End Get
    End Property

    Public ReadOnly Property Table As AcadTable
        Get
            Return Items.OfType(Of AcadTable).SingleOrDefault()
        End Get
    End Property

    ''' <summary>The value that the table gives for a name in its first column.</summary>
    Public Function Value(name As String) As String
        For row As Integer = 0 To Table.Rows - 1
            If Table.GetText(row, 0) = name Then Return Table.GetText(row, 1)
        Next
        Return Nothing
    End Function

    ''' <summary>The lines drawn, as "layer: x0,y0 x1,y1".</summary>
    Public ReadOnly Property Lines As List(Of String)
        Get
            Return Items.OfType(Of AcadLine).Select(Function(l) l.Layer & ": " & Pt(l.StartPoint) & " " & Pt(l.EndPoint)).ToList()
        End Get
    End Property

    Private Shared Function Pt(p As Object) As String
        Dim c As Double() = CType(p, Double())
        Return Math.Round(c(0), 4).ToString(Globalization.CultureInfo.InvariantCulture) & "," & Math.Round(c(1), 4).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
