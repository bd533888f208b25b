''' <summary>
''' A user channel entry of clsOption.User. It carries no fields; the options file keeps one empty
''' element per entry.
''' </summary>
Public Class strtUserChannel
End Class
