' Shows a result panel whose four labels and check boxes are reset from a CDVMData and whose
' judgement label is colored and worded by the simulation verdict. The constructor fills the
' control arrays and records the UI culture, which Display then reads, so Display must run only
' after construction. Double-clicking the judgement label opens frmJudge behind an input check and
' can replace the shared DalriNor.opt.
Imports System.Threading

Public Class Result

    ''' <summary>
    ''' Index 0 to 3 map to the designer controls 1 to 4, filled in the constructor.
    ''' </summary>
    Private lblDOE(3) As Label
    Private chkMDL(3) As CheckBox

    Dim IsJudgeSC As CI.enmJudgeSC
    Dim IsJudgeDOE As CI.enmJudgeDOE
    Dim IsJudgeSim As CI.enmJudgeDOE

    Dim language As Globalization.CultureInfo

    Public Sub Display(ByVal dvm As CDVMData, ByVal issc As CI.enmJudgeSC, ByVal isdoe As CI.enmJudgeDOE, ByVal issim As CI.enmJudgeDOE)

        IsJudgeSC = issc
        IsJudgeDOE = isdoe
        IsJudgeSim = issim

        With dvm

            DalriNor.opt.SetRef = CSng(.SetRefCharge.value)

            ' With OdCount = 2, boxes 0 and 1 are checked and boxes 2 and 3 are cleared; every
            ' label is emptied either way.
            For i As Integer = 0 To .OdCount - 1
                lblDOE(i).Text = ""
                chkMDL(i).Checked = True
            Next
            For i As Integer = .OdCount To 3
                lblDOE(i).Text = ""
                chkMDL(i).Checked = False
            Next

            ' Default text, kept with the current color if IsJudgeSim matches no case below.
            lblJudgement.Text = IIf(language.ToString = "ko", "적정", "Titration")

            Select Case IsJudgeSim
                Case CI.enmJudgeDOE.부족
                    lblJudgement.Text = IIf(language.ToString = "ko", "부족", "Shortage")
                    lblJudgement.BackColor = lblNGColor.BackColor
                Case CI.enmJudgeDOE.적정
                    lblJudgement.Text = IIf(language.ToString = "ko", "적정", "Titration")
                    lblJudgement.BackColor = lblOKColor.BackColor
                Case CI.enmJudgeDOE.과다
                    lblJudgement.Text = IIf(language.ToString = "ko", "과다", "Plethora")
                    lblJudgement.BackColor = Color.Blue
            End Select

        End With

    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Done after InitializeComponent, since the designer controls exist only from that call
        ' on.
        lblDOE(0) = lblDOE1
        lblDOE(1) = lblDOE2
        lblDOE(2) = lblDOE3
        lblDOE(3) = lblDOE4

        chkMDL(0) = CheckBox1
        chkMDL(1) = CheckBox2
        chkMDL(2) = CheckBox3
        chkMDL(3) = CheckBox4

        ' CultureInfo.ToString gives the culture name, so only the neutral "ko" matches, not a
        ' regional name such as "ko-KR".
        language = Thread.CurrentThread.CurrentUICulture
        If language.ToString = "ko" Then
            Label5.Text = "결과"
            Label7.Text = "판정"
        Else
            Label5.Text = "Result"
            Label7.Text = "Judgement"
        End If
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub lblJudgement_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblJudgement.DoubleClick
        Dim frm As New frmJudge
        Dim userPW As String

        frm.Display(DalriNor.opt)
        userPW = InputBox("비밀번호 입력", "정보 확인", "")

        ' The dialog opens only when the lowercased entry matches the expected word; otherwise
        ' nothing changes.
        If userPW.ToLower = "cycle" Then
            If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                ' Replaces the shared options wholesale, so later Display calls read the new
                ' SetRef target.
                DalriNor.opt = frm.GetData()

            End If

        End If
        frm.Dispose()
    End Sub
End Class
