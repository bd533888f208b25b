<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Result
    Inherits System.Windows.Forms.UserControl

    'UserControl은 구성 요소 목록을 정리하는 dispose 메서드를 재정의합니다.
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
    Friend WithEvents lblOKColor As System.Windows.Forms.Label
    Friend WithEvents lblNGColor As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblDOE1 As System.Windows.Forms.Label
    Friend WithEvents lblDOE2 As System.Windows.Forms.Label
    Friend WithEvents lblDOE3 As System.Windows.Forms.Label
    Friend WithEvents lblDOE4 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents lblJudgement As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    '수정하려면 Windows Form 디자이너를 사용하십시오.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblOKColor = New System.Windows.Forms.Label
        Me.lblNGColor = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblDOE1 = New System.Windows.Forms.Label
        Me.lblDOE2 = New System.Windows.Forms.Label
        Me.lblDOE3 = New System.Windows.Forms.Label
        Me.lblDOE4 = New System.Windows.Forms.Label
        Me.Label36 = New System.Windows.Forms.Label
        Me.Label37 = New System.Windows.Forms.Label
        Me.lblJudgement = New System.Windows.Forms.Label
        Me.Label38 = New System.Windows.Forms.Label
        Me.Label39 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'lblOKColor
        '
        Me.lblOKColor.AutoSize = True
        Me.lblOKColor.BackColor = System.Drawing.Color.Cyan
        Me.lblOKColor.Location = New System.Drawing.Point(219, 231)
        Me.lblOKColor.Name = "lblOKColor"
        Me.lblOKColor.Size = New System.Drawing.Size(22, 13)
        Me.lblOKColor.TabIndex = 92
        Me.lblOKColor.Text = "OK"
        Me.lblOKColor.Visible = False
        '
        'lblNGColor
        '
        Me.lblNGColor.AutoSize = True
        Me.lblNGColor.BackColor = System.Drawing.Color.LightPink
        Me.lblNGColor.Location = New System.Drawing.Point(194, 231)
        Me.lblNGColor.Name = "lblNGColor"
        Me.lblNGColor.Size = New System.Drawing.Size(23, 13)
        Me.lblNGColor.TabIndex = 91
        Me.lblNGColor.Text = "NG"
        Me.lblNGColor.Visible = False
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label5.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Location = New System.Drawing.Point(68, 29)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(235, 25)
        Me.Label5.TabIndex = 124
        Me.Label5.Text = "Result"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDOE1
        '
        Me.lblDOE1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblDOE1.BackColor = System.Drawing.Color.White
        Me.lblDOE1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDOE1.Location = New System.Drawing.Point(117, 56)
        Me.lblDOE1.Name = "lblDOE1"
        Me.lblDOE1.Size = New System.Drawing.Size(46, 25)
        Me.lblDOE1.TabIndex = 110
        Me.lblDOE1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDOE2
        '
        Me.lblDOE2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblDOE2.BackColor = System.Drawing.Color.White
        Me.lblDOE2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDOE2.Location = New System.Drawing.Point(117, 80)
        Me.lblDOE2.Name = "lblDOE2"
        Me.lblDOE2.Size = New System.Drawing.Size(46, 25)
        Me.lblDOE2.TabIndex = 111
        Me.lblDOE2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDOE3
        '
        Me.lblDOE3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblDOE3.BackColor = System.Drawing.Color.White
        Me.lblDOE3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDOE3.Location = New System.Drawing.Point(117, 103)
        Me.lblDOE3.Name = "lblDOE3"
        Me.lblDOE3.Size = New System.Drawing.Size(46, 25)
        Me.lblDOE3.TabIndex = 103
        Me.lblDOE3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDOE4
        '
        Me.lblDOE4.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblDOE4.BackColor = System.Drawing.Color.White
        Me.lblDOE4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDOE4.Location = New System.Drawing.Point(117, 126)
        Me.lblDOE4.Name = "lblDOE4"
        Me.lblDOE4.Size = New System.Drawing.Size(46, 25)
        Me.lblDOE4.TabIndex = 108
        Me.lblDOE4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label36
        '
        Me.Label36.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label36.BackColor = System.Drawing.Color.AliceBlue
        Me.Label36.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label36.Location = New System.Drawing.Point(68, 56)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(50, 25)
        Me.Label36.TabIndex = 120
        Me.Label36.Text = "M"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label37
        '
        Me.Label37.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label37.BackColor = System.Drawing.Color.AliceBlue
        Me.Label37.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label37.Location = New System.Drawing.Point(68, 80)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(50, 25)
        Me.Label37.TabIndex = 123
        Me.Label37.Text = "S1"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblJudgement
        '
        Me.lblJudgement.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblJudgement.BackColor = System.Drawing.Color.White
        Me.lblJudgement.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblJudgement.Location = New System.Drawing.Point(251, 56)
        Me.lblJudgement.Name = "lblJudgement"
        Me.lblJudgement.Size = New System.Drawing.Size(52, 25)
        Me.lblJudgement.TabIndex = 107
        Me.lblJudgement.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label38
        '
        Me.Label38.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label38.BackColor = System.Drawing.Color.AliceBlue
        Me.Label38.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label38.Location = New System.Drawing.Point(68, 103)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(50, 25)
        Me.Label38.TabIndex = 113
        Me.Label38.Text = "S2"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label39
        '
        Me.Label39.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label39.BackColor = System.Drawing.Color.AliceBlue
        Me.Label39.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label39.Location = New System.Drawing.Point(68, 126)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(50, 25)
        Me.Label39.TabIndex = 117
        Me.Label39.Text = "S3"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label7.BackColor = System.Drawing.Color.AliceBlue
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Gulim", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.Label7.Location = New System.Drawing.Point(167, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(85, 25)
        Me.Label7.TabIndex = 115
        Me.Label7.Text = "Judgement"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CheckBox1
        '
        Me.CheckBox1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox1.Location = New System.Drawing.Point(132, 62)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox1.TabIndex = 126
        Me.CheckBox1.UseVisualStyleBackColor = False
        '
        'CheckBox2
        '
        Me.CheckBox2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox2.Location = New System.Drawing.Point(132, 84)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox2.TabIndex = 126
        Me.CheckBox2.UseVisualStyleBackColor = False
        '
        'CheckBox3
        '
        Me.CheckBox3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox3.Location = New System.Drawing.Point(132, 109)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox3.TabIndex = 126
        Me.CheckBox3.UseVisualStyleBackColor = False
        '
        'CheckBox4
        '
        Me.CheckBox4.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox4.Location = New System.Drawing.Point(132, 132)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox4.TabIndex = 126
        Me.CheckBox4.UseVisualStyleBackColor = False
        '
        'Result
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.lblJudgement)
        Me.Controls.Add(Me.CheckBox4)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblDOE1)
        Me.Controls.Add(Me.lblDOE2)
        Me.Controls.Add(Me.lblDOE3)
        Me.Controls.Add(Me.lblDOE4)
        Me.Controls.Add(Me.Label36)
        Me.Controls.Add(Me.Label37)
        Me.Controls.Add(Me.Label38)
        Me.Controls.Add(Me.Label39)
        Me.Controls.Add(Me.lblOKColor)
        Me.Controls.Add(Me.lblNGColor)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Result"
        Me.Size = New System.Drawing.Size(376, 267)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
