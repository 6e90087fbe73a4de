' Stand-in for the 10Tec iGrid control, written for this program, built on WinForms:
' enums, styles, grid settings and event arguments.

Public Enum iGBool
    NotSet
    [True]
    [False]
End Enum

' Numbered so that value \ 3 is the vertical and value Mod 3 the horizontal position.
Public Enum iGContentAlignment
    TopLeft
    TopCenter
    TopRight
    MiddleLeft
    MiddleCenter
    MiddleRight
    BottomLeft
    BottomCenter
    BottomRight
End Enum

Public Enum iGBorderStyle
    None
    FixedSingle
    Raised
    Sunken
End Enum

Public Class iGCellStyle
    Public Property TextAlign As iGContentAlignment = iGContentAlignment.MiddleLeft
    Public Property [ReadOnly] As iGBool = iGBool.NotSet
    Public Property BackColor As Color = Color.Empty

    Friend Function Clone() As iGCellStyle
        Return DirectCast(MemberwiseClone(), iGCellStyle)
    End Function
End Class

''' <summary>
''' Empty in this stub, so header style settings have no effect: header text is always drawn
''' left-aligned and vertically centred in the control's font. In iGrid this class carries header
''' alignment, colours and font.
''' </summary>
Public Class iGColHdrStyle
End Class

Public Class iGAfterCommitEditEventArgs
    Inherits EventArgs

    Public Sub New(rowIndex As Integer, colIndex As Integer)
        Me.RowIndex = rowIndex
        Me.ColIndex = colIndex
    End Sub

    Public ReadOnly Property RowIndex As Integer
    Public ReadOnly Property ColIndex As Integer
End Class

Public Class iGRowHeader
    Private ReadOnly mGrid As iGrid
    Private mVisible As Boolean = True
    Private mWidth As Integer = 18

    Friend Sub New(grid As iGrid)
        mGrid = grid
    End Sub

    Public Property Visible As Boolean
        Get
            Return mVisible
        End Get
        Set(value As Boolean)
            mVisible = value
            mGrid.RefreshLayout()
        End Set
    End Property

    Public Property Width As Integer
        Get
            Return mWidth
        End Get
        Set(value As Integer)
            mWidth = Math.Max(0, value)
            mGrid.RefreshLayout()
        End Set
    End Property
End Class

Public Class iGHeader
    Private ReadOnly mGrid As iGrid
    Private mVisible As Boolean = True
    Private mHeight As Integer = 20

    Friend Sub New(grid As iGrid)
        mGrid = grid
    End Sub

    Public Property Visible As Boolean
        Get
            Return mVisible
        End Get
        Set(value As Boolean)
            mVisible = value
            mGrid.RefreshLayout()
        End Set
    End Property

    Public Property Height As Integer
        Get
            Return mHeight
        End Get
        Set(value As Integer)
            mHeight = Math.Max(0, value)
            mGrid.RefreshLayout()
        End Set
    End Property
End Class

' Used for both DefaultRow and DefaultAutoGroupRow; only DefaultRow.Height affects drawing.
Public Class iGRowPattern
    Private ReadOnly mGrid As iGrid
    Private mHeight As Integer = 19

    Friend Sub New(grid As iGrid)
        mGrid = grid
    End Sub

    Public Property Height As Integer
        Get
            Return mHeight
        End Get
        Set(value As Integer)
            ' Rows here have no height of their own, so this value resizes every existing row at
            ' once. In iGrid, DefaultRow is the pattern given to rows added later.
            mHeight = Math.Max(1, value)
            mGrid.RefreshLayout()
        End Set
    End Property

    Public Property NormalCellHeight As Integer = 19
End Class

Public Class iGColPattern
    ' New columns get a copy of this style, never the instance itself.
    Public Property CellStyle As iGCellStyle = New iGCellStyle()
    Public Property ColHdrStyle As iGColHdrStyle = New iGColHdrStyle()
End Class

Public Class iGCol
    Private ReadOnly mGrid As iGrid
    Private mText As String = ""
    Private mWidth As Integer = 100

    Friend Sub New(grid As iGrid)
        mGrid = grid
    End Sub

    Public Property Key As String = ""
    Public Property CellStyle As iGCellStyle

    Public Property Text As String
        Get
            Return mText
        End Get
        Set(value As String)
            mText = If(value, "")
            mGrid.Invalidate()
        End Set
    End Property

    Public Property Width As Integer
        Get
            Return mWidth
        End Get
        Set(value As Integer)
            mWidth = Math.Max(0, value)
            mGrid.RefreshLayout()
        End Set
    End Property

    Friend ReadOnly Property Index As Integer
        Get
            Return mGrid.Cols.Items.IndexOf(Me)
        End Get
    End Property

    Public Sub AutoWidth()
        Dim i As Integer = Index
        If i < 0 Then Return
        Dim w As Integer = TextRenderer.MeasureText(mText, mGrid.Font).Width
        For Each r As iGRow In mGrid.Rows.Items
            w = Math.Max(w, TextRenderer.MeasureText(r.CellList(i).Text, mGrid.Font).Width)
        Next
        Width = w + 10
    End Sub
End Class

Public Class iGColCollection
    Private ReadOnly mGrid As iGrid
    Friend ReadOnly Items As New List(Of iGCol)

    Friend Sub New(grid As iGrid)
        mGrid = grid
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As iGCol
        Get
            Return Items(index)
        End Get
    End Property

    Default Public ReadOnly Property Item(key As String) As iGCol
        Get
            Return Items(IndexOfKey(key))
        End Get
    End Property

    Public Function Add() As iGCol
        Return Add("", "")
    End Function

    Public Function Add(key As String, text As String) As iGCol
        Dim pattern As iGCellStyle = mGrid.DefaultCol.CellStyle
        Dim col As New iGCol(mGrid) With {
            .Key = If(key, ""),
            .Text = text,
            .CellStyle = If(pattern Is Nothing, New iGCellStyle(), pattern.Clone())
        }
        Items.Add(col)
        For Each r As iGRow In mGrid.Rows.Items
            r.CellList.Add(New iGCell(r))
        Next
        mGrid.RefreshLayout()
        Return col
    End Function

    Public Sub Clear()
        Items.Clear()
        For Each r As iGRow In mGrid.Rows.Items
            r.CellList.Clear()
        Next
        mGrid.StructureChanged()
    End Sub

    Friend Function IndexOfKey(key As String) As Integer
        For i As Integer = 0 To Items.Count - 1
            If String.Equals(Items(i).Key, key, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Throw New ArgumentException("The grid has no column with the key '" & key & "'.", NameOf(key))
    End Function
End Class
