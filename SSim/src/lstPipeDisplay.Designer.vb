<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class lstPipeDisplay
    Inherits System.Windows.Forms.UserControl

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
        Me.lblDiameter = New System.Windows.Forms.Label
        Me.lblLength = New System.Windows.Forms.Label
        Me.lblLine = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblDiameter
        '
        Me.lblDiameter.Location = New System.Drawing.Point(0, 0)
        Me.lblDiameter.Name = "lblDiameter"
        Me.lblDiameter.Size = New System.Drawing.Size(40, 21)
        Me.lblDiameter.TabIndex = 0
        Me.lblDiameter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLength
        '
        Me.lblLength.Location = New System.Drawing.Point(40, 0)
        Me.lblLength.Name = "lblLength"
        Me.lblLength.Size = New System.Drawing.Size(34, 21)
        Me.lblLength.TabIndex = 1
        Me.lblLength.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLine
        '
        Me.lblLine.Location = New System.Drawing.Point(74, 0)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(28, 21)
        Me.lblLine.TabIndex = 2
        Me.lblLine.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lstPipeDisplay
        '
        Me.Controls.Add(Me.lblDiameter)
        Me.Controls.Add(Me.lblLength)
        Me.Controls.Add(Me.lblLine)
        Me.Name = "lstPipeDisplay"
        Me.Size = New System.Drawing.Size(102, 21)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDiameter As System.Windows.Forms.Label
    Friend WithEvents lblLength As System.Windows.Forms.Label
    Friend WithEvents lblLine As System.Windows.Forms.Label

End Class
