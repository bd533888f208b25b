''' <summary>
''' The outcome frmRef.Result reports to the host.
''' </summary>
Public Enum enmResult
    NotCalculated
    Shortage
    Titration
    Plethora
    NotExcuted
    Indeterminate
End Enum
