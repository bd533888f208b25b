Imports System.Runtime.InteropServices
Imports System.Threading
Imports TalbeNia.[Shared]
Imports TalbeNia.Service

''' <summary>
''' Data Import: units known to the service from a recording, and the refrigerant result tables,
''' through frmRef.GetParameter.
''' </summary>
Public Class DataImportTests
    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv() As String) As Integer
    End Function

    Private Shared Function Line(ByVal ParamArray b() As Byte) As String
        Dim frame(13) As Byte
        frame(0) = &H32
        Array.Copy(b, 0, frame, 1, b.Length)
        For i As Integer = 1 To 11
            frame(12) = frame(12) Xor frame(i)
        Next
        frame(13) = &H34
        Return "0" & vbTab & String.Join(" ", frame.Select(Function(x) x.ToString("X2")))
    End Function

    ''' <summary>
    ''' Outdoor 0xC8 of 10 HP; indoor 0x00 an FCU of 3600 W (submode 36) and indoor 0x01 a duct
    ''' whose 215 volumes (9, 3) pick in_FHP(3) = 14500 W. Each indoor unit keeps its own key.
    ''' </summary>
    <Fact>
    Public Sub UnitsAndResultTablesBecomeModulesAndKeyedIndoorUnits()
        SynchronizationContext.SetSynchronizationContext(Nothing)
        ' The service finds Projects\ under Application.StartupPath, which Mono takes from the first
        ' argument: the test host's folder unless it names this one.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim args() As String = Environment.GetCommandLineArgs()
        args(0) = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SSim.Tests.dll")
        mono_runtime_set_main_args(args.Length, args)
        If ServiceManager.CommunicationService Is Nothing Then ServiceManager.Initialize()
        Dim project As Project = ServiceManager.ConfigService.GetProjectByKey("DVM S")
        ServiceManager.CurrentProject = project
        ServiceManager.CommunicationService.Close()
        ServiceManager.DeviceUnitService.Initialize()
        Dim dvr As String = System.IO.Path.GetTempFileName()
        System.IO.File.WriteAllLines(dvr, {"DVR1" & vbTab & "DVM S", Line(&HC8, &H0, &H20, 10, 3, 1, 0),
            Line(&H0, &HC8, &H41, 51, 36, 36), Line(&H1, &HC8, &H41, 70, 0, 0), Line(&H1, &HC8, &H42, 0, 0, 9, 0, 0, 3)})
        Assert.True(ServiceManager.ReplayService.Load(dvr))
        ServiceManager.CommunicationService.Open(project, CommunicationType.FileReplay, 0)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until ServiceManager.DeviceUnitService.HasDevice(&H1) AndAlso ServiceManager.DeviceUnitService.GetDeviceUnit(&H1).DataEntities.ContainsKey("215-16") OrElse sw.ElapsedMilliseconds > 5000
            System.Threading.Thread.Sleep(10)
        Loop
        System.IO.File.Delete(dvr)

        Dim rr As New RefrigerantResult
        rr._outdata(0).Pd = 27.1
        rr._outdata(0).Tdb = 25.3
        rr._outdata(0).Tcondout = 35.3
        rr._indoorData(1).Tdb = 26
        DalriNor.opt = New clsOption
        Dim f As frmRef = JudgementTests.NewForm(False)
        ' Closing the link would drop the units, so it stays open until the data is taken.
        f.GetParameter(rr)
        ServiceManager.CommunicationService.Close()
        JudgementTests.Complete(f)

        With f.dvmData
            Assert.Equal(1, .OdCount)
            Assert.Equal(10, .MdlList(0).OptionCode)
            Assert.Equal(27.1, .MdlList(0).Pdis.value)
            Assert.Equal(2, .IDCount)
            Assert.Equal({1, 2}, .IdList.Select(Function(u) u.Key))
            Assert.Equal({51, 70}, .IdList.Select(Function(u) u.ProjectCode))
            Assert.Equal({3600, 14500}, .IdList.Select(Function(u) u.OptionCode))
            Assert.Equal(26, .IdList(1).TDb.value)
            Assert.Equal(50, .RefDOESim.value, 0)
        End With
    End Sub
End Class
