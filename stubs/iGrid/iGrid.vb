' Stand-in for the 10Tec iGrid control, written for this program, built on WinForms:
' a custom-painted grid with keyed columns, row selection and in-place text editing.

Public Class iGrid
    Inherits Control
    Implements ISupportInitialize

    Public Event AfterCommitEdit(sender As Object, e As iGAfterCommitEditEventArgs)

    Private ReadOnly mVScroll As New VScrollBar()
    Private ReadOnly mHScroll As New HScrollBar()
    Private mCurRow As iGRow
    Private mBorderStyle As iGBorderStyle = iGBorderStyle.FixedSingle
    ' Built on demand from Rows and replaced (never changed) when the selection changes.
    Private mSelCache As List(Of iGRow)
    Private mTopRow, mScrollX, mKeyCol As Integer
    Private mNeedV, mNeedH, mInit, mSyncing As Boolean
    Private mEditor As CellEditor
    Private mEditRow As iGRow
    Private mEditCol As iGCol

    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                 ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
        Rows = New iGRowCollection(Me)
        Cols = New iGColCollection(Me)
        SelectedRows = New iGSelectedRowsCollection(Me)
        RowHeader = New iGRowHeader(Me)
        Header = New iGHeader(Me)
        DefaultRow = New iGRowPattern(Me)
        DefaultAutoGroupRow = New iGRowPattern(Me)
        DefaultCol = New iGColPattern()
        mVScroll.Visible = False
        mHScroll.Visible = False
        AddHandler mVScroll.ValueChanged, Sub() ScrollTo(mVScroll.Value, mScrollX)
        AddHandler mHScroll.ValueChanged, Sub() ScrollTo(mTopRow, mHScroll.Value)
        Controls.Add(mVScroll)
        Controls.Add(mHScroll)
    End Sub

    Public ReadOnly Property Rows As iGRowCollection
    Public ReadOnly Property Cols As iGColCollection
    Public ReadOnly Property SelectedRows As iGSelectedRowsCollection
    Public ReadOnly Property RowHeader As iGRowHeader
    Public ReadOnly Property Header As iGHeader
    Public ReadOnly Property DefaultRow As iGRowPattern
    ''' <summary>
    ''' Kept only so that it can be set. The stub has no grouping, so this pattern is never used for
    ''' drawing. In iGrid it styles the rows that automatic grouping creates.
    ''' </summary>
    Public ReadOnly Property DefaultAutoGroupRow As iGRowPattern
    Public ReadOnly Property DefaultCol As iGColPattern
    ''' <summary>
    ''' Stored but never read. This stub always selects and draws whole rows, while in iGrid this
    ''' property is what switches between row selection and single-cell selection.
    ''' </summary>
    Public Property RowMode As Boolean

    Public Property CurRow As iGRow
        Get
            Return mCurRow
        End Get
        Set(value As iGRow)
            mCurRow = If(value IsNot Nothing AndAlso value.BelongsTo(Me), value, Nothing)
            Invalidate()
        End Set
    End Property

    Public Property BorderStyle As iGBorderStyle
        Get
            Return mBorderStyle
        End Get
        Set(value As iGBorderStyle)
            mBorderStyle = value
            RefreshLayout()
        End Set
    End Property

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        mInit = True
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
        mInit = False
        RefreshLayout()
    End Sub

    Protected Overridable Sub OnAfterCommitEdit(e As iGAfterCommitEditEventArgs)
        RaiseEvent AfterCommitEdit(Me, e)
    End Sub

    Friend Function SelectedList() As List(Of iGRow)
        If mSelCache Is Nothing Then mSelCache = Rows.Items.FindAll(Function(r) r.Selected)
        Return mSelCache
    End Function

    Friend Sub SelectionChanged()
        mSelCache = Nothing
        Invalidate()
    End Sub

    Friend Sub StructureChanged()
        mSelCache = Nothing
        If mCurRow IsNot Nothing AndAlso mCurRow.Index < 0 Then mCurRow = Nothing
        If mEditRow IsNot Nothing AndAlso (mEditRow.Index < 0 OrElse mEditCol.Index < 0) Then EndEdit()
        RefreshLayout()
    End Sub

    Friend Sub EnsureRowVisible(index As Integer)
        Dim visible As Integer = Math.Max(1, DataRect().Height \ DefaultRow.Height)
        If index < mTopRow Then
            mTopRow = index
        ElseIf index >= mTopRow + visible Then
            mTopRow = index - visible + 1
        Else
            Return
        End If
        RefreshLayout()
    End Sub

    Private ReadOnly Property BorderWidth As Integer
        Get
            Return If(mBorderStyle = iGBorderStyle.None, 0, If(mBorderStyle = iGBorderStyle.FixedSingle, 1, 2))
        End Get
    End Property

    Private ReadOnly Property HeaderHeight As Integer
        Get
            Return If(Header.Visible, Header.Height, 0)
        End Get
    End Property

    Private ReadOnly Property RowHeaderWidth As Integer
        Get
            Return If(RowHeader.Visible, RowHeader.Width, 0)
        End Get
    End Property

    Private Function TotalColWidth() As Integer
        Dim w As Integer = 0
        For Each c As iGCol In Cols.Items
            w += c.Width
        Next
        Return w
    End Function

    ' The area where cells are drawn: inside the border, header, row header and scroll bars.
    Private Function DataRect() As Rectangle
        Dim b As Integer = BorderWidth
        Dim left As Integer = b + RowHeaderWidth, top As Integer = b + HeaderHeight
        Dim right As Integer = Width - b - If(mNeedV, mVScroll.Width, 0)
        Dim bottom As Integer = Height - b - If(mNeedH, mHScroll.Height, 0)
        Return Rectangle.FromLTRB(left, top, Math.Max(left, right), Math.Max(top, bottom))
    End Function

    Private Function CellRect(row As Integer, col As Integer) As Rectangle
        Dim data As Rectangle = DataRect()
        Dim x As Integer = data.Left - mScrollX
        For i As Integer = 0 To col - 1
            x += Cols(i).Width
        Next
        Return New Rectangle(x, data.Top + (row - mTopRow) * DefaultRow.Height, Cols(col).Width, DefaultRow.Height)
    End Function

    Friend Sub RefreshLayout()
        If mInit OrElse DefaultRow Is Nothing Then Return
        Dim b As Integer = BorderWidth, rh As Integer = DefaultRow.Height
        Dim totalW As Integer = TotalColWidth(), totalH As Integer = Rows.Count * rh
        Dim availW As Integer = Width - 2 * b - RowHeaderWidth, availH As Integer = Height - 2 * b - HeaderHeight
        ' Each bar takes room from the other direction, so settle them over two passes.
        For pass As Integer = 1 To 2
            mNeedV = totalH > 0 AndAlso totalH > availH - If(mNeedH, mHScroll.Height, 0)
            mNeedH = totalW > 0 AndAlso totalW > availW - If(mNeedV, mVScroll.Width, 0)
        Next
        Dim data As Rectangle = DataRect()
        Dim visible As Integer = Math.Max(1, data.Height \ rh)
        mTopRow = Math.Max(0, Math.Min(mTopRow, Rows.Count - visible))
        mScrollX = Math.Max(0, Math.Min(mScrollX, totalW - data.Width))
        mSyncing = True
        If mNeedV Then
            mVScroll.SetBounds(data.Right, b, mVScroll.Width, Height - 2 * b - If(mNeedH, mHScroll.Height, 0))
            mVScroll.Maximum = Rows.Count - 1
            mVScroll.LargeChange = visible
            mVScroll.Value = mTopRow
        End If
        If mNeedH Then
            mHScroll.SetBounds(b, data.Bottom, Width - 2 * b - If(mNeedV, mVScroll.Width, 0), mHScroll.Height)
            mHScroll.Maximum = totalW - 1
            mHScroll.LargeChange = Math.Max(1, data.Width)
            mHScroll.SmallChange = 20
            mHScroll.Value = mScrollX
        End If
        mVScroll.Visible = mNeedV
        mHScroll.Visible = mNeedH
        mSyncing = False
        If mEditRow IsNot Nothing Then PlaceEditor()
        Invalidate()
    End Sub

    Private Sub ScrollTo(topRow As Integer, scrollX As Integer)
        If mSyncing Then Return
        CommitEdit()
        mTopRow = topRow
        mScrollX = scrollX
        RefreshLayout()
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        RefreshLayout()
    End Sub

    Protected Overrides Sub OnFontChanged(e As EventArgs)
        MyBase.OnFontChanged(e)
        RefreshLayout()
    End Sub

    Private Shared ReadOnly VAlign As TextFormatFlags() = {TextFormatFlags.Top, TextFormatFlags.VerticalCenter, TextFormatFlags.Bottom}
    Private Shared ReadOnly HAlign As TextFormatFlags() = {TextFormatFlags.Left, TextFormatFlags.HorizontalCenter, TextFormatFlags.Right}
    Private Const BaseFlags As TextFormatFlags = TextFormatFlags.SingleLine Or TextFormatFlags.NoPrefix Or TextFormatFlags.EndEllipsis

    Private Shared Sub DrawHeaderBox(g As Graphics, r As Rectangle)
        g.FillRectangle(SystemBrushes.Control, r)
        g.DrawLine(SystemPens.ControlDark, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1)
        g.DrawLine(SystemPens.ControlDark, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.Clear(SystemColors.Window)
        Dim data As Rectangle = DataRect(), b As Integer = BorderWidth
        Dim rh As Integer = DefaultRow.Height, rhw As Integer = RowHeaderWidth, hh As Integer = HeaderHeight
        If hh > 0 Then
            If rhw > 0 Then DrawHeaderBox(g, New Rectangle(b, b, rhw, hh))
            g.SetClip(New Rectangle(data.Left, b, data.Width, hh))
            Dim x As Integer = data.Left - mScrollX
            For Each c As iGCol In Cols.Items
                Dim r As New Rectangle(x, b, c.Width, hh)
                DrawHeaderBox(g, r)
                TextRenderer.DrawText(g, c.Text, Font, Rectangle.Inflate(r, -3, 0), SystemColors.ControlText,
                                      BaseFlags Or TextFormatFlags.VerticalCenter)
                x += c.Width
            Next
        End If
        Dim y As Integer = data.Top
        For i As Integer = mTopRow To Rows.Count - 1
            If y >= data.Bottom Then Exit For
            Dim row As iGRow = Rows(i)
            If rhw > 0 Then
                g.SetClip(New Rectangle(b, data.Top, rhw, data.Height))
                DrawHeaderBox(g, New Rectangle(b, y, rhw, rh))
                If row Is mCurRow Then
                    Dim cx As Integer = b + rhw \ 2 - 2, cy As Integer = y + rh \ 2
                    g.FillPolygon(SystemBrushes.ControlText, {New Point(cx, cy - 4), New Point(cx + 4, cy), New Point(cx, cy + 4)})
                End If
            End If
            g.SetClip(data)
            Dim x As Integer = data.Left - mScrollX
            For c As Integer = 0 To Cols.Count - 1
                Dim col As iGCol = Cols(c), cell As iGCell = row.CellList(c)
                Dim r As New Rectangle(x, y, col.Width, rh)
                Dim back As Color = SystemColors.Highlight, fore As Color = SystemColors.HighlightText
                If Not row.Selected Then
                    fore = ForeColor
                    back = If(Not cell.BackColor.IsEmpty, cell.BackColor,
                              If(Not col.CellStyle.BackColor.IsEmpty, col.CellStyle.BackColor, SystemColors.Window))
                End If
                Using br As New SolidBrush(back)
                    g.FillRectangle(br, r)
                End Using
                Dim align As Integer = CInt(col.CellStyle.TextAlign)
                TextRenderer.DrawText(g, cell.Text, Font, Rectangle.Inflate(r, -3, 0), fore,
                                      BaseFlags Or VAlign(align \ 3) Or HAlign(align Mod 3))
                g.DrawLine(SystemPens.ControlLight, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1)
                g.DrawLine(SystemPens.ControlLight, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1)
                x += col.Width
            Next
            If row Is mCurRow AndAlso Cols.Count > 0 Then
                ControlPaint.DrawFocusRectangle(g, New Rectangle(data.Left - mScrollX, y, x - data.Left + mScrollX, rh),
                                               If(row.Selected, SystemColors.HighlightText, ForeColor), SystemColors.Window)
            End If
            y += rh
        Next
        g.ResetClip()
        If mNeedV AndAlso mNeedH Then g.FillRectangle(SystemBrushes.Control, data.Right, data.Bottom, mVScroll.Width, mHScroll.Height)
        If mBorderStyle = iGBorderStyle.FixedSingle Then
            ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        ElseIf mBorderStyle <> iGBorderStyle.None Then
            ControlPaint.DrawBorder3D(g, ClientRectangle, If(mBorderStyle = iGBorderStyle.Raised, Border3DStyle.Raised, Border3DStyle.Sunken))
        End If
    End Sub

    ' Returns the row index under pt, or -1; colIndex is -1 over the row header.
    Private Function HitTest(pt As Point, ByRef colIndex As Integer) As Integer
        colIndex = -1
        Dim data As Rectangle = DataRect()
        If pt.Y < data.Top OrElse pt.Y >= data.Bottom OrElse pt.X >= data.Right Then Return -1
        Dim row As Integer = mTopRow + (pt.Y - data.Top) \ DefaultRow.Height
        If row >= Rows.Count Then Return -1
        If pt.X >= data.Left Then
            Dim x As Integer = pt.X - data.Left + mScrollX
            For c As Integer = 0 To Cols.Count - 1
                x -= Cols(c).Width
                If x < 0 Then
                    colIndex = c
                    Exit For
                End If
            Next
        End If
        Return row
    End Function

    Private Sub SelectOnly(row As iGRow)
        For Each r As iGRow In SelectedList()
            If r IsNot row Then r.Selected = False
        Next
        row.Selected = True
        mCurRow = row
        Invalidate()
    End Sub

    ''' <summary>
    ''' Clicks on the column header do nothing here, so columns cannot be sorted or resized with the
    ''' mouse as they can in iGrid.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        CommitEdit()
        If Not Focused Then Focus()
        If e.Button = MouseButtons.Left Then
            Dim c As Integer, r As Integer = HitTest(e.Location, c)
            If r >= 0 Then
                If c >= 0 Then mKeyCol = c
                ' A click always leaves only the hit row selected, whatever modifier keys are
                ' held. iGrid can extend a multiple selection with Ctrl and Shift.
                SelectOnly(Rows(r))
            End If
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim c As Integer, r As Integer = HitTest(e.Location, c)
        If e.Button = MouseButtons.Left AndAlso r >= 0 AndAlso c >= 0 Then BeginEdit(Rows(r), Cols(c))
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ScrollTo(mTopRow - Math.Sign(e.Delta) * 3, mScrollX)
    End Sub

    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        Select Case keyData And Keys.KeyCode
            Case Keys.Up, Keys.Down, Keys.Enter
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.Handled OrElse Rows.Count = 0 Then Return
        Dim target As Integer = If(mCurRow Is Nothing, -1, mCurRow.Index)
        ' Only Up, Down, F2 and Enter are handled here, and editing starts only by key, F2 or
        ' double-click. iGrid also moves the current cell with Left, Right, Page Up, Page Down,
        ' Home and End.
        Select Case e.KeyCode
            Case Keys.Up : target -= 1
            Case Keys.Down : target += 1
            Case Keys.F2, Keys.Enter
                If mCurRow IsNot Nothing AndAlso Cols.Count > 0 Then BeginEdit(mCurRow, Cols(Math.Min(mKeyCol, Cols.Count - 1)))
                e.Handled = True
                Return
            Case Else
                Return
        End Select
        target = Math.Max(0, Math.Min(Rows.Count - 1, target))
        SelectOnly(Rows(target))
        Rows(target).EnsureVisible()
        e.Handled = True
    End Sub

    Private Class CellEditor
        Inherits TextBox

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Dim k As Keys = keyData And Keys.KeyCode
            Return k = Keys.Enter OrElse k = Keys.Escape OrElse MyBase.IsInputKey(keyData)
        End Function
    End Class

    Private Sub BeginEdit(row As iGRow, col As iGCol)
        Dim cell As iGCell = row.CellList(col.Index)
        If cell.ReadOnly = iGBool.True OrElse col.CellStyle.ReadOnly = iGBool.True Then Return
        CommitEdit()
        row.EnsureVisible()
        Dim r As Rectangle = CellRect(row.Index, col.Index), data As Rectangle = DataRect()
        If r.Left < data.Left OrElse r.Right > data.Right Then
            ScrollTo(mTopRow, mScrollX + If(r.Left < data.Left, r.Left - data.Left, Math.Min(r.Left - data.Left, r.Right - data.Right)))
        End If
        If mEditor Is Nothing Then
            mEditor = New CellEditor With {.AutoSize = False, .Visible = False,
                                           .BorderStyle = Global.System.Windows.Forms.BorderStyle.FixedSingle}
            AddHandler mEditor.KeyDown, AddressOf Editor_KeyDown
            AddHandler mEditor.LostFocus, Sub() CommitEdit(False)
            Controls.Add(mEditor)
        End If
        mEditRow = row
        mEditCol = col
        mEditor.Font = Font
        mEditor.Text = cell.Text
        PlaceEditor()
        mEditor.Visible = True
        mEditor.BringToFront()
        mEditor.Focus()
        mEditor.SelectAll()
    End Sub

    Private Sub PlaceEditor()
        Dim r As Rectangle = CellRect(mEditRow.Index, mEditCol.Index)
        r.Intersect(DataRect())
        mEditor.Bounds = r
    End Sub

    Private Sub Editor_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            CommitEdit()
        ElseIf e.KeyCode = Keys.Escape Then
            EndEdit()
        Else
            Return
        End If
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

    Private Sub CommitEdit(Optional refocus As Boolean = True)
        If mEditRow Is Nothing Then Return
        Dim row As iGRow = mEditRow, col As iGCol = mEditCol
        EndEdit(refocus)
        row.CellList(col.Index).Value = mEditor.Text
        OnAfterCommitEdit(New iGAfterCommitEditEventArgs(row.Index, col.Index))
    End Sub

    ' Clearing the edit state first makes the editor's LostFocus a no-op.
    Private Sub EndEdit(Optional refocus As Boolean = True)
        mEditRow = Nothing
        mEditCol = Nothing
        If refocus AndAlso mEditor.Focused Then Focus()
        mEditor.Visible = False
    End Sub
End Class
