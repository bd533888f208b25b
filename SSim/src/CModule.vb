''' <summary>
''' One outdoor module: its codes, the averaged readings (pressures in kgf/cm²g, temperatures in
''' °C) and what the condenser simulation and Calc derive from them.
''' </summary>
Public Class CModule
    Public ProjectCode As Integer
    Public OptionCode As Integer

    ''' <summary>Compressor speeds: BLDC1, BLDC2, INV.</summary>
    Public Hz() As CValue = {New CValue, New CValue, New CValue}
    Public Pdis, Psuc, Tsuction, Tcondout, Db, Tliquid, Td1, Td2 As New CValue

    ''' <summary>Set by CCondSim: the condenser's charge in kg and its liquid share (0 to 1).</summary>
    Public CondCharge, LiquidRatio As New CValue
    ''' <summary>Set by CDVMData.Calc: the module's estimated charge in kg.</summary>
    Public RefCharge As New CValue

    ' Emulator test values.
    Public RunStatus, RefCode, DefrostStep, Capacity, Td3, ct1, ct2, ct3, Ttop1, Ttop2, Ttop3, Tipm1, Tipm2, Tdsh1, Tdsh2 As New CValue
    Public EEV1, EEV2, ESCEEV, HREEV, FanStep, EVI_IN, EVI_OUT As New CValue
    Public Freq_지시1, Freq_목표1, Freq_현재1, Freq_지시2, Freq_목표2, Freq_현재2 As New CValue
    Public Tcondmid, Toil, Tbalance, CompRatio, IsConverse, Interval, IsARV, IsRefChaging As New CValue
    Public bhCompRatio, bhPdis, bhPsuc, bhTdis, bhIPM, bhFrost, bhTotalCurrent, bhMaxCurrent, bhDSH As New CValue

    ''' <summary>The matched database node, its condenser model and its compressor nodes.</summary>
    Public Xnode As CXNode
    Public Cond As CHxSim
    Public CompList As New List(Of CXNode)

    Public Sub SetXnode(ByVal node As CXNode)
        Xnode = node
    End Sub

    Public Sub SetCond(ByVal hx As CHxSim)
        Cond = hx
    End Sub
End Class
