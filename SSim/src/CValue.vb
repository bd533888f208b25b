''' <summary>
''' One measured or calculated quantity of a unit, read and written through value.
''' </summary>
Public Class CValue
    Public value As Double
End Class
