''' <summary>
''' CCmd builds 14-byte frames and CArg checks them, from the 28 hex characters a port read gives.
''' </summary>
Public Class FrameTests
    ''' <summary>
    ''' Turns each byte into two uppercase hex digits, so a 14-byte frame becomes the 28-character
    ''' text CArg parses.
    ''' </summary>
    Private Shared Function HexOf(ByVal data() As Byte) As String
        Return String.Concat(data.Select(Function(b) b.ToString("X2")))
    End Function

    <Fact>
    Public Sub ControlFrameIsReadBackByCArg()
        Dim cmd As New CCmd(&H0, CCmd.enmAf.약풍, 20, CCmd.enmRunMode.냉방, True)
        Dim arg As New CArg(HexOf(cmd.OutData))

        Assert.True(arg.Valid)
        Assert.Equal("D0", arg.Sender)
        Assert.Equal(0, arg.ReceivAddr())
        Assert.Equal("B0", arg.Mode)
        Assert.Equal(New Byte() {&H1F, &H14, &H94, &H81, &HF4, &H21, 0, 0}, arg.Data)
    End Sub

    <Fact>
    Public Sub RequestFrameGoesFromTheToolToItsReceiver()
        Dim cmd As New CCmd("", "C6")
        Dim arg As New CArg(HexOf(cmd.OutData))
        Assert.True(arg.Valid)
        Assert.Equal("D0", cmd.Receiver)
        ' The frame's sender address is the command's Receiver text read as hex, so "D0" gives
        ' 208.
        Assert.Equal(&HD0, arg.SendAddr())
        Assert.Equal("C6", arg.Mode)
    End Sub

    <Fact>
    Public Sub StopFrameCarriesFixedBytes()
        Dim cmd As New CCmd(&H1, CCmd.enmAf.강풍, 30, CCmd.enmRunMode.난방, False)
        ' With the last argument False, bytes 5 to 8 are compared against fixed values, whatever
        ' fan, temperature and mode were passed.
        Assert.Equal(New Byte() {&H0, &HB2, &H81, &HC4}, cmd.OutData.Skip(5).Take(4).ToArray())
        Assert.True(New CArg(HexOf(cmd.OutData)).Valid)
    End Sub

    <Fact>
    Public Sub DamagedOrShortFrameIsRejected()
        Dim data() As Byte = New CCmd(&H0, CCmd.enmAf.자동, 24, CCmd.enmRunMode.자동, True).OutData
        ' Flipping the lowest bit of one byte must make CArg reject the frame.
        data(6) = data(6) Xor &H1
        Assert.False(New CArg(HexOf(data)).Valid)
        ' Six hex characters, only three bytes, are too short to count as a frame.
        Assert.False(New CArg("32D020").Valid)
    End Sub
End Class
