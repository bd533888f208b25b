<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgPipe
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
        Me.grdPipe = New System.Windows.Forms.DataGridView
        Me.colLine = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.colDia = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.colLen = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colRatio = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.grdPipe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdPipe
        '
        Me.grdPipe.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLine, Me.colDia, Me.colLen, Me.colRatio})
        Me.grdPipe.Location = New System.Drawing.Point(12, 12)
        Me.grdPipe.Name = "grdPipe"
        Me.grdPipe.RowHeadersWidth = 24
        Me.grdPipe.Size = New System.Drawing.Size(376, 206)
        Me.grdPipe.TabIndex = 0
        '
        'colLine
        '
        Me.colLine.HeaderText = "Line"
        Me.colLine.Items.AddRange(New Object() {"liquid", "gas"})
        Me.colLine.Name = "colLine"
        Me.colLine.Width = 80
        '
        'colDia
        '
        Me.colDia.HeaderText = "Diameter"
        Me.colDia.Name = "colDia"
        Me.colDia.Width = 80
        '
        'colLen
        '
        Me.colLen.HeaderText = "Length (m)"
        Me.colLen.Name = "colLen"
        Me.colLen.Width = 80
        '
        'colRatio
        '
        Me.colRatio.HeaderText = "kg/m"
        Me.colRatio.Name = "colRatio"
        Me.colRatio.Width = 80
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(232, 228)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 25)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(313, 228)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'dlgPipe
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(400, 263)
        Me.Controls.Add(Me.grdPipe)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgPipe"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Pipe Info."
        CType(Me.grdPipe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grdPipe As System.Windows.Forms.DataGridView
    Friend WithEvents colLine As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colDia As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colLen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRatio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
