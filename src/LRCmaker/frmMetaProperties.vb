' Shows a fixed set of metadata fields as a two-column grid of property names and values, plus an
' enhanced-mode checkbox. The constructor builds one row per field in a set order. Each Meta
' property reads or writes the Value cell of one row by its index, so the name list and those
' indices must stay in step. On load, column widths and the client size are scaled by the screen
' DPI factor. The rows exist once the constructor finishes, so the setters can be used before the
' form is shown.
Imports TenTec.Windows.iGridLib

Public Class frmMetaProperties
    Public Sub New()
        Me.InitializeComponent()

        With Me.iGridMeta
            .RowMode = False
            .RowHeader.Visible = False
            .Header.Visible = False
            ' The Property column is read-only and grey, so the user can edit only the Value
            ' column.
            .Cols.Add("Property", "Property").Width = 150
            .Cols("Property").CellStyle.ReadOnly = iGBool.True
            .Cols("Property").CellStyle.BackColor = SystemColors.Control
            .Cols.Add("Value", "Value").Width = 400
            ' The position of each name here is the row index the properties below use (Title is
            ' 0, File Last Modified is 9), so inserting or reordering a name shifts every later
            ' mapping.
            Dim PropList As String() = {"Title", "Artist", "Album", "Author", "Version", "Editor", "Offset", "Length", "File Created", "File Last Modified"}
            For Each prop As String In PropList
                Dim myRow As iGRow = .Rows.Add
                myRow.Cells("Property").Value = prop
                myRow.Cells("Value").Value = ""
            Next
            ' With ten rows, Count - 2 and Count - 1 are rows 8 and 9 (the two file timestamps),
            ' the only values locked and greyed. Those values can change only through their
            ' setters.
            .Rows(.Rows.Count - 2).Cells("Value").ReadOnly = iGBool.True
            .Rows(.Rows.Count - 1).Cells("Value").ReadOnly = iGBool.True
            .Rows(.Rows.Count - 2).Cells("Value").BackColor = SystemColors.Control
            .Rows(.Rows.Count - 1).Cells("Value").BackColor = SystemColors.Control
        End With
    End Sub
    Private Sub frmMetaProperties_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim scalingFactor = GetDpiScaleFactor(Me)
        ' Widths grow only when the factor exceeds 1, so a 1.5 factor turns 150 and 400 into 225
        ' and 600. Factors at or below 1 leave the widths unchanged.
        If scalingFactor > 1 Then
            For i = 0 To iGridMeta.Cols.Count - 1
                iGridMeta.Cols(i).Width = CInt(iGridMeta.Cols(i).Width * scalingFactor)
            Next
        End If

        ' The client size is scaled whatever the factor is, unlike the column widths above.
        ScaleClientSize(Me, scalingFactor)
    End Sub
    Public Property MetaTitle() As String
        Get
            ' Text is the cell's displayed string. The getter indexes its row directly, while the
            ' setter writes only when that row exists.
            Return Me.iGridMeta.Rows(0).Cells("Value").Text
        End Get
        Set(ByVal value As String)
            ' A set made when the row is missing is ignored without an error.
            If Me.iGridMeta.Rows.Count > 0 Then
                Me.iGridMeta.Rows(0).Cells("Value").Value = value
            End If
        End Set
    End Property

    Public Property MetaArtist() As String
        Get
            Return Me.iGridMeta.Rows(1).Cells("Value").Text
        End Get
        Set(ByVal value As String)

            If Me.iGridMeta.Rows.Count > 1 Then
                Me.iGridMeta.Rows(1).Cells("Value").Value = value
            End If
        End Set
    End Property

    Public Property MetaAlbum() As String
        Get
            Return Me.iGridMeta.Rows(2).Cells("Value").Text
        End Get
        Set(ByVal value As String)

            If Me.iGridMeta.Rows.Count > 2 Then
                Me.iGridMeta.Rows(2).Cells("Value").Value = value
            End If
        End Set
    End Property

    Public Property MetaAuthor() As String
        Get
            Return Me.iGridMeta.Rows(3).Cells("Value").Text
        End Get
        Set(ByVal value As String)

            If Me.iGridMeta.Rows.Count > 3 Then
                Me.iGridMeta.Rows(3).Cells("Value").Value = value
            End If
        End Set
    End Property

    Public Property MetaVersion() As String
        Get
            Return Me.iGridMeta.Rows(4).Cells("Value").Text
        End Get
        Set(ByVal value As String)

            If Me.iGridMeta.Rows.Count > 4 Then
                Me.iGridMeta.Rows(4).Cells("Value").Value = value
            End If
        End Set
    End Property

    Public Property MetaEditor() As String
        Get
            Return Me.iGridMeta.Rows(5).Cells("Value").Text
        End Get
        Set(ByVal value As String)

            If Me.iGridMeta.Rows.Count > 5 Then
                Me.iGridMeta.Rows(5).Cells("Value").Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The offset is stored and returned as plain text, and nothing here parses or validates it.
    ''' </summary>
    Public Property MetaOffset() As String
        Get
            Return Me.iGridMeta.Rows(6).Cells("Value").Text
        End Get
        Set(ByVal value As String)
            If Me.iGridMeta.Rows.Count > 6 Then
                Me.iGridMeta.Rows(6).Cells("Value").Value = value
            End If
        End Set
    End Property

    Public Property MetaLength() As String
        Get
            Return Me.iGridMeta.Rows(7).Cells("Value").Text
        End Get
        Set(ByVal value As String)

            If Me.iGridMeta.Rows.Count > 7 Then
                Me.iGridMeta.Rows(7).Cells("Value").Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maps to row 8, File Created, which the user cannot edit in the grid.
    ''' </summary>
    Public Property MetaFileCreate() As String
        Get
            Return Me.iGridMeta.Rows(8).Cells("Value").Text
        End Get
        Set(ByVal value As String)

            If Me.iGridMeta.Rows.Count > 8 Then
                Me.iGridMeta.Rows(8).Cells("Value").Value = value
            End If
        End Set
    End Property

    Public Property MetaFileLast() As String
        Get
            Return Me.iGridMeta.Rows(9).Cells("Value").Text
        End Get
        Set(ByVal value As String)

            If Me.iGridMeta.Rows.Count > 9 Then
                Me.iGridMeta.Rows(9).Cells("Value").Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the checkbox state directly, so the value always matches what the user
    ''' sees.
    ''' </summary>
    Public Property EnhancedMode() As Boolean
        Get
            Return Me.chkEnhancedMode.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.chkEnhancedMode.Checked = value
        End Set
    End Property

End Class
