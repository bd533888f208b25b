' Stand-in for the condenser simulation engine (CCondSim), which is not available. For each
' outdoor module it takes the liquid share of the condenser as its subcooling (Tsat(Pdis) -
' Tcondout) over the condensing-to-air difference (Tsat(Pdis) - Db), times the fin factor of
' mdlCorr, kept within 0 to 1; the condenser charge is its volume filled with R410a liquid at that
' share and vapour for the rest (CProp densities at Tsat).
Imports System.ComponentModel
Imports System.Xml.Serialization

''' <summary>
''' The condenser model of a database node: internal volume in litres and fin type.
''' </summary>
Public Class CHxSim
    <XmlAttribute()> Public Volume As Single
    <XmlAttribute()> Public Fin As String
End Class

Public Class CCondSim
    Public Name As String
    Private dvm As CDVMData
    Private WithEvents Worker As New BackgroundWorker

    ''' <summary>
    ''' Raised on the thread that called RunAsync, so a window's handler may touch its controls.
    ''' </summary>
    Public Event SimulCompleted(ByVal sender As Object, ByVal dvm As CDVMData)

    Public Sub New(ByVal dvm As CDVMData, ByVal name As String)
        Me.dvm = dvm
        Me.Name = name
    End Sub

    Public Sub RunAsync()
        Worker.RunWorkerAsync()
    End Sub

    Private Sub Worker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles Worker.DoWork
        For i As Integer = 0 To dvm.OdCount - 1
            Simulate(dvm.MdlList(i))
        Next
    End Sub

    Private Sub Worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        RaiseEvent SimulCompleted(Me, dvm)
    End Sub

    Private Sub Simulate(ByVal Mdl As CModule)
        Dim prop As CProp = DalriNor.CurRef
        Dim Tc As Double = prop.Tsat(Mdl.Pdis.value)
        Dim factor As Double = 1
        Dim volume As Double = 0
        If Mdl.Cond IsNot Nothing Then
            factor = mdlCorr.FinFactor(Mdl.Cond.Fin)
            volume = Mdl.Cond.Volume
        End If

        Dim x As Double = (Tc - Mdl.Tcondout.value) / (Tc - Mdl.Db.value) * factor
        x = Math.Min(1, Math.Max(0, x))
        Mdl.LiquidRatio.value = x
        Mdl.CondCharge.value = volume / 1000 * (x * prop.LiquidDensity(Tc) + (1 - x) * prop.VaporDensity(Tc))
    End Sub
End Class
