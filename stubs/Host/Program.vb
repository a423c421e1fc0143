' Stand-in for the CAD program itself: "acad.exe <plug-in.dll> <drawing.dxf>" opens the drawing, loads
' the plug-in as NETLOAD does, lists the commands that its CommandMethod attributes name, and runs the
' command typed at each "Command:" prompt, printing what it added to model space. An empty line or the
' end of input ends it.
Module Program
    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length <> 2 Then
            Console.WriteLine("usage: acad.exe <plug-in.dll> <drawing.dxf>")
            Return 2
        End If
        Dim doc As Document = Core.Application.DocumentManager.Open(args(1))
        Dim commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        For Each t As Type In Assembly.LoadFrom(IO.Path.GetFullPath(args(0))).GetExportedTypes()
            For Each m As MethodInfo In t.GetMethods()
                Dim cmd As CommandMethodAttribute = m.GetCustomAttribute(Of CommandMethodAttribute)()
                If cmd IsNot Nothing Then commands(cmd.GlobalName) = m
            Next
        Next
        Console.WriteLine("Commands: " & String.Join(", ", commands.Keys))
        Dim modelSpace As AcadModelSpace = DocumentExtension.GetAcadDocument(doc).ModelSpace
        Do
            Console.Write("Command: ")
            Dim name As String = Console.ReadLine()?.Trim()
            If String.IsNullOrEmpty(name) Then Return 0
            If Not commands.ContainsKey(name) Then
                Console.WriteLine("Unknown command """ & name.ToUpperInvariant() & """.")
                Continue Do
            End If
            Dim command As MethodInfo = commands(name)
            Dim before As Integer = modelSpace.Count
            Try
                ' A new instance is made for every call of an instance command here. The CAD
                ' program makes one per document at the first call and reuses it, so any field
                ' kept between calls starts fresh in this stub.
                command.Invoke(If(command.IsStatic, Nothing, Activator.CreateInstance(command.DeclaringType)), Nothing)
            Catch ex As TargetInvocationException
                Console.WriteLine("Command failed: " & ex.InnerException.Message)
            End Try
            For i As Integer = before To modelSpace.Count - 1
                Print(modelSpace(i))
            Next
        Loop
    End Function

    Private Sub Print(entity As AcadEntity)
        If TypeOf entity Is AcadLine Then
            Dim line As AcadLine = CType(entity, AcadLine)
            Console.WriteLine("LINE on layer {0} from {1} to {2}", line.Layer, Point(line.StartPoint), Point(line.EndPoint))
        ElseIf TypeOf entity Is AcadTable Then
            Dim table As AcadTable = CType(entity, AcadTable)
            Console.WriteLine("TABLE on layer {0} at {1}, {2} rows", table.Layer, Point(table.InsertionPoint), table.Rows)
            For row As Integer = 0 To table.Rows - 1
                Dim cells As New List(Of String)
                For col As Integer = 0 To table.Columns - 1
                    cells.Add(table.GetText(row, col))
                Next
                Console.WriteLine("  | " & String.Join(" | ", cells))
            Next
        End If
    End Sub

    Private Function Point(coordinates As Object) As String
        Dim c As Double() = CType(coordinates, Double())
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0:0.####}, {1:0.####})", c(0), c(1))
    End Function
End Module
