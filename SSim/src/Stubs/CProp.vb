' Stand-in for the refrigerant property engine (CProp), which is not available. It knows only
' R410a: the saturation temperature from the host's Tsat(P) polynomial and liquid and vapour
' densities from simple fits.
Imports TalbeNia.[Shared]

Public Class CProp
    Public Name As String

    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub

    ''' <summary>Saturation temperature in °C at P in kgf/cm²g; 27.1 gives about 45.3.</summary>
    Public Function Tsat(ByVal P As Double) As Double
        Return New HighPressure().GetPressTemp(P)
    End Function

    ''' <summary>Saturated liquid density in kg/m³ at T in °C; 40 gives about 980.</summary>
    Public Function LiquidDensity(ByVal T As Double) As Double
        Return 1172 - 4.8 * T
    End Function

    ''' <summary>Saturated vapour density in kg/m³ at T in °C; 40 gives about 103.</summary>
    Public Function VaporDensity(ByVal T As Double) As Double
        Return 30.6 * Math.Exp(0.0303 * T)
    End Function
End Class
