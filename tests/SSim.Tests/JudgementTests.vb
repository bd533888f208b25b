Imports System.Threading

' The window shares DalriNor.opt and the Windows Forms message queue, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' frmRef's judgement of the charge after the condenser simulation, with and without pipes.
''' Without fin data the liquid share is (Tsat(27.1) - Tcondout) / (Tsat(27.1) - Db), Tsat about
''' 45.3: with Db 25.3, Tcondout 35.3 gives 50 %, 39.3 gives 30 % and 31.3 gives 70 %.
''' </summary>
Public Class JudgementTests
    Friend Shared RefDir As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ref")

    ''' <summary>
    ''' A window with the shipped database and pipes whose simulation completes on this thread.
    ''' </summary>
    Friend Shared Function NewForm(ByVal withPipe As Boolean) As frmRef
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim f As New frmRef
        f.dvmDB = CXrDB.Load(IO.Path.Combine(RefDir, "Test.xml"))
        f.ConnPipe = CXNode.Load(IO.Path.Combine(RefDir, "Connecting Pipe.xml"))
        CType(f.Controls.Find("chkPipe", True)(0), CheckBox).Checked = withPipe
        Return f
    End Function

    ''' <summary>
    ''' Pumps messages until the simulation started by GetParameter completes; returns the thread
    ''' SimulCompleted was raised on.
    ''' </summary>
    Friend Shared Function Complete(ByVal f As frmRef) As Integer
        Dim raisedOn As Integer = -1
        AddHandler f.CondSim.SimulCompleted, Sub(s, d) raisedOn = System.Threading.Thread.CurrentThread.ManagedThreadId
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until raisedOn <> -1 OrElse sw.ElapsedMilliseconds > 10000
            Application.DoEvents()
            System.Threading.Thread.Sleep(5)
        Loop
        Assert.NotEqual(-1, raisedOn)
        Return raisedOn
    End Function

    ''' <summary>
    ''' One 10-option module and one FCU of 6000 W through GetParameter(Nothing).
    ''' </summary>
    Friend Shared Function Run(ByVal withPipe As Boolean, ByVal Tcondout As Double, ByRef thread As Integer) As frmRef
        Dim f As frmRef = NewForm(withPipe)
        Dim Mdl As New CModule
        Mdl.ProjectCode = 81
        Mdl.OptionCode = 10
        Mdl.Pdis.value = 27.1
        Mdl.Db.value = 25.3
        Mdl.Tcondout.value = Tcondout
        f.dvmData.MdlList(0) = Mdl
        f.dvmData.OdCount = 1
        Dim Idu As New CIdUnit(1)
        Idu.ProjectCode = 51
        Idu.OptionCode = 6000
        f.dvmData.IdList.Add(Idu)

        f.GetParameter(Nothing)
        thread = Complete(f)
        Return f
    End Function

    Private Shared Function Judgement(ByVal withPipe As Boolean, ByVal Tcondout As Double) As String
        Dim thread As Integer
        Dim f As frmRef = Run(withPipe, Tcondout, thread)
        Return f.Controls.Find(If(withPipe, "PipeResult1", "Result1"), True)(0).Controls("lblJudgement").Text
    End Function

    <Theory>
    <InlineData(35.3, "Titration")>
    <InlineData(39.3, "Shortage")>
    <InlineData(31.3, "Plethora")>
    Public Sub WithPipesJudgesTheChargeRatio(ByVal Tcondout As Double, ByVal expected As String)
        DalriNor.opt = New clsOption
        Assert.Equal(expected, Judgement(True, Tcondout))
    End Sub

    <Theory>
    <InlineData(35.3, "Titration")>
    <InlineData(39.3, "Shortage")>
    <InlineData(31.3, "Plethora")>
    Public Sub WithoutPipesJudgesTheLiquidShareAgainstTheOptions(ByVal Tcondout As Double, ByVal expected As String)
        DalriNor.opt = New clsOption
        Assert.Equal(expected, Judgement(False, Tcondout))
    End Sub

    <Fact>
    Public Sub SimulationCompletesOnTheWindowThreadWithTheChargeFigures()
        DalriNor.opt = New clsOption
        Dim thread As Integer
        Dim f As frmRef = Run(True, 35.3, thread)
        Assert.Equal(System.Threading.Thread.CurrentThread.ManagedThreadId, thread)
        With f.dvmData
            ' Standard: module 6 + pipes 1.587 + indoor 0.24; estimate within 1 % of it.
            Assert.Equal(7.827, .SetRefCharge.value, 3)
            Assert.Equal(1.587, .RefChargePipe.value, 3)
            Assert.Equal(0.24, .RefChargeIndoor.value, 3)
            Assert.InRange(.RefRatio.value, 99, 101)
            Assert.Equal(50, .RefDOESim.value, 0)
        End With
    End Sub
End Class
