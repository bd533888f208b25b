''' <summary>
''' Process-wide shared state: options, an emulator flag, a CProp for "R410a", and folder paths
''' ending in a backslash.
''' </summary>
Public Class DalriNor

    Public Shared opt As New clsOption
    Public Shared Emulator As Boolean = False
    Public Shared CurRef As New CProp("R410a")

    Public Shared AppPath As String = My.Application.Info.DirectoryPath & "\"
    Public Shared BinPath As String = My.Application.Info.DirectoryPath & "\bin\"

End Class
