''' <summary>
''' One indoor unit: its key (1 for the first unit), its model family code and capacity (W), the
''' matched database node and the averaged temperatures in °C.
''' </summary>
Public Class CIdUnit
    Public Key As Integer
    Public ProjectCode As Integer
    Public OptionCode As Integer
    Public Item As CXNode

    Public TDb, Tevapin, Tevapout As New CValue

    ' Emulator test values.
    Public RequestCapa, TSetDb, Tsh, AirDirection, FanSpeed, EEVStep, IsRun, IsOverload, IsAuto, IsDefrost, IsAirflow, IsDehum, IsCooling, IsHeating As New CValue

    Public Sub New(ByVal key As Integer)
        Me.Key = key
    End Sub
End Class
