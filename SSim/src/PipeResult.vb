''' <summary>
''' Shows the refrigerant charge results and the pipes of one connection. The constructor maps four
''' designer labels into lblDOE and seven pipe displays into lstpipe, reads the UI culture once, and
''' writes captions in Korean when that culture is "ko" and in English otherwise. Display fills the
''' charge figures from a CDVMData and sets the judgement label from the simulation verdict, while
''' SetPipe fills the pipe rows. Both methods index the arrays, so the constructor must run first.
''' </summary>
Public Class PipeResult
    Dim lblDOE(3) As Label
    Dim lstpipe(6) As lstPipeDisplay
    Dim IsJudgeSC As CI.enmJudgeSC
    Dim IsJudgeDOE As CI.enmJudgeDOE
    Dim IsJudgeSim As CI.enmJudgeDOE
    Dim language As Globalization.CultureInfo
    Sub Display(ByVal dvm As CDVMData, ByVal issc As CI.enmJudgeSC, ByVal isdoe As CI.enmJudgeDOE, ByVal issim As CI.enmJudgeDOE)
        Me.IsJudgeSC = issc
        Me.IsJudgeDOE = isdoe
        Me.IsJudgeSim = issim

        With dvm
            Me.lblTotalRef.Text = .SetRefCharge.value.ToString("0.000")
            Me.lblRefCalc.Text = .RefCharge.value.ToString("0.00")
            Me.lblRefRatio.Text = .RefRatio.value.ToString("0.00")
            DalriNor.opt.SetRef = .SetRefCharge.value
            ' The first OdCount per-unit labels get a charge, and the rest show "--". For example,
            ' with OdCount = 2, lblDOE(0) and lblDOE(1) get values and lblDOE(2) and lblDOE(3)
            ' show "--".
            For i As Integer = 0 To .OdCount - 1
                Me.lblDOE(i).Text = .MdlList(i).RefCharge.value.ToString("0.00 kg")
            Next
            For i As Integer = .OdCount To 3
                Me.lblDOE(i).Text = "--"
            Next
            Me.lblPipe.Text = .RefChargePipe.value.ToString("0.00 kg")
            Me.lblIndoor.Text = .RefChargeIndoor.value.ToString("0.00 kg")
            Me.lblTotalRef.Text = .SetRefCharge.value.ToString("0.00 kg")
            Me.lblRefCalc.Text = .RefCharge.value.ToString("0.00 kg")
            Me.lblRefRatio.Text = .RefRatio.value.ToString("0.0") + " %"
            ' This default text stays if the verdict matches none of the cases below, and in that
            ' case the back colour is left as it was.
            Me.lblJudgement.Text = IIf(language.ToString = "ko", "적정", "Titration")
            ' Only the simulation verdict decides the shown judgement and its colour.
            Select Case IsJudgeSim
                Case CI.enmJudgeDOE.부족
                    Me.lblJudgement.Text = IIf(language.ToString = "ko", "부족", "Shortage")
                    Me.lblJudgement.BackColor = lblNGColor.BackColor
                Case CI.enmJudgeDOE.적정
                    Me.lblJudgement.Text = IIf(language.ToString = "ko", "적정", "Titration")
                    Me.lblJudgement.BackColor = lblOKColor.BackColor
                Case CI.enmJudgeDOE.과다
                    Me.lblJudgement.Text = IIf(language.ToString = "ko", "과다", "Plethora")
                    Me.lblJudgement.BackColor = Color.Blue
            End Select
        End With


    End Sub
    Sub New()
        ' 이 호출은 디자이너에 필요합니다.

        InitializeComponent()
        Me.lblDOE(0) = lblDOE1
        Me.lblDOE(1) = lblDOE2
        Me.lblDOE(2) = lblDOE3
        Me.lblDOE(3) = lblDOE4
        Me.lstpipe(0) = LstPipeDisplay2
        Me.lstpipe(1) = LstPipeDisplay3
        Me.lstpipe(2) = LstPipeDisplay4
        Me.lstpipe(3) = LstPipeDisplay5
        Me.lstpipe(4) = LstPipeDisplay6
        Me.lstpipe(5) = LstPipeDisplay7
        Me.lstpipe(6) = LstPipeDisplay8
        Me.language = System.Threading.Thread.CurrentThread.CurrentUICulture
        If language.ToString = "ko" Then
            Label5.Text = "결과"
            Label7.Text = "판정"
            Label44.Text = "배관"
            Label46.Text = "실내기"
            Label3.Text = "충진량"
            Label2.Text = "계산량"
            Label1.Text = "비율"

        Else
            Label5.Text = "Result"
            Label7.Text = "Judgement"
            Label44.Text = "Pipe"
            Label46.Text = "Indoor"
            Label3.Text = "Standard"
            Label2.Text = "Calculation"
            Label1.Text = "Ratio"
        End If
    End Sub

    ''' <summary>
    ''' Rows are filled with liquid pipes first and then gas pipes, with one index running across
    ''' both. For example, 2 liquid and 3 gas pipes give rows 0–1 marked "L", rows 2–4 marked "G",
    ''' and rows 5–6 hidden.
    ''' </summary>
    Public Sub SetPipe(ByVal conn As CXNode)
        Dim index As Integer
        Dim lpipe As CXNode = conn("liquid")
        Dim gpipe As CXNode = conn("gas")
        Dim pipelist As New List(Of CXPipe)

        If (lpipe IsNot Nothing) Then
            For Each p As CXPipe In lpipe.Pipes
                pipelist.Add(p)
                Me.lstpipe(index).Visible = True
                Me.lstpipe(index).SetPipe(p)
                Me.lstpipe(index).Line = "L"
                index = index + 1
            Next
        End If

        If (gpipe IsNot Nothing) Then

            For Each p As CXPipe In gpipe.Pipes
                pipelist.Add(p)
                Me.lstpipe(index).Visible = True

                Me.lstpipe(index).SetPipe(p)
                Me.lstpipe(index).Line = "G"
                index = index + 1
            Next
        End If

        ' Hides the unused rows so that rows shown by an earlier call with more pipes do not stay
        ' visible.
        For i As Integer = index To 6
            Me.lstpipe(i).Visible = False
        Next
    End Sub

End Class
