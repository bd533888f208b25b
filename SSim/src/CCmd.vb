''' <summary>
''' Builds 14-byte command frames in OutData in one of two ways. One constructor uses an address,
''' fan grade, setpoint, run mode and run flag. The other builds one of two fixed request frames
''' chosen by a mode string. Every frame built carries in byte 12 the XOR of bytes 1 to 11, the same
''' rule CArg checks on received frames. CmdString renders OutData as space-separated hex for
''' display.
''' </summary>
Public Class CCmd

    ''' <summary>자몽 Value</summary>
    Public Addr As Integer
    Public AfGrade As Integer
    Public SetDb As Integer
    Public RunMode As Integer
    Public IsRun As Boolean
    Public OutData(13) As Byte
    Public Success As Boolean

    ''' <summary>제어기 Value</summary>
    Public IsTrigger As Boolean
    Public Sender As String = ""
    Public Receiver As String = ""
    Public Mode As String = ""
    Public Request As String

    Enum enmRunMode
        자동
        냉방
        제습
        송풍
        난방
    End Enum

    Enum enmAf
        자동
        미풍
        약풍
        강풍
    End Enum

    Public Sub New(ByVal Addr As Integer, ByVal grade As enmAf, ByVal SetDb As Integer, ByVal RunMode As enmRunMode, ByVal IsRun As Boolean)
        Me.Addr = Addr
        Me.AfGrade = grade
        Me.SetDb = SetDb
        Me.RunMode = RunMode
        Me.IsRun = IsRun

        Dim b As Byte, RunByte As Byte
        Dim rtu1 As Byte, rtu2 As Byte
        Select Case grade
            Case enmAf.자동 : rtu1 = 0
            Case enmAf.미풍 : rtu1 = 2
            Case enmAf.약풍 : rtu1 = 4
            Case enmAf.강풍 : rtu1 = 5
        End Select
        ' The fan code sits in the top three bits and SetDb in the low five: grade 약풍 (4) with
        ' SetDb 24 gives 4 << 5 = 128, plus 24 = 152 (&H98). The sum must stay within 0 to 255, or
        ' the conversion back to Byte throws.
        rtu1 = CByte(rtu1 << 5) + SetDb
        Select Case RunMode
            ' The mode byte is &H80 plus the enum's position, so 냉방 gives &H81.
            Case enmRunMode.자동 : rtu2 = &H80
            Case enmRunMode.냉방 : rtu2 = &H81
            Case enmRunMode.제습 : rtu2 = &H82
            Case enmRunMode.송풍 : rtu2 = &H83
            Case enmRunMode.난방 : rtu2 = &H84
        End Select
        If Me.IsRun = True Then
            RunByte = &HF4
        Else
            RunByte = &H34
        End If

        If IsRun = True Then
            OutData(0) = &H32
            OutData(1) = &HD0
            ' CByte(Addr) throws for addresses outside 0 to 255.
            OutData(2) = CByte(Addr)
            OutData(3) = &HB0
            OutData(4) = &H1F
            OutData(5) = &H14

            OutData(6) = rtu1
            OutData(7) = rtu2
            OutData(8) = RunByte
            OutData(9) = &H21
            OutData(10) = &H0
            OutData(11) = &H0

            b = OutData(1)
            For i As Integer = 2 To 11
                b = b Xor OutData(i)
            Next
            OutData(12) = b
            OutData(13) = &H34
        Else
            ' In the stop frame only the address byte varies; bytes 5 to 8 are fixed whatever the
            ' grade, SetDb and RunMode were.
            OutData(0) = &H32
            OutData(1) = &HD0
            OutData(2) = CByte(Addr)
            OutData(3) = &HB0
            OutData(4) = &H1F
            OutData(5) = &H0

            OutData(6) = &HB2
            OutData(7) = &H81
            OutData(8) = &HC4
            OutData(9) = &H21
            OutData(10) = &H0
            OutData(11) = &H0

            b = OutData(1)
            For i As Integer = 2 To 11
                b = b Xor OutData(i)
            Next
            OutData(12) = b
            OutData(13) = &H34
        End If
    End Sub

    ''' <summary>
    ''' Fills OutData only for Mode "D1" or "C6"; any other mode leaves all 14 bytes zero and
    ''' Receiver empty. Byte 2 carries &amp;HC8, the same value Sender holds as text.
    ''' </summary>
    Public Sub New(ByVal Request As String, ByVal Mode As String)
        Me.IsTrigger = True : Me.Sender = "C8"
        Me.Mode = Mode
        Me.Request = Request

        Dim b As Byte
        Select Case Mode
            Case "D1"
                Receiver = "AD"
                OutData(0) = &H32 : OutData(1) = &HD0
                OutData(2) = &HC8 : OutData(3) = &HD1
                OutData(4) = &HD2 : OutData(5) = &H0
                OutData(6) = &H0 : OutData(7) = &H0
                OutData(8) = &H0 : OutData(9) = &H0
                OutData(10) = &H0 : OutData(11) = &H0
                b = OutData(1)
                For i As Integer = 2 To 11
                    b = b Xor OutData(i)
                Next
                OutData(12) = b : OutData(13) = &H34
            Case "C6"
                Receiver = "D0"
                OutData(0) = &H32 : OutData(1) = &HD0
                OutData(2) = &HC8 : OutData(3) = &HC6
                OutData(4) = &H0 : OutData(5) = &HD2
                OutData(6) = &H5 : OutData(7) = &H0
                OutData(8) = &H0 : OutData(9) = &H0
                OutData(10) = &H0 : OutData(11) = &H0
                b = OutData(1)
                For i As Integer = 2 To 11
                    b = b Xor OutData(i)
                Next
                OutData(12) = b : OutData(13) = &H34
        End Select
    End Sub

    ''' <summary>
    ''' Returns the XOR of OutData(1) through OutData(11), the value the constructors store in
    ''' OutData(12).
    ''' </summary>
    Private Function CheckSum(ByVal buff() As Byte) As Byte
        Dim Bu As Byte = OutData(1)
        For i As Integer = 2 To 11
            Bu = Bu Xor OutData(i)
        Next
        Return Bu
    End Function

    Public Function CmdString() As String
        Dim txt As String = ""
        ' Hex does not pad, so a zero byte prints as "0" rather than "00". Every byte, the last
        ' included, is followed by a space.
        txt = Hex(OutData(0)) & " "
        For i As Integer = 1 To 13
            txt &= Hex(OutData(i)) & " "
        Next
        CmdString = txt
    End Function
End Class
