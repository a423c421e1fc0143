' Stand-in for the CAD program's documents (Autodesk.AutoCAD.ApplicationServices) and command
' registration (Autodesk.AutoCAD.Runtime): a drawing is read from an ASCII DXF file: the header
' variables and the LWPOLYLINE, CIRCLE and LINE entities.
Namespace Autodesk.AutoCAD.ApplicationServices

    Public Class Document
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Editor As Editor
        Friend ReadOnly Header As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly AcadDocument As AcadDocument

        Friend Sub New()
            Editor = New Editor(Database)
            AcadDocument = New AcadDocument(Header)
        End Sub
    End Class

    Public Class DocumentCollection
        Public ReadOnly Property MdiActiveDocument As Document

        ''' <summary>Reads an ASCII DXF drawing and makes it the active document.</summary>
        Public Function Open(fileName As String) As Document
            Dim doc As New Document
            Dim lines As String() = IO.File.ReadAllLines(fileName)
            Dim section As String = "", variable As String = "", kind As String = ""
            Dim codes As New List(Of KeyValuePair(Of Integer, String))
            For i As Integer = 0 To lines.Length - 1 Step 2
                Dim code As Integer = CInt(lines(i).Trim())
                Dim value As String = If(i + 1 < lines.Length, lines(i + 1).Trim(), "EOF")
                If code = 0 Then
                    If section = "ENTITIES" Then AddEntity(doc.Database, kind, codes)
                    kind = value
                    codes.Clear()
                    If value = "ENDSEC" Then section = ""
                ElseIf code = 2 AndAlso kind = "SECTION" Then
                    section = value
                ElseIf section = "HEADER" AndAlso code = 9 Then
                    variable = value.TrimStart("$"c)
                ElseIf section = "HEADER" Then
                    doc.Header(variable) = If(Integer.TryParse(value, Nothing), CObj(CInt(value)), value)
                Else
                    codes.Add(New KeyValuePair(Of Integer, String)(code, value))
                End If
            Next
            _MdiActiveDocument = doc
            Return doc
        End Function

        Private Shared Sub AddEntity(db As Database, kind As String, codes As List(Of KeyValuePair(Of Integer, String)))
            Dim number = Function(c As Integer) codes.Where(Function(p) p.Key = c).Select(Function(p) Val(p.Value)).DefaultIfEmpty(0).First()
            Select Case kind
                Case "LWPOLYLINE"
                    Dim pl As New Polyline
                    pl.Closed = (CInt(number(70)) And 1) = 1
                    Dim x As Double
                    For Each p As KeyValuePair(Of Integer, String) In codes
                        If p.Key = 10 Then x = Val(p.Value)
                        ' Widths are not kept and every vertex gets zero width, unlike the CAD
                        ' program, which keeps LWPOLYLINE widths (group codes 40, 41 and 43).
                        If p.Key = 20 Then pl.AddVertexAt(pl.NumberOfVertices, New Point2d(x, Val(p.Value)), 0, 0, 0)
                        If p.Key = 42 Then pl.SetBulgeAt(pl.NumberOfVertices - 1, Val(p.Value))
                    Next
                    db.Entities.Add(pl)
                Case "CIRCLE"
                    ' Z coordinates (group codes 30 and 31) are not read, so every circle and line
                    ' lies at z 0, whereas the CAD program keeps them.
                    db.Entities.Add(New Circle(New Point3d(number(10), number(20), 0), number(40)))
                Case "LINE"
                    db.Entities.Add(New Line(New Point3d(number(10), number(20), 0), New Point3d(number(11), number(21), 0)))
            End Select
        End Sub
    End Class

    ''' <summary>The COM side of a document: one per drawing.</summary>
    Public Module DocumentExtension
        Public Function GetAcadDocument(doc As Document) As AcadDocument
            Return doc.AcadDocument
        End Function
    End Module

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class
End Namespace
