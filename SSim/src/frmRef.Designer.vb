<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRef
    Inherits System.Windows.Forms.Form

    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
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

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    '수정하려면 Windows Form 디자이너를 사용하십시오.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.gbRef = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Result1 = New SSim.Result()
        Me.PipeResult1 = New SSim.PipeResult()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkPipe = New System.Windows.Forms.CheckBox()
        Me.btnPipe = New System.Windows.Forms.Button()
        Me.btnEEPData = New System.Windows.Forms.Button()
        Me.UltraProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.gbRun = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.lblRunStatus = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.gbRef.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbRun.SuspendLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(1, 432)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(445, 3)
        Me.Label1.TabIndex = 0
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(370, 442)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(64, 27)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'gbRef
        '
        Me.gbRef.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbRef.Controls.Add(Me.Label2)
        Me.gbRef.Controls.Add(Me.Panel1)
        Me.gbRef.Controls.Add(Me.GroupBox1)
        Me.gbRef.Location = New System.Drawing.Point(10, 13)
        Me.gbRef.Name = "gbRef"
        Me.gbRef.Size = New System.Drawing.Size(424, 302)
        Me.gbRef.TabIndex = 3
        Me.gbRef.TabStop = False
        Me.gbRef.Text = "Refrigerant Detect"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("굴림", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.Label2.Location = New System.Drawing.Point(20, 332)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 12)
        Me.Label2.TabIndex = 70
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.Result1)
        Me.Panel1.Controls.Add(Me.PipeResult1)
        Me.Panel1.Location = New System.Drawing.Point(16, 74)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(392, 222)
        Me.Panel1.TabIndex = 69
        '
        'Result1
        '
        Me.Result1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Result1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Result1.Location = New System.Drawing.Point(0, 0)
        Me.Result1.Name = "Result1"
        Me.Result1.Size = New System.Drawing.Size(392, 222)
        Me.Result1.TabIndex = 0
        '
        'PipeResult1
        '
        Me.PipeResult1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PipeResult1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PipeResult1.Location = New System.Drawing.Point(0, 0)
        Me.PipeResult1.Name = "PipeResult1"
        Me.PipeResult1.Size = New System.Drawing.Size(392, 222)
        Me.PipeResult1.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.chkPipe)
        Me.GroupBox1.Controls.Add(Me.btnPipe)
        Me.GroupBox1.Controls.Add(Me.btnEEPData)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 17)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(390, 49)
        Me.GroupBox1.TabIndex = 68
        Me.GroupBox1.TabStop = False
        '
        'chkPipe
        '
        Me.chkPipe.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.chkPipe.AutoSize = True
        Me.chkPipe.Location = New System.Drawing.Point(210, 22)
        Me.chkPipe.Name = "chkPipe"
        Me.chkPipe.Size = New System.Drawing.Size(85, 17)
        Me.chkPipe.TabIndex = 4
        Me.chkPipe.Text = "Include Pipe"
        Me.chkPipe.UseVisualStyleBackColor = True
        '
        'btnPipe
        '
        Me.btnPipe.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnPipe.Enabled = False
        Me.btnPipe.Location = New System.Drawing.Point(305, 17)
        Me.btnPipe.Name = "btnPipe"
        Me.btnPipe.Size = New System.Drawing.Size(79, 25)
        Me.btnPipe.TabIndex = 3
        Me.btnPipe.Text = "Pipe Info."
        Me.btnPipe.UseVisualStyleBackColor = True
        '
        'btnEEPData
        '
        Me.btnEEPData.Enabled = False
        Me.btnEEPData.Location = New System.Drawing.Point(5, 17)
        Me.btnEEPData.Name = "btnEEPData"
        Me.btnEEPData.Size = New System.Drawing.Size(116, 25)
        Me.btnEEPData.TabIndex = 3
        Me.btnEEPData.Text = "Data Import"
        Me.btnEEPData.UseVisualStyleBackColor = True
        '
        'UltraProgressBar2
        '
        Me.UltraProgressBar2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UltraProgressBar2.Location = New System.Drawing.Point(16, 69)
        Me.UltraProgressBar2.Name = "UltraProgressBar2"
        Me.UltraProgressBar2.Size = New System.Drawing.Size(392, 16)
        Me.UltraProgressBar2.TabIndex = 2
        Me.UltraProgressBar2.Text = "[Formatted]"
        '
        'gbRun
        '
        Me.gbRun.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbRun.Controls.Add(Me.Label7)
        Me.gbRun.Controls.Add(Me.Label6)
        Me.gbRun.Controls.Add(Me.lblTime)
        Me.gbRun.Controls.Add(Me.lblRunStatus)
        Me.gbRun.Controls.Add(Me.UltraProgressBar2)
        Me.gbRun.Location = New System.Drawing.Point(10, 319)
        Me.gbRun.Name = "gbRun"
        Me.gbRun.Size = New System.Drawing.Size(424, 104)
        Me.gbRun.TabIndex = 74
        Me.gbRun.TabStop = False
        Me.gbRun.Text = "Refrigerant inspection results"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(233, 40)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(30, 13)
        Me.Label7.TabIndex = 47
        Me.Label7.Text = "Time"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(79, 13)
        Me.Label6.TabIndex = 47
        Me.Label6.Text = "Inspection step"
        '
        'lblTime
        '
        Me.lblTime.BackColor = System.Drawing.Color.MintCream
        Me.lblTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTime.Location = New System.Drawing.Point(323, 38)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(61, 21)
        Me.lblTime.TabIndex = 46
        Me.lblTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRunStatus
        '
        Me.lblRunStatus.BackColor = System.Drawing.Color.MintCream
        Me.lblRunStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblRunStatus.Location = New System.Drawing.Point(117, 38)
        Me.lblRunStatus.Name = "lblRunStatus"
        Me.lblRunStatus.Size = New System.Drawing.Size(102, 21)
        Me.lblRunStatus.TabIndex = 45
        Me.lblRunStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(106, 4)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(33, 20)
        Me.NumericUpDown1.TabIndex = 75
        Me.NumericUpDown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(76, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(31, 13)
        Me.Label4.TabIndex = 76
        Me.Label4.Text = "단계"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.SystemColors.Info
        Me.Panel2.Controls.Add(Me.Button4)
        Me.Panel2.Controls.Add(Me.Button3)
        Me.Panel2.Controls.Add(Me.Button2)
        Me.Panel2.Controls.Add(Me.NumericUpDown2)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.NumericUpDown1)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Location = New System.Drawing.Point(10, 438)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(314, 36)
        Me.Panel2.TabIndex = 77
        Me.Panel2.Visible = False
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(251, 3)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(54, 25)
        Me.Button4.TabIndex = 78
        Me.Button4.Text = "통신"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(196, 3)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(50, 25)
        Me.Button3.TabIndex = 77
        Me.Button3.Text = "실외기"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(146, 3)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(46, 25)
        Me.Button2.TabIndex = 77
        Me.Button2.Text = "실내기"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Location = New System.Drawing.Point(38, 4)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(33, 20)
        Me.NumericUpDown2.TabIndex = 75
        Me.NumericUpDown2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(31, 13)
        Me.Label3.TabIndex = 76
        Me.Label3.Text = "결과"
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'frmRef
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(445, 477)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.gbRun)
        Me.Controls.Add(Me.gbRef)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmRef"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Refrigerant Detect"
        Me.gbRef.ResumeLayout(False)
        Me.gbRef.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbRun.ResumeLayout(False)
        Me.gbRun.PerformLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents gbRef As System.Windows.Forms.GroupBox
    Friend WithEvents UltraProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnPipe As System.Windows.Forms.Button
    Friend WithEvents btnEEPData As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Result1 As SSim.Result
    Friend WithEvents PipeResult1 As SSim.PipeResult
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents gbRun As System.Windows.Forms.GroupBox
    Friend WithEvents lblRunStatus As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents chkPipe As System.Windows.Forms.CheckBox

End Class
