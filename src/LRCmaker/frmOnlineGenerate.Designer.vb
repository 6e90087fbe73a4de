<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOnlineGenerate
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btClose
        '
        Me.btClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btClose.Location = New System.Drawing.Point(282, 110)
        Me.btClose.Name = "btClose"
        Me.btClose.Size = New System.Drawing.Size(90, 32)
        Me.btClose.TabIndex = 0
        Me.btClose.Text = "Close"
        '
        'frmOnlineGenerate
        '
        Me.CancelButton = Me.btClose
        Me.ClientSize = New System.Drawing.Size(384, 154)
        Me.Controls.Add(Me.btClose)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOnlineGenerate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Generate Lyrics with AI"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btClose As Button
End Class
