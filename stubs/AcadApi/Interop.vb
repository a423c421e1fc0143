' Stand-in for the CAD program's COM automation side (Autodesk.AutoCAD.Interop and .Interop.Common),
' working on the same drawing: system variables from the DXF header, layers, and the lines and tables
' that the plug-in adds to model space, kept so that the host can print them.
Namespace Autodesk.AutoCAD.Interop

    Public Class AcadDocument
        Private ReadOnly header As Dictionary(Of String, Object)
        Public ReadOnly Property Layers As New AcadLayers
        Public Property ActiveLayer As AcadLayer
        Public ReadOnly Property ModelSpace As AcadModelSpace
        Public ReadOnly Property Utility As New AcadUtility

        Friend Sub New(header As Dictionary(Of String, Object))
            Me.header = header
            ActiveLayer = Layers.Add("0")
            ModelSpace = New AcadModelSpace(Me)
        End Sub

        ''' <summary>A header variable of the drawing; LUNITS and MEASUREMENT take the CAD program's defaults when the file has none.</summary>
        Public Function GetVariable(name As String) As Object
            If header.ContainsKey(name) Then Return header(name)
            If name.ToUpperInvariant() = "LUNITS" Then Return 2
            If name.ToUpperInvariant() = "MEASUREMENT" Then Return 0
            Throw New ArgumentException("Unknown system variable " & name)
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Interop.Common

    Public Enum AcColor
        acRed = 1
    End Enum

    Public Class AcadObject
    End Class

    Public Class AcadEntity
        Inherits AcadObject
        Public Property Layer As String
    End Class

    Public Class AcadLine
        Inherits AcadEntity
        Public ReadOnly Property StartPoint As Object
        Public ReadOnly Property EndPoint As Object
        Friend Sub New(startPoint As Double(), endPoint As Double())
            Me.StartPoint = startPoint.Clone()
            Me.EndPoint = endPoint.Clone()
        End Sub
    End Class

    ''' <summary>Cells of text; heights and merges are not drawn here.</summary>
    Public Class AcadTable
        Inherits AcadEntity
        Private ReadOnly cells(,) As String
        Public ReadOnly Property InsertionPoint As Object
        Public Property RowHeight As Double
        Friend Sub New(insertionPoint As Double(), rows As Integer, columns As Integer, rowHeight As Double)
            Me.InsertionPoint = insertionPoint.Clone()
            Me.RowHeight = rowHeight
            ReDim cells(rows - 1, columns - 1)
        End Sub
        Public ReadOnly Property Rows As Integer
            Get
                Return cells.GetLength(0)
            End Get
        End Property
        Public ReadOnly Property Columns As Integer
            Get
                Return cells.GetLength(1)
            End Get
        End Property
        Public Sub SetText(row As Integer, col As Integer, text As String)
            cells(row, col) = text
        End Sub
        Public Function GetText(row As Integer, col As Integer) As String
            Return cells(row, col)
        End Function
        Public Sub SetTextHeight(rowTypes As Integer, textHeight As Double)
        End Sub
        Public Sub MergeCells(minRow As Integer, maxRow As Integer, minCol As Integer, maxCol As Integer)
        End Sub
    End Class

    Public Class AcadLayer
        Public ReadOnly Property Name As String
        Public Property color As AcColor
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class AcadLayers
        Private ReadOnly byName As New Dictionary(Of String, AcadLayer)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>The layer of that name, made when there is none.</summary>
        Public Function Add(name As String) As AcadLayer
            If Not byName.ContainsKey(name) Then byName(name) = New AcadLayer(name)
            Return byName(name)
        End Function
    End Class

    Public Class AcadModelSpace
        Private ReadOnly doc As AcadDocument
        Private ReadOnly items As New List(Of AcadEntity)
        Friend Sub New(doc As AcadDocument)
            Me.doc = doc
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As AcadEntity
            Get
                Return items(index)
            End Get
        End Property
        ''' <summary>A line on the active layer between two points given as arrays of x, y, z.</summary>
        Public Function AddLine(startPoint As Object, endPoint As Object) As AcadLine
            Return Added(New AcadLine(CType(startPoint, Double()), CType(endPoint, Double())))
        End Function
        Public Function AddTable(insertionPoint As Object, numRows As Integer, numColumns As Integer, rowHeight As Double, colWidth As Double) As AcadTable
            Return Added(New AcadTable(CType(insertionPoint, Double()), numRows, numColumns, rowHeight))
        End Function
        Private Function Added(Of T As AcadEntity)(entity As T) As T
            entity.Layer = doc.ActiveLayer.Name
            items.Add(entity)
            Return entity
        End Function
    End Class

    Public Class AcadUtility
        ''' <summary>Reads "x,y" and returns x, y, z; an empty answer raises an error, as a cancelled pick does.</summary>
        Public Function GetPoint(Optional point As Object = Nothing, Optional prompt As Object = Nothing) As Object
            Dim pt As Point3d
            If Not UserInput.ReadPoint(CStr(prompt), pt) Then Throw New System.Runtime.InteropServices.COMException("The point was not given.")
            Return New Double() {pt.X, pt.Y, pt.Z}
        End Function
    End Class

End Namespace
