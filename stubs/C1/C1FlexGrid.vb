' Stand-in for the ComponentOne grid (C1.Win.C1FlexGrid), which cannot be had here.
' Only what the library calls: rows and named columns, the current and selected row, cell values
' read by row and column name, column width, alignment and user data, and cell images.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1FlexGrid

    ''' <summary>
    ''' Keeps cell values and images in dictionaries keyed by (column, row), checks only that a cell
    ''' lies inside Rows.Count and Cols.Count, and draws nothing, unlike the ComponentOne grid,
    ''' which paints its cells; the image alignment enumeration has just two of that library's
    ''' values.
    ''' </summary>
    Public Enum ImageAlignEnum
        LeftCenter = 0
        Scale = 1
    End Enum

    Public Class C1FlexGrid
        Inherits Control

        Private ReadOnly _values As New Dictionary(Of Point, Object)
        Private ReadOnly _images As New Dictionary(Of Point, Image)
        Private _rowSel As Integer = -1

        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Cols As ColumnCollection
        Public Property Row As Integer = -1

        ''' <summary>
        ''' Both collections start empty here, while the ComponentOne grid starts with 50 rows and
        ''' 10 columns, the first of each fixed, so row 0 here is already a data row.
        ''' </summary>
        Public Sub New()
            Rows = New RowCollection()
            Cols = New ColumnCollection()
        End Sub

        ' The selection ends at the current row unless it was set apart.
        Public Property RowSel As Integer
            Get
                If _rowSel < 0 Then Return Row
                Return _rowSel
            End Get
            Set(ByVal value As Integer)
                _rowSel = value
            End Set
        End Property

        Default Public Property Item(ByVal row As Integer, ByVal colName As String) As Object
            Get
                Return Item(row, Cols(colName).Index)
            End Get
            Set(ByVal value As Object)
                Item(row, Cols(colName).Index) = value
            End Set
        End Property

        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                CheckCell(row, col)
                Dim value As Object = Nothing
                _values.TryGetValue(New Point(col, row), value)
                Return value
            End Get
            Set(ByVal value As Object)
                CheckCell(row, col)
                _values(New Point(col, row)) = value
            End Set
        End Property

        Public Sub SetCellImage(ByVal row As Integer, ByVal col As Integer, ByVal newImage As Image)
            CheckCell(row, col)
            _images(New Point(col, row)) = newImage
        End Sub

        Public Function GetCellImage(ByVal row As Integer, ByVal col As Integer) As Image
            Dim cellImage As Image = Nothing
            _images.TryGetValue(New Point(col, row), cellImage)
            Return cellImage
        End Function

        Private Sub CheckCell(ByVal row As Integer, ByVal col As Integer)
            If row < 0 OrElse row >= Rows.Count OrElse col < 0 OrElse col >= Cols.Count Then
                Throw New IndexOutOfRangeException("Cell (" & row & ", " & col & ") is outside the grid.")
            End If
        End Sub

    End Class

    Public Class Row
        Public Property Index As Integer
    End Class

    Public Class Column
        Public Property Index As Integer
        Public Property Name As String = ""
        Public Property Width As Integer = -1
        Public Property ImageAlign As ImageAlignEnum
        Public Property UserData As Object
    End Class

    Public Class RowCollection
        Implements IEnumerable(Of Row)

        Private ReadOnly _rows As New List(Of Row)

        Public Property Count As Integer
            Get
                Return _rows.Count
            End Get
            Set(ByVal value As Integer)
                While _rows.Count < value
                    _rows.Add(New Row With {.Index = _rows.Count})
                End While
                If _rows.Count > value Then _rows.RemoveRange(value, _rows.Count - value)
            End Set
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Return _rows.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _rows.GetEnumerator()
        End Function
    End Class

    Public Class ColumnCollection

        Private ReadOnly _cols As New List(Of Column)

        Public Property Count As Integer
            Get
                Return _cols.Count
            End Get
            Set(ByVal value As Integer)
                While _cols.Count < value
                    _cols.Add(New Column With {.Index = _cols.Count})
                End While
                If _cols.Count > value Then _cols.RemoveRange(value, _cols.Count - value)
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                Return _cols(index)
            End Get
        End Property

        ' A name that no column has throws, as a missing column does in the grid.
        Default Public ReadOnly Property Item(ByVal name As String) As Column
            Get
                For Each col As Column In _cols
                    If String.Equals(col.Name, name, StringComparison.OrdinalIgnoreCase) Then Return col
                Next
                Throw New ArgumentException("No column named '" & name & "'.")
            End Get
        End Property
    End Class

End Namespace
