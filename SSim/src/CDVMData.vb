''' <summary>
''' The connected system: its outdoor modules, indoor units and connecting pipes, with the charge
''' totals Calc derives from them. Charges are in kg.
''' </summary>
Public Class CDVMData
    Public OdCount As Integer
    Public IDCount As Integer

    ''' <summary>One slot per outdoor module, as many as the host reports outdoor units for.</summary>
    Public MdlList() As CModule = {New CModule, New CModule, New CModule, New CModule}
    Public IdList As New List(Of CIdUnit)
    Public PipeList As New List(Of CPipeGroup)

    ''' <summary>SetRefCharge is the standard charge; the others are what Calc estimates.</summary>
    Public SetRefCharge, RefCharge, RefRatio, RefChargePipe, RefChargeIndoor, RefDOESim As New CValue

    ' Emulator test values.
    Public TotalLiquid, TotalSc, PdAve, PsAve, TdAve, TsAve, OilReturnTime, DefrostTime1, DefrostTime2, OilBalanceTime, Capa, TargetPres, RunMode, RunCapaSource As New CValue

    ''' <summary>
    ''' Each module holds its condenser charge from the last simulation plus its compressors' stored
    ''' charge; pipes hold refratio times length; indoor units hold their stored charge. RefRatio is
    ''' the estimated charge as a percentage of SetRefCharge, and RefDOESim the modules' mean
    ''' condenser liquid share in percent.
    ''' </summary>
    Public Sub Calc()
        RefChargePipe.value = 0
        For Each grp As CPipeGroup In PipeList
            For Each assy As CXNode In grp.Item.Nodes
                For Each p As CXPipe In assy.Pipes
                    RefChargePipe.value += p.refratio * p.length
                Next
            Next
        Next

        RefChargeIndoor.value = 0
        For Each Idu As CIdUnit In IdList
            If Idu.Item IsNot Nothing Then RefChargeIndoor.value += Idu.Item.SetRefCharge
        Next

        RefCharge.value = RefChargePipe.value + RefChargeIndoor.value
        RefDOESim.value = 0
        For i As Integer = 0 To OdCount - 1
            With MdlList(i)
                .RefCharge.value = .CondCharge.value
                For Each comp As CXNode In .CompList
                    .RefCharge.value += comp.SetRefCharge
                Next
                RefCharge.value += .RefCharge.value
                RefDOESim.value += .LiquidRatio.value * 100 / OdCount
            End With
        Next
        RefRatio.value = RefCharge.value / SetRefCharge.value * 100
    End Sub
End Class
