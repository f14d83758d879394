Option Explicit On

Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdValidate As System.Windows.Forms.Button
    Friend WithEvents txtTlogPath As System.Windows.Forms.TextBox
    Friend WithEvents dialogBrowseFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents cmdBrowseTlogPath As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents btnRecoverT_Bad As System.Windows.Forms.Button
    Friend WithEvents chkSuppressTooOldDateValidation As System.Windows.Forms.CheckBox
    Friend WithEvents btnTlogT_Bad As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtTlogPath = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdBrowseTlogPath = New System.Windows.Forms.Button
        Me.cmdValidate = New System.Windows.Forms.Button
        Me.cmdExit = New System.Windows.Forms.Button
        Me.dialogBrowseFolder = New System.Windows.Forms.FolderBrowserDialog
        Me.txtOutput = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnTlogT_Bad = New System.Windows.Forms.Button
        Me.btnRecoverT_Bad = New System.Windows.Forms.Button
        Me.chkSuppressTooOldDateValidation = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'txtTlogPath
        '
        Me.txtTlogPath.Location = New System.Drawing.Point(64, 16)
        Me.txtTlogPath.Name = "txtTlogPath"
        Me.txtTlogPath.Size = New System.Drawing.Size(208, 20)
        Me.txtTlogPath.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 24)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Tlog Path:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdBrowseTlogPath
        '
        Me.cmdBrowseTlogPath.Location = New System.Drawing.Point(287, 16)
        Me.cmdBrowseTlogPath.Name = "cmdBrowseTlogPath"
        Me.cmdBrowseTlogPath.Size = New System.Drawing.Size(72, 24)
        Me.cmdBrowseTlogPath.TabIndex = 1
        Me.cmdBrowseTlogPath.Text = "Browse..."
        '
        'cmdValidate
        '
        Me.cmdValidate.Location = New System.Drawing.Point(287, 48)
        Me.cmdValidate.Name = "cmdValidate"
        Me.cmdValidate.Size = New System.Drawing.Size(72, 24)
        Me.cmdValidate.TabIndex = 7
        Me.cmdValidate.Text = "Validate"
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(287, 80)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(72, 24)
        Me.cmdExit.TabIndex = 8
        Me.cmdExit.Text = "Exit"
        '
        'txtOutput
        '
        Me.txtOutput.BackColor = System.Drawing.SystemColors.Control
        Me.txtOutput.Location = New System.Drawing.Point(8, 120)
        Me.txtOutput.Multiline = True
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.ReadOnly = True
        Me.txtOutput.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtOutput.Size = New System.Drawing.Size(351, 144)
        Me.txtOutput.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label2.Location = New System.Drawing.Point(8, 104)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 16)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Output:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnTlogT_Bad
        '
        Me.btnTlogT_Bad.Location = New System.Drawing.Point(64, 48)
        Me.btnTlogT_Bad.Name = "btnTlogT_Bad"
        Me.btnTlogT_Bad.Size = New System.Drawing.Size(92, 24)
        Me.btnTlogT_Bad.TabIndex = 11
        Me.btnTlogT_Bad.Text = "TlogT\Bad"
        '
        'btnRecoverT_Bad
        '
        Me.btnRecoverT_Bad.Location = New System.Drawing.Point(180, 48)
        Me.btnRecoverT_Bad.Name = "btnRecoverT_Bad"
        Me.btnRecoverT_Bad.Size = New System.Drawing.Size(92, 24)
        Me.btnRecoverT_Bad.TabIndex = 12
        Me.btnRecoverT_Bad.Text = "RecoverT\Bad"
        '
        'chkSuppressTooOldDateValidation
        '
        Me.chkSuppressTooOldDateValidation.AutoSize = True
        Me.chkSuppressTooOldDateValidation.Location = New System.Drawing.Point(64, 85)
        Me.chkSuppressTooOldDateValidation.Name = "chkSuppressTooOldDateValidation"
        Me.chkSuppressTooOldDateValidation.Size = New System.Drawing.Size(192, 17)
        Me.chkSuppressTooOldDateValidation.TabIndex = 13
        Me.chkSuppressTooOldDateValidation.Text = "Suppress (Too Old) Date Validation"
        Me.chkSuppressTooOldDateValidation.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(371, 269)
        Me.Controls.Add(Me.chkSuppressTooOldDateValidation)
        Me.Controls.Add(Me.btnRecoverT_Bad)
        Me.Controls.Add(Me.btnTlogT_Bad)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdValidate)
        Me.Controls.Add(Me.cmdBrowseTlogPath)
        Me.Controls.Add(Me.txtTlogPath)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Form1"
        Me.Text = "Validate Tlogs - Tallatra"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
