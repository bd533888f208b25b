' Owns a serial port and a BackgroundWorker that is started once the port opens. Received frames
' and finished commands come back as CArg or CCmd progress reports and are re-raised as
' ReadReceived and CommandComplete. Connect must run before any read, Abort asks the worker to
' stop, and the port is closed when the worker finishes. ReadData turns bytes waiting on the port
' into an uppercase hex string, two characters per byte.
Imports System
Imports System.IO.Ports
Imports System.Threading
Public Class CJaMong
    Private SerialPort1 As New SerialPort()
    Private WithEvents BackgroundWorker1 As New System.ComponentModel.BackgroundWorker


    Public Event ReadReceived(ByVal arg As SSim.CArg)
    Public Event CommandComplete(ByVal cmd As SSim.CCmd)

    Public RefTestStartEvent As Boolean = False



    Enum enumLoopFlg
        Traking
        OnComm
    End Enum
    Public LoopFlg As enumLoopFlg

    Private TIMEOUT As Integer = 1000
    Public ReadOnly Property IsOpen As Boolean
        Get
            Return SerialPort1.IsOpen
        End Get
    End Property

    ''' <summary>
    ''' Progress reporting must be enabled here, or ReportProgress throws and the two events are
    ''' never raised.
    ''' </summary>
    Public Sub New(ByVal data As SSim.CDVMData)
        mData = data
        BackgroundWorker1.WorkerSupportsCancellation = True ' 이 옵션을 설정해야 작업 도중 취소가 가능하다.
        BackgroundWorker1.WorkerReportsProgress = True
    End Sub

    Private mName As String
    Private mID As Byte
    Private mData As SSim.CDVMData


    Public WaitingTime As Integer = 5 ' Push 'x' sec.

    Public C8 As CCmdJamong
    Public C9 As CCmdJamong
    Public CA As CCmdJamong
    Public CB As CCmdJamong

    Public OdList As New List(Of CCmdJamong)

    Public swDelay3 As Switch
    Public swCH As Switch
    Public IsControl As Boolean

    ''' <summary>
    ''' Reopens the port with 8 data bits, even parity and one stop bit, then starts the worker. Any
    ''' failure, including starting a worker that is still busy, is shown in a message box and not
    ''' rethrown.
    ''' </summary>
    Public Sub Connect(ByVal PortName As String, ByVal BaudRate As Integer)
        Try

            With SerialPort1
                If .IsOpen = True Then .Close()
                .BaudRate = BaudRate ' 9600, 19200, 115200
                .DataBits = 8
                .StopBits = StopBits.One
                .Parity = Parity.Even
                .DiscardNull = False '// Null String 을 무시하지 않도록.
                .DtrEnable = False
                .PortName = PortName
                .Open()
            End With
            BackgroundWorker1.RunWorkerAsync() ' 작업 시작

        Catch ex As Exception
            MsgBox("인버터 통신 포트 " & PortName & "을 Open 하는중 오류가 발생했습니다.", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "통신 포트 열기 오류")
        End Try
    End Sub

    Public Sub Abort()
        BackgroundWorker1.CancelAsync()
    End Sub

    ''' <summary>
    ''' With Count above 0, polls every millisecond until at least Count bytes are buffered and
    ''' reads exactly that many. If 900 ms pass first, it returns "" and leaves partial data
    ''' buffered. With Count 0 it reads whatever is waiting now, possibly nothing. Bytes 5 and 200
    ''' become "05C8", and any exception yields "".
    ''' </summary>
    Private Function ReadData(Optional ByVal Count As Integer = 0) As String
        Dim Data As String = ""
        Dim TimeoutChecktime As Integer = 900
        Try
            With SerialPort1
                Dim i As Integer, s As String
                Dim buff() As Byte
                Dim Buffered As Integer

                If Count > 0 Then
                    Dim TimeOutCheckStopWatch As New Stopwatch
                    TimeOutCheckStopWatch.Start()
                    While True
                        Buffered = .BytesToRead
                        ' Once Count bytes are buffered, those Count are read; any that follow stay
                        ' for the next read.
                        If Buffered >= Count Then
                            ReDim buff(Count - 1)
                            .Read(buff, 0, Count)  '.BytesToRead가 계속 증가하므로 연결 포트에서 읽어들인 Byte수를 한번 읽어서 설정하여야 합니다.

                            For i = 0 To UBound(buff)
                                s = "00" & Hex(buff(i))
                                Data = Data & Right(s, 2)
                            Next
                            Return Data
                        ElseIf TimeOutCheckStopWatch.ElapsedMilliseconds > TimeoutChecktime Then
                            Return ""
                        Else
                            Thread.Sleep(1)
                        End If

                    End While
                Else
                    Dim ToRead As Integer = .BytesToRead
                    If ToRead > 0 Then
                        ReDim buff(ToRead - 1)
                        .Read(buff, 0, ToRead)

                        For i = 0 To UBound(buff)
                            s = "00" & Hex(buff(i))
                            Data = Data & Right(s, 2)
                        Next
                    End If
                End If
            End With
            Return Data
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Try

            ' ProgressChanged runs on the thread that started the worker when that thread has a
            ' synchronization context, so both events are raised there rather than on the worker
            ' thread.
            If TypeOf e.UserState Is CArg Then
                Dim arg As CArg = CType(e.UserState, CArg)
                RaiseEvent ReadReceived(arg)
            ElseIf TypeOf e.UserState Is CCmd Then
                Dim cmd As CCmd = CType(e.UserState, CCmd)
                RaiseEvent CommandComplete(cmd)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Closing here makes IsOpen False once the worker stops, whether it finished or was
        ' cancelled through Abort.
        SerialPort1.Close()
    End Sub

    Public Sub Dispose()
        SerialPort1.Close()
        SerialPort1.Dispose()
        BackgroundWorker1.Dispose()
    End Sub

End Class

''' <summary>
''' Holds an address and three output byte arrays; OdList and the C8 to CB fields keep instances of
''' it.
''' </summary>
Public Class CCmdJamong
    Public OdAddr As Integer
    Public Out70 As Byte()
    Public Out71 As Byte()
    Public Out72 As Byte()
End Class
