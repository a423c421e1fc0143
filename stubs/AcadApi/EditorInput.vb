' Stand-in for the CAD program's command line (Autodesk.AutoCAD.EditorInput): prompts are written to
' standard output and the user's answers read from standard input. Points are typed as "x,y"; a pick
' takes the entity whose curve passes nearest to the point; an empty answer or the end of input cancels.
Namespace Autodesk.AutoCAD.EditorInput

    ''' <summary>
    ''' Only three statuses exist here; the CAD program also has None, Keyword and others, so no
    ''' prompt in this stub can return them.
    ''' </summary>
    Public Enum PromptStatus
        Cancel = -5002
        [Error] = -5001
        OK = 5100
    End Enum

    Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property StringResult As String
        Friend Sub New(status As PromptStatus, Optional stringResult As String = Nothing)
            Me.Status = status
            Me.StringResult = stringResult
        End Sub
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public ReadOnly Property Value As Point3d
        Friend Sub New(status As PromptStatus, value As Point3d)
            MyBase.New(status)
            Me.Value = value
        End Sub
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult
        Public ReadOnly Property Value As SelectionSet
        Friend Sub New(status As PromptStatus, value As SelectionSet)
            MyBase.New(status)
            Me.Value = value
        End Sub
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public ReadOnly Property ObjectId As ObjectId
        Friend Sub New(status As PromptStatus, objectId As ObjectId)
            MyBase.New(status)
            Me.ObjectId = objectId
        End Sub
    End Class

    Public Class SelectedObject
        Public ReadOnly Property ObjectId As ObjectId
        Friend Sub New(objectId As ObjectId)
            Me.ObjectId = objectId
        End Sub
    End Class

    Public Class SelectionSet
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of SelectedObject)
        Friend Sub New(items As IList(Of SelectedObject))
            MyBase.New(items)
        End Sub
    End Class

    Public Class PromptOptions
        Public Property Message As String
        ''' <summary>
        ''' AllowNone is never read here: an empty answer cancels whatever it is set to, where the
        ''' CAD program returns None when it is set.
        ''' </summary>
        Public Property AllowNone As Boolean
    End Class

    Public Class PromptKeywordOptions
        Inherits PromptOptions
        Public ReadOnly Property Keywords As New System.Collections.ObjectModel.Collection(Of String)
        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptEntityOptions
        Inherits PromptOptions
        Friend RejectMessage As String
        ''' <summary>
        ''' Neither this flag nor the reject message is used by GetEntity here, and no entity type
        ''' filter is applied.
        ''' </summary>
        Public Property AllowObjectOnLockedLayer As Boolean
        Public Sub New(message As String)
            Me.Message = message
        End Sub
        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub
    End Class

    Public Class Editor
        Private ReadOnly db As Database

        Friend Sub New(db As Database)
            Me.db = db
        End Sub

        Public Function GetPoint(message As String) As PromptPointResult
            Dim pt As Point3d
            Return New PromptPointResult(If(UserInput.ReadPoint(message, pt), PromptStatus.OK, PromptStatus.Cancel), pt)
        End Function

        ''' <summary>The smallest closed polyline that contains the point and, with islands, the closed polylines inside it, as new polylines.</summary>
        Public Function TraceBoundary(seedPoint As Point3d, detectIslands As Boolean) As DBObjectCollection
            Dim result As New DBObjectCollection
            Dim closed As List(Of Polyline) = db.Entities.OfType(Of Polyline).Where(Function(p) p.Closed).ToList()
            Dim boundary As Polyline = closed.Where(Function(p) p.Contains(seedPoint.X, seedPoint.Y)).OrderBy(Function(p) p.Area).FirstOrDefault()
            If boundary Is Nothing Then Return result
            result.Add(CType(boundary.Clone(), Polyline))
            If detectIslands Then
                For Each island As Polyline In closed
                    If island IsNot boundary AndAlso island.Points().All(Function(v) boundary.Contains(v.X, v.Y)) Then result.Add(CType(island.Clone(), Polyline))
                Next
            End If
            Return result
        End Function

        ''' <summary>Reads one line of points ("x,y x,y ..."), each picking the nearest entity.</summary>
        Public Function GetSelection() As PromptSelectionResult
            Do
                Dim answer As String = UserInput.Answer("Select objects: ")
                If String.IsNullOrEmpty(answer) Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
                Dim picked As New List(Of SelectedObject)
                Dim pt As Point3d
                For Each token As String In answer.Split({" "c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                    If Not UserInput.TryParsePoint(token, pt) Then
                        picked = Nothing
                        Exit For
                    End If
                    Dim hit As Curve = Nearest(pt)
                    If hit IsNot Nothing AndAlso Not picked.Any(Function(o) o.ObjectId.Target Is hit) Then picked.Add(New SelectedObject(hit.ObjectId))
                Next
                If picked IsNot Nothing Then Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(picked))
                Console.WriteLine("Invalid point.")
            Loop
        End Function

        ''' <summary>A keyword, in any case or as a prefix that fits one keyword alone.</summary>
        Public Function GetKeywords(options As PromptKeywordOptions) As PromptResult
            Do
                Dim answer As String = UserInput.Answer(options.Message & "[" & String.Join("/", options.Keywords) & "]: ")
                If answer Is Nothing Then Return New PromptResult(PromptStatus.Cancel)
                Dim fits As List(Of String) = options.Keywords.Where(Function(k) String.Equals(k, answer, StringComparison.OrdinalIgnoreCase)).ToList()
                If fits.Count = 0 Then fits = options.Keywords.Where(Function(k) k.StartsWith(answer, StringComparison.OrdinalIgnoreCase)).ToList()
                If answer <> "" AndAlso fits.Count = 1 Then Return New PromptResult(PromptStatus.OK, fits(0))
                Console.WriteLine("Invalid option keyword.")
            Loop
        End Function

        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Dim pt As Point3d
            If Not UserInput.ReadPoint(options.Message & ": ", pt) Then Return New PromptEntityResult(PromptStatus.Cancel, Nothing)
            ' The nearest curve is taken however far away the point is, and non-curve entities
            ' cannot be picked, whereas the CAD program takes only an object under the pick box.
            Dim hit As Curve = Nearest(pt)
            If hit Is Nothing Then Return New PromptEntityResult(PromptStatus.Error, Nothing)
            Return New PromptEntityResult(PromptStatus.OK, hit.ObjectId)
        End Function

        Private Function Nearest(pt As Point3d) As Curve
            Return db.Entities.OfType(Of Curve).OrderBy(Function(c) c.DistanceTo(pt.X, pt.Y)).FirstOrDefault()
        End Function
    End Class

    ''' <summary>Answers typed on standard input.</summary>
    Friend Module UserInput
        ''' <summary>Prints the prompt and reads one answer, trimmed; Nothing at the end of input.</summary>
        Function Answer(prompt As String) As String
            Console.Write(prompt)
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Console.WriteLine()
            Return line?.Trim()
        End Function

        ''' <summary>Asks until a point "x,y" or "x,y,z" is typed; False on an empty answer or the end of input.</summary>
        Function ReadPoint(prompt As String, ByRef pt As Point3d) As Boolean
            Do
                Dim line As String = Answer(prompt)
                If String.IsNullOrEmpty(line) Then Return False
                If TryParsePoint(line, pt) Then Return True
                Console.WriteLine("Invalid point.")
            Loop
        End Function

        Function TryParsePoint(text As String, ByRef pt As Point3d) As Boolean
            Dim parts As String() = text.Split(","c)
            Dim c(2) As Double
            If parts.Length < 2 OrElse parts.Length > 3 Then Return False
            For i As Integer = 0 To parts.Length - 1
                If Not Double.TryParse(parts(i), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, c(i)) Then Return False
            Next
            pt = New Point3d(c(0), c(1), c(2))
            Return True
        End Function
    End Module

End Namespace
