' Parses one received frame, given as hex digit pairs, into named fields and checks its XOR
' checksum. The constructor fills buffStr for any string of 28 or more characters, but fills the
' named fields only when the checksum matches, so callers should check Valid first. Clone copies
' every field, and SaveResult appends the raw byte fields to a log.
Imports System.IO
Imports System.Text
Public Class CArg
    Public ReceiveTime As Integer
    Public Head As String
    Public Tail As String
    Public Sender As String
    Public Receiver As String
    Public Mode As String
    Public ChkSumStr As String
    Public DataStr(7) As String
    Public Data(7) As Byte
    Public Valid As Boolean

    Public buffStr(13) As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal cmd As String)
        Dim buff(13) As Byte
        Dim i As Integer
        ' Fewer than 28 characters cannot hold 14 two-digit bytes, so Valid stays False and no
        ' field is filled.
        If cmd.Length < 28 Then
            Valid = False
        Else
            With Me
                For i = 0 To 13
                    buffStr(i) = Mid(cmd, i * 2 + 1, 2)
                    buff(i) = Val("&H" & buffStr(i))
                Next

                ' The checksum spans bytes 1 to 11 only: if they XOR to &H5A, the frame passes
                ' only when byte 12 is &H5A.
                Dim b As Byte = buff(1)
                For i = 2 To 11
                    b = b Xor buff(i)
                Next

                ' A zero XOR is rejected whatever byte 12 holds, and the constructor ends with
                ' only buffStr filled.
                If b = 0 Then
                    Valid = False
                Else
                    If buff(12) = b Then
                        Valid = True
                    Else
                        Valid = False
                        Exit Sub
                    End If

                    .ReceiveTime = My.Computer.Clock.TickCount
                    .Head = Left(cmd, 2)
                    ' Byte 13, whatever follows it in the string.
                    .Tail = Mid(cmd, 27, 2)
                    ' Byte 1 is the sender, byte 2 the receiver, byte 3 the mode and bytes 4 to 11
                    ' the data.
                    .Sender = Mid(cmd, 3, 2)
                    .Receiver = Mid(cmd, 5, 2)
                    .Mode = Mid(cmd, 7, 2)
                    For i = 0 To 7
                        .DataStr(i) = Mid(cmd, i * 2 + 9, 2)
                        .Data(i) = Val("&H" & .DataStr(i))
                    Next
                    .ChkSumStr = Mid(cmd, 25, 2)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' buffStr is copied too, so SaveResult on a clone writes the same fields.
    ''' </summary>
    Public Function Clone() As CArg
        Dim RST As New CArg
        With RST
            .ReceiveTime = Me.ReceiveTime
            .Head = Me.Head
            .Tail = Me.Tail
            .Sender = Me.Sender
            .Receiver = Me.Receiver
            .Mode = Me.Mode
            .ChkSumStr = Me.ChkSumStr
            Dim i As Integer
            For i = 0 To 7
                .DataStr(i) = Me.DataStr(i)
                .Data(i) = Me.Data(i)
            Next
            .Valid = Me.Valid
            .buffStr = CType(Me.buffStr.Clone(), String())
        End With
        Return RST
    End Function

    Public Function SendAddr() As Int16
        Return CShort(Val("&H" & Me.Sender))
    End Function

    Public Function ReceivAddr() As Int16
        Return CInt(Val("&H" & Me.Receiver))
    End Function

    ''' <summary>
    ''' Appends one line: the current time followed by the 14 buffStr fields. An empty filename
    ''' writes nothing, and any I/O error is swallowed.
    ''' </summary>
    Public Sub SaveResult(ByVal filename As String)
        If filename = "" Then Exit Sub
        Try

            Dim writer As StreamWriter
            Dim fs As New FileStream(filename, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
            writer = New StreamWriter(fs, Encoding.UTF8)
            Dim txt As String = Now.ToString & ", "

            For i As Integer = 0 To buffStr.Length - 1
                txt &= ", " & buffStr(i)
            Next

            writer.WriteLine(txt)
            writer.Close()
        Catch ex As Exception
        End Try
    End Sub

End Class
