<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdjustTimes
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblAdjust = New System.Windows.Forms.Label()
        Me.numAdjustMs = New System.Windows.Forms.NumericUpDown()
        Me.rbSelectionOnly = New System.Windows.Forms.RadioButton()
        Me.rbSelectionAndForward = New System.Windows.Forms.RadioButton()
        Me.rbAllLines = New System.Windows.Forms.RadioButton()
        Me.btOK = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        CType(Me.numAdjustMs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblAdjust
        '
        Me.lblAdjust.AutoSize = True
        Me.lblAdjust.Location = New System.Drawing.Point(12, 14)
        Me.lblAdjust.Name = "lblAdjust"
        Me.lblAdjust.Text = "Milliseconds (negative moves earlier)"
        '
        'numAdjustMs
        '
        Me.numAdjustMs.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numAdjustMs.Location = New System.Drawing.Point(12, 38)
        Me.numAdjustMs.Maximum = New Decimal(New Integer() {3600000, 0, 0, 0})
        Me.numAdjustMs.Minimum = New Decimal(New Integer() {3600000, 0, 0, -2147483648})
        Me.numAdjustMs.Name = "numAdjustMs"
        Me.numAdjustMs.Size = New System.Drawing.Size(150, 25)
        Me.numAdjustMs.TabIndex = 0
        '
        'rbSelectionOnly
        '
        Me.rbSelectionOnly.AutoSize = True
        Me.rbSelectionOnly.Location = New System.Drawing.Point(12, 76)
        Me.rbSelectionOnly.Name = "rbSelectionOnly"
        Me.rbSelectionOnly.TabIndex = 1
        Me.rbSelectionOnly.Text = "Selected lines only"
        '
        'rbSelectionAndForward
        '
        Me.rbSelectionAndForward.AutoSize = True
        Me.rbSelectionAndForward.Location = New System.Drawing.Point(12, 102)
        Me.rbSelectionAndForward.Name = "rbSelectionAndForward"
        Me.rbSelectionAndForward.TabIndex = 2
        Me.rbSelectionAndForward.Text = "From the current line to the end"
        '
        'rbAllLines
        '
        Me.rbAllLines.AutoSize = True
        Me.rbAllLines.Checked = True
        Me.rbAllLines.Location = New System.Drawing.Point(12, 128)
        Me.rbAllLines.Name = "rbAllLines"
        Me.rbAllLines.TabIndex = 3
        Me.rbAllLines.TabStop = True
        Me.rbAllLines.Text = "All lines"
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(166, 166)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(90, 32)
        Me.btOK.TabIndex = 4
        Me.btOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(262, 166)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(90, 32)
        Me.btCancel.TabIndex = 5
        Me.btCancel.Text = "Cancel"
        '
        'frmAdjustTimes
        '
        Me.AcceptButton = Me.btOK
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(364, 210)
        Me.Controls.Add(Me.lblAdjust)
        Me.Controls.Add(Me.numAdjustMs)
        Me.Controls.Add(Me.rbSelectionOnly)
        Me.Controls.Add(Me.rbSelectionAndForward)
        Me.Controls.Add(Me.rbAllLines)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.btCancel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdjustTimes"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Adjust All Times"
        CType(Me.numAdjustMs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAdjust As Label
    Friend WithEvents numAdjustMs As NumericUpDown
    Friend WithEvents rbSelectionOnly As RadioButton
    Friend WithEvents rbSelectionAndForward As RadioButton
    Friend WithEvents rbAllLines As RadioButton
    Friend WithEvents btOK As Button
    Friend WithEvents btCancel As Button
End Class
