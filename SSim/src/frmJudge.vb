''' <summary>
''' Edits the limits that judge the charge without pipes (clsOption.SIMLow and SIMHigh, in the
''' units of RefDOESim).
''' </summary>
Public Class frmJudge
    Private opt As clsOption

    Public Sub New()
        InitializeComponent()
        If System.Threading.Thread.CurrentThread.CurrentUICulture.ToString() = "ko" Then
            Me.Text = "판정"
            lblLow.Text = "부족 기준 (%)"
            lblHigh.Text = "과다 기준 (%)"
            btnCancel.Text = "취소"
        End If
    End Sub

    Public Sub Display(ByVal opt As clsOption)
        Me.opt = opt
        nudLow.Value = CDec(opt.SIMLow)
        nudHigh.Value = CDec(opt.SIMHigh)
    End Sub

    ''' <summary>
    ''' The options given to Display with the limits shown.
    ''' </summary>
    Public Function GetData() As clsOption
        opt.SIMLow = CSng(nudLow.Value)
        opt.SIMHigh = CSng(nudHigh.Value)
        Return opt
    End Function
End Class
