<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFileOptions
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim lblInfo As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFileOptions))
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblLength = New System.Windows.Forms.Label()
        Me.rbLengthCorrect = New System.Windows.Forms.RadioButton()
        Me.rbLengthFill = New System.Windows.Forms.RadioButton()
        Me.rbLengthKeep = New System.Windows.Forms.RadioButton()
        Me.lblOffset = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.rbEditorKeep = New System.Windows.Forms.RadioButton()
        Me.rbEditorLrcMaker = New System.Windows.Forms.RadioButton()
        Me.lblEditor = New System.Windows.Forms.Label()
        Me.flpMain = New System.Windows.Forms.FlowLayoutPanel()
        Me.flpButtons = New System.Windows.Forms.FlowLayoutPanel()
        lblInfo = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.flpMain.SuspendLayout()
        Me.flpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        lblInfo.AutoSize = True
        lblInfo.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblInfo.Location = New System.Drawing.Point(3, 0)
        lblInfo.Margin = New System.Windows.Forms.Padding(3, 0, 3, 15)
        lblInfo.Name = "lblInfo"
        lblInfo.Size = New System.Drawing.Size(376, 19)
        lblInfo.TabIndex = 35
        lblInfo.Text = "These options change the handling of LRC file metadata."
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(120, 3)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(111, 53)
        Me.btCancel.TabIndex = 1
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'btOK
        '
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(3, 3)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(111, 53)
        Me.btOK.TabIndex = 0
        Me.btOK.Text = "OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.AutoSize = True
        Me.Panel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel1.Controls.Add(Me.lblLength)
        Me.Panel1.Controls.Add(Me.rbLengthKeep)
        Me.Panel1.Controls.Add(Me.rbLengthFill)
        Me.Panel1.Controls.Add(Me.rbLengthCorrect)
        Me.Panel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.Panel1.Location = New System.Drawing.Point(3, 219)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(3, 15, 3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(383, 144)
        Me.Panel1.TabIndex = 8
        Me.Panel1.WrapContents = False
        '
        'lblLength
        '
        Me.lblLength.AutoSize = True
        Me.lblLength.BackColor = System.Drawing.Color.LightGray
        Me.lblLength.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLength.Location = New System.Drawing.Point(3, 0)
        Me.lblLength.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.lblLength.Name = "lblLength"
        Me.lblLength.Size = New System.Drawing.Size(51, 18)
        Me.lblLength.TabIndex = 6
        Me.lblLength.Text = "Length"
        '
        'rbLengthCorrect
        '
        Me.rbLengthCorrect.AutoSize = True
        Me.rbLengthCorrect.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbLengthCorrect.Location = New System.Drawing.Point(15, 119)
        Me.rbLengthCorrect.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me.rbLengthCorrect.Name = "rbLengthCorrect"
        Me.rbLengthCorrect.Size = New System.Drawing.Size(365, 22)
        Me.rbLengthCorrect.TabIndex = 11
        Me.rbLengthCorrect.Text = "Change the length value when it does not match the media file"
        Me.rbLengthCorrect.UseVisualStyleBackColor = True
        '
        'rbLengthFill
        '
        Me.rbLengthFill.AutoSize = True
        Me.rbLengthFill.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbLengthFill.Location = New System.Drawing.Point(15, 91)
        Me.rbLengthFill.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me.rbLengthFill.Name = "rbLengthFill"
        Me.rbLengthFill.Size = New System.Drawing.Size(262, 22)
        Me.rbLengthFill.TabIndex = 10
        Me.rbLengthFill.Text = "Populate the length value when it is blank"
        Me.rbLengthFill.UseVisualStyleBackColor = True
        '
        'rbLengthKeep
        '
        Me.rbLengthKeep.AutoSize = True
        Me.rbLengthKeep.Checked = True
        Me.rbLengthKeep.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbLengthKeep.Location = New System.Drawing.Point(15, 63)
        Me.rbLengthKeep.Margin = New System.Windows.Forms.Padding(15, 35, 3, 3)
        Me.rbLengthKeep.Name = "rbLengthKeep"
        Me.rbLengthKeep.Size = New System.Drawing.Size(209, 22)
        Me.rbLengthKeep.TabIndex = 9
        Me.rbLengthKeep.TabStop = True
        Me.rbLengthKeep.Text = "Do not change the length value"
        Me.rbLengthKeep.UseVisualStyleBackColor = True
        '
        'lblOffset
        '
        Me.lblOffset.AutoSize = True
        Me.lblOffset.BackColor = System.Drawing.Color.LightGray
        Me.lblOffset.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOffset.Location = New System.Drawing.Point(3, 171)
        Me.lblOffset.Margin = New System.Windows.Forms.Padding(3, 15, 3, 15)
        Me.lblOffset.Name = "lblOffset"
        Me.lblOffset.Size = New System.Drawing.Size(232, 18)
        Me.lblOffset.TabIndex = 6
        Me.lblOffset.Text = "Offset: preserved as-is (no options)"
        '
        'Panel3
        '
        Me.Panel3.AutoSize = True
        Me.Panel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel3.Controls.Add(Me.lblEditor)
        Me.Panel3.Controls.Add(Me.rbEditorLrcMaker)
        Me.Panel3.Controls.Add(Me.rbEditorKeep)
        Me.Panel3.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.Panel3.Location = New System.Drawing.Point(3, 37)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(3, 3, 3, 15)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(262, 104)
        Me.Panel3.TabIndex = 2
        Me.Panel3.WrapContents = False
        '
        'rbEditorKeep
        '
        Me.rbEditorKeep.AutoSize = True
        Me.rbEditorKeep.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbEditorKeep.Location = New System.Drawing.Point(15, 79)
        Me.rbEditorKeep.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me.rbEditorKeep.Name = "rbEditorKeep"
        Me.rbEditorKeep.Size = New System.Drawing.Size(211, 22)
        Me.rbEditorKeep.TabIndex = 4
        Me.rbEditorKeep.Text = "Do not change the editor name"
        Me.rbEditorKeep.UseVisualStyleBackColor = True
        '
        'rbEditorLrcMaker
        '
        Me.rbEditorLrcMaker.AutoSize = True
        Me.rbEditorLrcMaker.Checked = True
        Me.rbEditorLrcMaker.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbEditorLrcMaker.Location = New System.Drawing.Point(15, 51)
        Me.rbEditorLrcMaker.Margin = New System.Windows.Forms.Padding(15, 20, 3, 3)
        Me.rbEditorLrcMaker.Name = "rbEditorLrcMaker"
        Me.rbEditorLrcMaker.Size = New System.Drawing.Size(244, 22)
        Me.rbEditorLrcMaker.TabIndex = 3
        Me.rbEditorLrcMaker.TabStop = True
        Me.rbEditorLrcMaker.Text = "Save ""LrcMaker"" as the editor name"
        Me.rbEditorLrcMaker.UseVisualStyleBackColor = True
        '
        'lblEditor
        '
        Me.lblEditor.AutoSize = True
        Me.lblEditor.BackColor = System.Drawing.Color.LightGray
        Me.lblEditor.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEditor.Location = New System.Drawing.Point(3, 0)
        Me.lblEditor.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.lblEditor.Name = "lblEditor"
        Me.lblEditor.Size = New System.Drawing.Size(46, 18)
        Me.lblEditor.TabIndex = 6
        Me.lblEditor.Text = "Editor"
        '
        'flpMain
        '
        Me.flpMain.AutoSize = True
        Me.flpMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpMain.Controls.Add(lblInfo)
        Me.flpMain.Controls.Add(Me.Panel3)
        Me.flpMain.Controls.Add(Me.lblOffset)
        Me.flpMain.Controls.Add(Me.Panel1)
        Me.flpMain.Controls.Add(Me.flpButtons)
        Me.flpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpMain.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpMain.Location = New System.Drawing.Point(20, 20)
        Me.flpMain.Name = "flpMain"
        Me.flpMain.Size = New System.Drawing.Size(555, 614)
        Me.flpMain.TabIndex = 36
        Me.flpMain.WrapContents = False
        '
        'flpButtons
        '
        Me.flpButtons.AutoSize = True
        Me.flpButtons.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpButtons.Controls.Add(Me.btOK)
        Me.flpButtons.Controls.Add(Me.btCancel)
        Me.flpButtons.Location = New System.Drawing.Point(3, 381)
        Me.flpButtons.Margin = New System.Windows.Forms.Padding(3, 15, 3, 3)
        Me.flpButtons.Name = "flpButtons"
        Me.flpButtons.Size = New System.Drawing.Size(234, 59)
        Me.flpButtons.TabIndex = 9
        '
        'frmFileOptions
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(595, 654)
        Me.Controls.Add(Me.flpMain)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFileOptions"
        Me.Padding = New System.Windows.Forms.Padding(20)
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "File Options"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.flpMain.ResumeLayout(False)
        Me.flpMain.PerformLayout()
        Me.flpButtons.ResumeLayout(False)
        Me.flpButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btCancel As Button
    Friend WithEvents btOK As Button
    Friend WithEvents Panel1 As FlowLayoutPanel
    Friend WithEvents rbLengthCorrect As RadioButton
    Friend WithEvents rbLengthFill As RadioButton
    Friend WithEvents rbLengthKeep As RadioButton
    Friend WithEvents lblLength As Label
    Friend WithEvents lblOffset As Label
    Friend WithEvents Panel3 As FlowLayoutPanel
    Friend WithEvents rbEditorKeep As RadioButton
    Friend WithEvents rbEditorLrcMaker As RadioButton
    Friend WithEvents lblEditor As Label
    Friend WithEvents flpMain As FlowLayoutPanel
    Friend WithEvents flpButtons As FlowLayoutPanel
End Class
