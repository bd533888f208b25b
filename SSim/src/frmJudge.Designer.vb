<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmJudge
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblLow = New System.Windows.Forms.Label
        Me.lblHigh = New System.Windows.Forms.Label
        Me.nudLow = New System.Windows.Forms.NumericUpDown
        Me.nudHigh = New System.Windows.Forms.NumericUpDown
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.nudLow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudHigh, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblLow
        '
        Me.lblLow.Location = New System.Drawing.Point(12, 16)
        Me.lblLow.Name = "lblLow"
        Me.lblLow.Size = New System.Drawing.Size(150, 20)
        Me.lblLow.TabIndex = 0
        Me.lblLow.Text = "Shortage below (%)"
        '
        'nudLow
        '
        Me.nudLow.DecimalPlaces = 1
        Me.nudLow.Location = New System.Drawing.Point(168, 14)
        Me.nudLow.Name = "nudLow"
        Me.nudLow.Size = New System.Drawing.Size(70, 20)
        Me.nudLow.TabIndex = 1
        '
        'lblHigh
        '
        Me.lblHigh.Location = New System.Drawing.Point(12, 46)
        Me.lblHigh.Name = "lblHigh"
        Me.lblHigh.Size = New System.Drawing.Size(150, 20)
        Me.lblHigh.TabIndex = 2
        Me.lblHigh.Text = "Excess above (%)"
        '
        'nudHigh
        '
        Me.nudHigh.DecimalPlaces = 1
        Me.nudHigh.Location = New System.Drawing.Point(168, 44)
        Me.nudHigh.Name = "nudHigh"
        Me.nudHigh.Size = New System.Drawing.Size(70, 20)
        Me.nudHigh.TabIndex = 3
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(82, 80)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 25)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(163, 80)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'frmJudge
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(250, 117)
        Me.Controls.Add(Me.lblLow)
        Me.Controls.Add(Me.nudLow)
        Me.Controls.Add(Me.lblHigh)
        Me.Controls.Add(Me.nudHigh)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmJudge"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Judgement"
        CType(Me.nudLow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudHigh, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLow As System.Windows.Forms.Label
    Friend WithEvents lblHigh As System.Windows.Forms.Label
    Friend WithEvents nudLow As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudHigh As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
