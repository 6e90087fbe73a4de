<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLrcLibSearch
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.lblArtist = New System.Windows.Forms.Label()
        Me.txtArtist = New System.Windows.Forms.TextBox()
        Me.lblAlbum = New System.Windows.Forms.Label()
        Me.txtAlbum = New System.Windows.Forms.TextBox()
        Me.btSearch = New System.Windows.Forms.Button()
        Me.lvResults = New System.Windows.Forms.ListView()
        Me.colName = New System.Windows.Forms.ColumnHeader()
        Me.colArtist = New System.Windows.Forms.ColumnHeader()
        Me.colAlbum = New System.Windows.Forms.ColumnHeader()
        Me.colDuration = New System.Windows.Forms.ColumnHeader()
        Me.colLyrics = New System.Windows.Forms.ColumnHeader()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTitle, lblArtist, lblAlbum and their boxes
        '
        Me.lblTitle.Location = New System.Drawing.Point(12, 15)
        Me.lblTitle.Size = New System.Drawing.Size(60, 20)
        Me.lblTitle.Text = "Title"
        Me.txtTitle.Location = New System.Drawing.Point(78, 12)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(420, 25)
        Me.txtTitle.TabIndex = 0
        Me.lblArtist.Location = New System.Drawing.Point(12, 46)
        Me.lblArtist.Size = New System.Drawing.Size(60, 20)
        Me.lblArtist.Text = "Artist"
        Me.txtArtist.Location = New System.Drawing.Point(78, 43)
        Me.txtArtist.Name = "txtArtist"
        Me.txtArtist.Size = New System.Drawing.Size(420, 25)
        Me.txtArtist.TabIndex = 1
        Me.lblAlbum.Location = New System.Drawing.Point(12, 77)
        Me.lblAlbum.Size = New System.Drawing.Size(60, 20)
        Me.lblAlbum.Text = "Album"
        Me.txtAlbum.Location = New System.Drawing.Point(78, 74)
        Me.txtAlbum.Name = "txtAlbum"
        Me.txtAlbum.Size = New System.Drawing.Size(420, 25)
        Me.txtAlbum.TabIndex = 2
        '
        'btSearch
        '
        Me.btSearch.Location = New System.Drawing.Point(508, 72)
        Me.btSearch.Name = "btSearch"
        Me.btSearch.Size = New System.Drawing.Size(100, 30)
        Me.btSearch.TabIndex = 3
        Me.btSearch.Text = "Search"
        '
        'lvResults
        '
        Me.colName.Text = "Name"
        Me.colName.Width = 200
        Me.colArtist.Text = "Artist"
        Me.colArtist.Width = 140
        Me.colAlbum.Text = "Album"
        Me.colAlbum.Width = 140
        Me.colDuration.Text = "Duration"
        Me.colDuration.Width = 70
        Me.colLyrics.Text = "Lyrics"
        Me.colLyrics.Width = 80
        Me.lvResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colArtist, Me.colAlbum, Me.colDuration, Me.colLyrics})
        Me.lvResults.FullRowSelect = True
        Me.lvResults.HideSelection = False
        Me.lvResults.Location = New System.Drawing.Point(12, 112)
        Me.lvResults.MultiSelect = False
        Me.lvResults.Name = "lvResults"
        Me.lvResults.Size = New System.Drawing.Size(660, 260)
        Me.lvResults.TabIndex = 4
        Me.lvResults.View = System.Windows.Forms.View.Details
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 384)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(440, 40)
        '
        'btOK
        '
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Enabled = False
        Me.btOK.Location = New System.Drawing.Point(476, 384)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(95, 32)
        Me.btOK.TabIndex = 5
        Me.btOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(577, 384)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(95, 32)
        Me.btCancel.TabIndex = 6
        Me.btCancel.Text = "Cancel"
        '
        'frmLrcLibSearch
        '
        Me.AcceptButton = Me.btSearch
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(684, 430)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitle, Me.txtTitle, Me.lblArtist, Me.txtArtist, Me.lblAlbum, Me.txtAlbum, Me.btSearch, Me.lvResults, Me.lblStatus, Me.btOK, Me.btCancel})
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLrcLibSearch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Search Lyrics on LrcLib"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As Label
    Friend WithEvents txtTitle As TextBox
    Friend WithEvents lblArtist As Label
    Friend WithEvents txtArtist As TextBox
    Friend WithEvents lblAlbum As Label
    Friend WithEvents txtAlbum As TextBox
    Friend WithEvents btSearch As Button
    Friend WithEvents lvResults As ListView
    Friend WithEvents colName As ColumnHeader
    Friend WithEvents colArtist As ColumnHeader
    Friend WithEvents colAlbum As ColumnHeader
    Friend WithEvents colDuration As ColumnHeader
    Friend WithEvents colLyrics As ColumnHeader
    Friend WithEvents lblStatus As Label
    Friend WithEvents btOK As Button
    Friend WithEvents btCancel As Button
End Class
