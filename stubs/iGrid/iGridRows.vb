' Stand-in for the 10Tec iGrid control, written for this program, built on WinForms:
' rows, cells and the row collections.

Public Class iGCell
    Private ReadOnly mRow As iGRow
    Private mValue As Object
    Private mBackColor As Color = Color.Empty

    Friend Sub New(row As iGRow)
        mRow = row
    End Sub

    Public Property [ReadOnly] As iGBool = iGBool.NotSet

    Public Property Value As Object
        Get
            Return mValue
        End Get
        Set(value As Object)
            mValue = value
            mRow.Repaint()
        End Set
    End Property

    Public ReadOnly Property Text As String
        Get
            ' Text is the plain Convert.ToString of Value here, because the stub's cell style has
            ' no format string. iGrid formats the value by the cell style's FormatString.
            Return If(mValue Is Nothing, "", Convert.ToString(mValue))
        End Get
    End Property

    Public Property BackColor As Color
        Get
            Return mBackColor
        End Get
        Set(value As Color)
            mBackColor = value
            mRow.Repaint()
        End Set
    End Property
End Class

Public Class iGRow
    Private ReadOnly mGrid As iGrid
    Private mSelected As Boolean
    ' Position in Rows, kept up to date by the collection; -1 once removed.
    Friend mIndex As Integer = -1
    Friend ReadOnly CellList As New List(Of iGCell)

    Friend Sub New(grid As iGrid)
        mGrid = grid
        For i As Integer = 1 To grid.Cols.Count
            CellList.Add(New iGCell(Me))
        Next
    End Sub

    Public ReadOnly Property Cells(index As Integer) As iGCell
        Get
            Return CellList(index)
        End Get
    End Property

    Public ReadOnly Property Cells(key As String) As iGCell
        Get
            Return CellList(mGrid.Cols.IndexOfKey(key))
        End Get
    End Property

    Public ReadOnly Property Index As Integer
        Get
            Return mIndex
        End Get
    End Property

    Public Property Selected As Boolean
        Get
            Return mSelected
        End Get
        Set(value As Boolean)
            If value = mSelected Then Return
            mSelected = value
            If mIndex >= 0 Then mGrid.SelectionChanged()
        End Set
    End Property

    Public Sub EnsureVisible()
        If mIndex >= 0 Then mGrid.EnsureRowVisible(mIndex)
    End Sub

    Friend Function BelongsTo(grid As iGrid) As Boolean
        Return mGrid Is grid AndAlso mIndex >= 0
    End Function

    Friend Sub Repaint()
        If mIndex >= 0 Then mGrid.Invalidate()
    End Sub
End Class

Public Class iGRowCollection
    Implements IEnumerable(Of iGRow)

    Private ReadOnly mGrid As iGrid
    Friend ReadOnly Items As New List(Of iGRow)

    Friend Sub New(grid As iGrid)
        mGrid = grid
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As iGRow
        Get
            Return Items(index)
        End Get
    End Property

    Public Function Add() As iGRow
        Return Insert(Items.Count)
    End Function

    Public Function Insert(index As Integer) As iGRow
        Dim row As New iGRow(mGrid)
        Items.Insert(index, row)
        Renumber(index)
        mGrid.StructureChanged()
        Return row
    End Function

    Public Sub RemoveAt(index As Integer)
        Dim row As iGRow = Items(index)
        Items.RemoveAt(index)
        row.mIndex = -1
        row.Selected = False
        Renumber(index)
        mGrid.StructureChanged()
    End Sub

    Public Sub Clear()
        For Each row As iGRow In Items
            row.mIndex = -1
            row.Selected = False
        Next
        Items.Clear()
        mGrid.StructureChanged()
    End Sub

    Private Sub Renumber(from As Integer)
        For i As Integer = from To Items.Count - 1
            Items(i).mIndex = i
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of iGRow) Implements IEnumerable(Of iGRow).GetEnumerator
        Return Items.GetEnumerator()
    End Function

    Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class

Public Class iGSelectedRowsCollection
    Implements IEnumerable(Of iGRow)

    Private ReadOnly mGrid As iGrid

    Friend Sub New(grid As iGrid)
        mGrid = grid
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mGrid.SelectedList().Count
        End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As iGRow
        Get
            Return mGrid.SelectedList()(index)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of iGRow) Implements IEnumerable(Of iGRow).GetEnumerator
        Return mGrid.SelectedList().GetEnumerator()
    End Function

    Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
