' Runs a refrigerant-amount check for a system of outdoor modules and indoor units. A timer polls
' the first outdoor unit's inspection step and result code. Device data is turned into modules and
' indoor units, matched to a component library, summed into a standard charge, and then an
' asynchronous simulation is started. Load has to finish first: it checks the outdoor unit's
' version and loads the library, options and connecting-pipe definition that DBLoading and the
' judgement depend on. GetParameter (or the emulator path) fills dvmData, DBLoading rebuilds CurDB
' and creates CondSim on first use, and CondSim_SimulCompleted turns the computed ratio into a
' verdict that Result exposes as an enum.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Math
Imports System.Threading

Imports TalbeNia.[Shared]
Imports TalbeNia.Service

Public Class frmRef
    ''' <summary>
    ''' When True, GetMeas fills dvmData with generated test values, the timer reads step and result
    ''' from NumericUpDown1/2 instead of the device, Load skips its version checks and Panel2 is
    ''' shown.
    ''' </summary>
    Private Emulator As Boolean = False

    ''' <summary>
    ''' Recomputed in frmRef_Load. FormClosing creates this folder before saving, so the user copies
    ''' written here override the defaults under the application's ref folder on the next load.
    ''' </summary>
    Private MyDocuments As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\S-NET pro\Ref\"
    Private RefPath As String = MyDocuments & "Connecting Pipe.xml"
    Private OptPath As String = MyDocuments & "Option.xml"

    ''' <summary>
    ''' _result holds the timer's last run-status text and _judgement the last simulation verdict;
    ''' only Result reads them.
    ''' </summary>
    Private _result As String = "미실시"
    Private _judgement As String = "계산전"
    ''' <summary>
    ''' The judgement is reported only once _result reads "정상완료" (shown as "Complete"); otherwise
    ''' the run status decides. Any other text, such as the subcool-lack status the timer can set,
    ''' leaves NotCalculated. Example: _result "정상완료" with _judgement "과다" gives Plethora.
    ''' </summary>
    Public ReadOnly Property Result() As enmResult
        Get

            Dim enm As enmResult = enmResult.NotCalculated

            If _result = "정상완료" Then

                Select Case _judgement
                    Case "계산전"
                        enm = enmResult.NotCalculated
                    Case "부족"
                        enm = enmResult.Shortage
                    Case "적정"
                        enm = enmResult.Titration
                    Case "과다"
                        enm = enmResult.Plethora
                End Select
            Else
                Select Case _result
                    Case "미실시"
                        enm = enmResult.NotExcuted
                    Case "판정불가"
                        enm = enmResult.Indeterminate

                End Select
            End If

            Return enm

        End Get
    End Property

    ''' <summary>
    ''' Created lazily by DBLoading, so the first RunAsync must follow a DBLoading call; its
    ''' SimulCompleted event drives the verdict.
    ''' </summary>
    Public WithEvents CondSim As CCondSim

    Public dvmData As New CDVMData

    Public Event RefrigerantDataRequested As EventHandler

    ''' <summary>
    ''' dvmDB is the full component library loaded from Test.xml in Load. CurDB is rebuilt by every
    ''' DBLoading with the connecting pipe plus only the nodes matched to the current modules and
    ''' indoor units.
    ''' </summary>
    Public dvmDB As CXrDB
    Public CurDB As CXrDB
    Public ConnPipe As CXNode

    Private txtDOE(3) As TextBox

    ''' <summary>
    ''' Given data, rebuilds dvmData's outdoor modules and indoor units from device data paired by
    ''' index with refParameter's arrays; given Nothing, reruns on what dvmData already holds. Both
    ''' paths end by loading nodes, calculating and starting the simulation.
    ''' </summary>
    Public Sub GetParameter(refParameter As TalbeNia.[Shared].RefrigerantResult)
        ' Re-enabled here because btnEEPData_Click disables the button after requesting data.
        btnEEPData.Enabled = True

        ' Nothing means no new data, so the modules and indoor units already in dvmData are reused
        ' unchanged.
        If refParameter Is Nothing Then
            If Emulator Then GetMeas()
            DBLoading()
            dvmData.Calc()

            CondSim.RunAsync()
            Return
        End If

        Dim idUnits As List(Of DeviceUnit) = ServiceManager.DeviceUnitService.GetDeviceGroup("IndoorUnit")
        Dim odUnits As List(Of DeviceUnit) = ServiceManager.DeviceUnitService.GetDeviceGroup("OutdoorUnit")
        Dim idCount As Integer = idUnits.Count
        Dim odCount As Integer = odUnits.Count
        Dim idDatas As IndoorRefrigerantData() = refParameter._indoorData
        Dim odDatas As OutdoorRefrigerantData() = refParameter._outdata

        ' odDatas(i) is paired with odUnits(i), so the array must have at least as many entries as
        ' there are outdoor devices. OdCount restarts at 0 and counts only accepted modules.
        If Not odDatas Is Nothing Then
            'Outdoor 정보
            dvmData.OdCount = 0

            For i = 0 To odCount - 1
                Dim od As OutdoorRefrigerantData = odDatas(i)

                Dim datas As Dictionary(Of String, DataEntity) = odUnits(i).DataEntities
                ' A missing "807" entry reads -999, so that unit is skipped. Accepted modules are
                ' packed into MdlList without gaps, so after a skip a MdlList index no longer
                ' equals the device index.
                Dim Option_ As Integer = NumericValue(datas, "807")
                If Option_ > 0 Then

                    Dim Mdl = New CModule()

                    'Option 을 가지고 모듈을 만든다
                    Mdl.ProjectCode = 81
                    Mdl.OptionCode = Option_


                    dvmData.MdlList(dvmData.OdCount) = Mdl


                    dvmData.OdCount = dvmData.OdCount + 1


                    ' Live pressures, temperatures and compressor frequencies overwrite the new
                    ' module's values; fields not set here keep what CModule starts with.
                    Mdl.Pdis.value = od.Pd
                    Mdl.Psuc.value = od.Ps
                    Mdl.Tsuction.value = od.Ts
                    Mdl.Tcondout.value = od.Tcondout
                    Mdl.Db.value = od.Tdb

                    Mdl.Tliquid.value = od.Tliquid

                    Mdl.Td1.value = od.Td1
                    Mdl.Td2.value = od.Td2

                    Mdl.Hz(0).value = od.Hz1
                    Mdl.Hz(1).value = od.Hz2

                End If
            Next
        End If

        ' ids holds the smaller capacities and in_FHP the larger ones. FCU capacities are checked
        ' for membership, while other models index into the tables.
        Dim ids As Integer() = {1800, 2000, 2500, 2800, 3200, 3600, 4000, 4700, 4700, 5200, 5500, 6000, 7200, 8300, 9500, 10000}
        Dim in_FHP As Integer() = {11000, 12000, 13000, 14500, 17500, 20000, 23400, 29000}

        'Indoor 정보
        dvmData.IdList.Clear()
        ' IdList is cleared even when idDatas is Nothing, which leaves no indoor units for that
        ' run.
        If Not idDatas Is Nothing Then

            dvmData.IDCount = 0
            For i = 0 To idCount - 1
                Dim idDevice As DeviceUnit = idUnits(i)

                Const FCU_CODE As Integer = 51

                ' idDatas(i) is paired with idUnits(i), so the array must cover every indoor
                ' device.
                Dim idData As IndoorRefrigerantData = idDatas(i)

                Dim datas As Dictionary(Of String, DataEntity) = idDevice.DataEntities


                Dim Model As String = CStr(PresentData(datas, "Model"))
                Dim ProjectCode As Integer = NumericValue(datas, "Model")
                Dim Capacity As Integer = -1

                ' FCU example: CAPACITY_SUBMODE 36 gives 3600, which is found in ids and kept. 37
                ' gives 3700, which is in neither table, so it becomes 6000. A missing entry gives
                ' -99900, which is negative, so it also becomes 6000.
                If ProjectCode = FCU_CODE Then
                    Capacity = NumericValue(datas, "CAPACITY_SUBMODE")
                    Capacity = Capacity * 100

                    Dim bOption As Boolean = False
                    For Each q In ids
                        If Capacity = q Then
                            bOption = True
                            Exit For
                        End If
                    Next
                    If Not bOption Then
                        For Each q In in_FHP
                            If Capacity = q Then
                                bOption = True
                                Exit For
                            End If
                        Next
                    End If
                    If Capacity < 0 Or Not bOption Then Capacity = 6000

                Else
                    Dim RATED_COOLING_CAPACITY As Integer = NumericValue(datas, "215-11")
                    Dim RATED_HEATING_CAPACITY As Integer = NumericValue(datas, "215-12")
                    Dim DEFAULT_COOLING_INDOOR_VOLUME As Integer = NumericValue(datas, "215-13")
                    Dim DEFAULT_HEATING_INDOOR_VOLUME As Integer = NumericValue(datas, "215-14")
                    Dim MAXIMUM_INDOOR_VOLUME As Integer = NumericValue(datas, "215-15")
                    Dim SECOND_COOLING_INDOOR_VOLUME As Integer = NumericValue(datas, "215-16")
                    Dim SECOND_HEATING_INDOOR_VOLUME As Integer = NumericValue(datas, "215-17")
                    Dim NOMINAL_COOLING_CAPACITY As Integer = NumericValue(datas, "215-18")

                    Try
                        ' DEFAULT_COOLING_INDOOR_VOLUME picks the table and
                        ' SECOND_COOLING_INDOOR_VOLUME is the index into it. For example, 5 and 3
                        ' give ids(3) = 2800, while 9 and 2 give in_FHP(2) = 13000. A missing key
                        ' (-999) or an index past the table's end throws, and the catch uses 6000.
                        Select Case DEFAULT_COOLING_INDOOR_VOLUME
                            Case Is < 8
                                Capacity = ids(SECOND_COOLING_INDOOR_VOLUME)
                            Case Is >= 8
                                Capacity = in_FHP(SECOND_COOLING_INDOOR_VOLUME)

                        End Select
                    Catch ex As Exception
                        Capacity = 6000
                    End Try
                End If


                Dim newIDUnit As CIdUnit = Nothing
                ' If building the unit throws, a fallback with the FCU code and capacity 6000 is
                ' created so each device still gets a list entry; the keycode is the unit's
                ' 1-based position.
                Try
                    newIDUnit = New CIdUnit(dvmData.IDCount + 1)
                    newIDUnit.ProjectCode = ProjectCode
                    newIDUnit.OptionCode = Capacity
                Catch ex As Exception
                    newIDUnit = New CIdUnit(dvmData.IDCount + 1)
                    newIDUnit.ProjectCode = FCU_CODE
                    newIDUnit.OptionCode = 6000
                End Try

                If Not newIDUnit Is Nothing Then
                    newIDUnit.TDb.value = idData.Tdb
                    newIDUnit.Tevapin.value = idData.Tevapin
                    newIDUnit.Tevapout.value = idData.Tevapout
                End If

                dvmData.IDCount = dvmData.IDCount + 1

                dvmData.IdList.Add(newIDUnit)
            Next

        End If

        ' Order matters. GetMeas (emulator only) overwrites the values just copied. DBLoading
        ' binds library nodes and creates CondSim if needed. Calc runs before the simulation.
        ' RunAsync returns before the result, which arrives in CondSim_SimulCompleted.
        If Emulator Then GetMeas()
        DBLoading()

        dvmData.Calc()

        CondSim.RunAsync()

    End Sub

    ''' <summary>
    ''' In emulator mode this runs the whole chain locally. Otherwise it only raises
    ''' RefrigerantDataRequested so a handler outside this form can supply data. Because On Error
    ''' Resume Next skips failures, the button is disabled even if a step fails, until GetParameter
    ''' or the timer enables it again.
    ''' </summary>
    Private Sub btnEEPData_Click(sender As Object, e As EventArgs) Handles btnEEPData.Click
        On Error Resume Next
        If Emulator Then
            GetMeas()
            DBLoading()

            dvmData.Calc()

            CondSim.RunAsync()
        Else

            RaiseEvent RefrigerantDataRequested(Me, New EventArgs)
        End If
        btnEEPData.Enabled = False
    End Sub

    ''' <summary>
    ''' Returns Nothing when ID is absent from the dictionary.
    ''' </summary>
    Private Function PresentData(datas As Dictionary(Of String, DataEntity), ID As String) As Object
        Dim data As DataEntity = Nothing
        datas.TryGetValue(ID, data)

        If Not data Is Nothing Then
            Return data.PresentData
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' -999 marks a missing entry. Callers rely on it being non-positive (the module option and FCU
    ''' capacity checks) or on it failing as an array index.
    ''' </summary>
    Private Function NumericValue(datas As Dictionary(Of String, DataEntity), ID As String) As Double
        Dim data As DataEntity = Nothing
        datas.TryGetValue(ID, data)

        If Not data Is Nothing Then
            Return data.NumericValue
        Else
            Return -999
        End If
    End Function

    ''' <summary>
    ''' Rnd() adds a value in [0, 1) to each base, so RefRatio, for example, lands between 20 and
    ''' 21. It overwrites each entry already in MdlList and IdList, so it has to run after those
    ''' lists are filled.
    ''' </summary>
    Private Sub GetMeas()

        With dvmData
            .RefRatio.value = 20 + Rnd()           '냉매 주입량
            .TotalLiquid.value = 31 + Rnd()            '총 냉매 주입량(실내기 2D Scan 냉매 합)
            .TotalSc.value = 7 + Rnd()              '총 과냉도합(실내기 2D 과냉도 합)

            .PdAve.value = 21 + Rnd()
            .PsAve.value = 22 + Rnd()
            .TdAve.value = 23 + Rnd()
            .TsAve.value = 24 + Rnd()

            .OilReturnTime.value = 25 + Rnd()
            .DefrostTime1.value = 26 + Rnd()
            .DefrostTime2.value = 27 + Rnd()
            .OilBalanceTime.value = 28 + Rnd()
            .Capa.value = 29 + Rnd()
            .TargetPres.value = 30 + Rnd() '목표압력 온도
            .RunMode.value = 1
            .RunCapaSource.value = 1
        End With
        For Each Mdl As CModule In dvmData.MdlList
            With Mdl

                .RunStatus.value = 1
                .RefCode.value = 4                    '냉매종류 (1: R-22 2:R-134a 3:R-407C 4:R410A)
                .DefrostStep.value = 5
                .Capacity.value = 6 + Rnd()                    '용량
                .Db.value = 26                   '외기온도, '운전 실외기 수, '정해진 실외기 수 기적용(OU Cool)
                .Pdis.value = 27.1 + Rnd()                    '토출압력
                .Psuc.value = 9                     '흡입압력
                .Hz(0).value = 60                    '압축기 Hz 1:BLDC1
                .Hz(1).value = 0                    '압축기 Hz 2:BLDC2
                .Hz(2).value = 0                    '압축기 Hz 3:INV
                .Td1.value = 72                   '토출온도
                .Td2.value = 72
                .Td3.value = 82

                .ct1.value = 16                   '전류 OU1
                .ct2.value = 17                   '전류 OU2
                .ct3.value = 18                   '전류 OU3
                .Ttop1.value = 19 + Rnd()             '탑 실1 온도
                .Ttop2.value = 20 + Rnd()             '탑 실2 온도
                .Ttop3.value = 21 + Rnd()             '탑 실3 온도
                .Tipm1.value = 22 + Rnd()             'IPM 실1 온도
                .Tipm2.value = 23 + Rnd()             'IPM 실2 +온도
                .Tdsh1.value = 24 + Rnd()             '토출 과열도 실1
                .Tdsh2.value = 25 + Rnd()             '토출 과열도 실2

                .EEV1.value = 26 + Rnd()                  'EEV 실1 OPEN
                .EEV2.value = 27 + Rnd()                  'EEV 실2 OPEN
                .ESCEEV.value = 28 + Rnd()                'EEV SC OPEN
                .HREEV.value = 29 + Rnd()                 'EEV HR 릴리즈밸브 OPEN 값
                .FanStep.value = 30 + Rnd()

                .EVI_IN.value = 31 + Rnd()

                .EVI_OUT.value = 32 + Rnd()

                .Freq_지시1.value = 33 + Rnd()                '압축기 1 Hz지시
                .Freq_목표1.value = 34 + Rnd()                '압축기 1 Hz목표
                .Freq_현재1.value = 35 + Rnd()                '압축기 1 Hz현재
                .Freq_지시2.value = 36 + Rnd()                '압축기 2 Hz지시
                .Freq_목표2.value = 37 + Rnd()                '압축기 2 Hz목표
                .Freq_현재2.value = 38 + Rnd()                '압축기 2 Hz현재

                .Tsuction.value = 27 + Rnd()
                .Tcondmid.value = 42 + Rnd() '중온  온도 
                .Tcondout.value = 38 + Rnd()  '외기  온도  
                .Tliquid.value = 38

        ' Still inside With Mdl, so these oil, balance and protection values are set per module
        ' despite the indentation.
        .Toil.value = 47 + Rnd()              '오일  온도[oF] 
        .Tbalance.value = 48 + Rnd()            '밸런스온도[oF]
        .CompRatio.value = 49 + Rnd()           '사이클전환비율
        .IsConverse.value = 50 + Rnd()          '사이클역전 인터벌
        .Interval.value = 51 + Rnd()
        .IsARV.value = 1
        .IsRefChaging.value = 1
        .bhCompRatio.value = 1
        .bhPdis.value = 1
        .bhPsuc.value = 1
        .bhTdis.value = 1
        .bhIPM.value = 1
        .bhFrost.value = 1
        .bhTotalCurrent.value = 1
        .bhMaxCurrent.value = 1
        .bhDSH.value = 1
            End With
        Next

        For Each Idu As CIdUnit In dvmData.IdList
            With Idu
                .RequestCapa.value = 7.5         'kW
                .TSetDb.value = 24      '설정온도
                .TDb.value = 25 + Rnd()          '실내온도
                .Tevapin.value = 10 + Rnd()      '유입온도 '유입 열교환기온도 
                .Tevapout.value = 17 + Rnd()         '유출온도 '유출 열교환기온도
                .Tsh.value = 7 + Rnd()           '실내과열도 
                .AirDirection.value = 1      '풍향 1/2/3/4/5 (룸, 아트, 덕트, 시스템, 스탠드, 벽걸이 1.٨(U) 2.U / 3.D 4.D^(D) 5.None
                .FanSpeed.value = 2          '풍속 0/1/2/3/4 1.(L)1/법인용4단 2.L/법인용5단 3.M/법인용1/4단 4.M/법인용3/4단 5.H/법인용4/4단 6.BU/LL/법인용5/5단
                .EEVStep.value = 123     '밸브개도량 
                .IsRun.value = 1         '가동 on/off
                .IsOverload.value = 0       '과부하(Prohibit) 0 낮음 1중간 2높음
                .IsAuto.value = 0        'Auto 여부
                .IsDefrost.value = 0     '제상
                .IsAirflow.value = 0
                .IsDehum.value = 0       '제습
                .IsCooling.value = 0         '냉방중(온도 도달로 인한 Off)
                .IsHeating.value = 0         '난방중(온도 도달로 인한 Off)

            End With
        Next
    End Sub

    ''' <summary>
    ''' On Error Resume Next means a failing step is skipped while the rest still run, so CurDB can
    ''' end up partly built.
    ''' </summary>
    Private Sub DBLoading()

        On Error Resume Next



        ' A fresh CurDB on every call keeps nodes from earlier runs out of the charge total summed
        ' below.
        CurDB = New CXrDB


        ' Every node placed in CurDB gets a Channel if it lacks one; the same is done for module,
        ' component and indoor nodes further down.
        If ConnPipe.Ch Is Nothing Then ConnPipe.Ch = New Channel
        For Each assy In ConnPipe.Nodes
            If assy.Ch Is Nothing Then assy.Ch = New Channel
        Next

        CurDB.root.Nodes.Add(ConnPipe)


        Dim grp As New CPipeGroup
        grp.Item = ConnPipe

        dvmData.PipeList.Clear()
        dvmData.PipeList.Add(grp)


        Dim sncode As String = ""


        For k As Integer = 0 To dvmData.OdCount - 1
            Dim Mdl As CModule = dvmData.MdlList(k)


            ' Only the first library node whose ProjectCode and OptionCode both match is used.
            ' With no match, the module gets no node and keeps its previous CompList.
            For Each n1 In dvmDB.root.Nodes
                If Mdl.ProjectCode = n1.ProjectCode And Mdl.OptionCode = n1.OptionCode Then
                    If n1.Ch Is Nothing Then n1.Ch = New Channel

                    Mdl.SetXnode(n1)
                    CurDB.root.Nodes.Add(n1)

                    ' CompList is refilled from the matched node's children. Each TypeComp01 child
                    ' is added as a compressor, and a TypeCondesor child with a simulator becomes
                    ' the module's condenser.
                    Mdl.CompList.Clear()
                    For Each n2 In n1.Nodes
                        If n2.Ch Is Nothing Then n2.Ch = New Channel
                        Select Case n2.Type
                            Case enmItemType.TypeCondesor
                                If Not n2.hxsim Is Nothing Then
                                    Mdl.SetCond(n2.hxsim)
                                End If

                            Case enmItemType.TypeComp01
                                Mdl.CompList.Add(n2)
                        End Select
                    Next
                    Exit For
                End If
            Next
        Next

        For i = 0 To dvmData.IdList.Count - 1
            Dim Idu As CIdUnit = dvmData.IdList(i)

            ' The family is the tens digit of ProjectCode, except that 50 is family 4 and 51–59
            ' are family 5. Codes 20–29 or outside 0–99 leave -1. For example, the FCU code 51
            ' gives 5 and 66 gives 6.
            Dim nFamily As Integer = -1
            Select Case Idu.ProjectCode
                Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9
                    nFamily = 0
                Case 10, 11, 12, 13, 14, 15, 16, 17, 18, 19
                    nFamily = 1
                Case 30, 31, 32, 33, 34, 35, 36, 37, 38, 39
                    nFamily = 2
                Case 40, 41, 42, 43, 44, 45, 46, 47, 48, 49
                    nFamily = 3
                Case 50
                    nFamily = 4
                Case 51, 52, 53, 54, 55, 56, 57, 58, 59
                    nFamily = 5
                Case 60, 61, 62, 63, 64, 65, 66, 67, 68, 69
                    nFamily = 6
                Case 70, 71, 72, 73, 74, 75, 76, 77, 78, 79
                    nFamily = 7
                Case 80, 81, 82, 83, 84, 85, 86, 87, 88, 89
                    nFamily = 8
                Case 90, 91, 92, 93, 94, 95, 96, 97, 98, 99
                    nFamily = 9
            End Select

            ' The library is searched by family and by OptionCode (the capacity). With no match,
            ' an empty TypeIDGroup node is used so each indoor unit still has an Item and a place
            ' in CurDB.
            Dim IdNode As CXNode = Nothing
            For Each n1 In dvmDB.root.Nodes
                If n1.ProjectCode = nFamily And n1.OptionCode = Idu.OptionCode Then
                    IdNode = n1
                    Exit For
                End If
            Next

            If IdNode Is Nothing Then
                IdNode = New CXNode
                IdNode.Type = enmItemType.TypeIDGroup
            End If

            If IdNode.Ch Is Nothing Then IdNode.Ch = New Channel

            Idu.Item = IdNode

            CurDB.root.Nodes.Add(IdNode)
        Next

        ' Pipe assemblies have their charge recomputed here as refratio times length per pipe: one
        ' pipe with refratio 0.05 and length 20 adds 1.0. Module and indoor nodes add their stored
        ' SetRefCharge.
        Dim StandardCharge As Single = 0

        For Each node As CXNode In CurDB.root.Nodes
            Select Case node.Type
                Case enmItemType.TypePipeGroup
                    For Each assy As CXNode In node.Nodes


                        assy.SetRefCharge = 0
                        For Each pipe In assy.Pipes
                            assy.SetRefCharge += pipe.refratio * pipe.length
                        Next
                        StandardCharge = StandardCharge + assy.SetRefCharge
                Next
                Case Else
                    StandardCharge = StandardCharge + node.SetRefCharge
            End Select


        Next


        dvmData.SetRefCharge.value = StandardCharge
        ' CondSim is created once and then reused, staying bound to dvmData.
        If CondSim Is Nothing Then
            CondSim = New CCondSim(dvmData, "MDL1")
        End If

    End Sub

    ''' <summary>
    ''' Options are saved only when FormLoad is True, that is, when Load reached its end. The
    ''' early-close paths in Load return before that, so a refused open does not write OptPath.
    ''' </summary>
    Private Sub frmRef_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not My.Computer.FileSystem.DirectoryExists(MyDocuments) Then My.Computer.FileSystem.CreateDirectory(MyDocuments)

        If FormLoad And Not DalriNor.opt Is Nothing Then
            DalriNor.opt.SaveXml(OptPath)
        End If

        If Not ConnPipe Is Nothing Then
            ConnPipe.SaveXml(RefPath)
        End If
    End Sub

    ''' <summary>
    ''' Without the emulator, the form closes itself when no outdoor unit is reported, when the
    ''' version text is empty, or when the version is too old or cannot be parsed. Only after those
    ''' checks does it load the library, correlation data, options and pipe definition.
    ''' </summary>
    Private Sub frmRef_Load(sender As Object, e As EventArgs) Handles Me.Load
        Panel2.Visible = Emulator


        Try
            MyDocuments = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\S-NET pro\Ref\"
            RefPath = MyDocuments & "Connecting Pipe.xml"
            OptPath = MyDocuments & "Option.xml"
            If Not My.Computer.FileSystem.DirectoryExists(MyDocuments) Then
                My.Computer.FileSystem.CreateDirectory(MyDocuments)
            End If
        Catch ex As Exception
        End Try



        If Emulator = False Then

            Dim outdoorUnits As List(Of DeviceUnit) = ServiceManager.DeviceUnitService.GetDeviceGroup("OutdoorUnit")

            If outdoorUnits Is Nothing Then
                If language.ToString() = "ko" Then
                    MsgBox("통신이 되지 않습니다. 잠시 후 다시 열어 주세요", MsgBoxStyle.OkOnly, "S-NET Pro")
                Else
                    MsgBox("Does not communication. Open again in a few minutes, please?", MsgBoxStyle.OkOnly, "S-NET Pro")
                End If
                Me.Close()
                Return
            End If

            ' Only the first outdoor unit's version is checked.
            Dim datas As Dictionary(Of String, DataEntity) = outdoorUnits.Item(0).DataEntities
            Dim Micom As String = ""
            If datas Is Nothing Then
                Me.Close()

            Else
                Dim data As DataEntity = Nothing
                datas.TryGetValue("Outdoor_MicomVersion", data)
                If data Is Nothing Then
                    Micom = ""
                Else
                    Micom = CStr(data.PresentData)
                End If
            End If


            If Micom = "" Then
                If language.ToString() = "ko" Then
                    MsgBox("실외기 버전 파악 중입니다. 잠시 후 다시 열어 주세요", MsgBoxStyle.OkOnly, "S-NET Pro")
                Else
                    MsgBox("Determine your version of the outdoor unit. Open again in a few minutes, please?", MsgBoxStyle.OkOnly, "S-NET Pro")
                End If
                Me.Close()
                Return
            End If

            ' The first space-separated token is split on '-'. For example, "13-02-06" gives
            ' 13*10000 + 2*100 + 6 = 130206, the minimum, while "12-11-30" gives 121130 and is
            ' refused. Fewer than three parts throws, and the catch shows the version-pending
            ' message.
            Dim PackedVersion As Integer
            Try
                Dim MicomVersion As String = Micom.Split(" "c)(0)
                Dim VersionParts As String() = MicomVersion.Split("-"c)
                Dim Major As Integer = CInt(Val(VersionParts(0)))
                Dim Minor As Integer = CInt(Val(VersionParts(1)))
                Dim Patch As Integer = CInt(Val(VersionParts(2)))
                PackedVersion = Major * 10000 + Minor * 100 + Patch
                If PackedVersion < 130206 Then
                    If language.ToString() = "ko" Then
                        MsgBox("해당 기능을 지원하지 않는 모델입니다. 마이컴 버전 13-02-06 이후로 업그레이드 해 주세요", MsgBoxStyle.OkOnly, "S-NET Pro")
                    Else
                        MsgBox("This model does not support that feature. Please upgrade since 13-02-06 MICOM version", MsgBoxStyle.OkOnly, "S-NET Pro")
                    End If
                    Me.Close()
                    Return
                End If
            Catch ex As Exception
                If language.ToString() = "ko" Then
                    MsgBox("실외기 버전 파악 중입니다. 잠시 후 다시 열어 주세요", MsgBoxStyle.OkOnly, "S-NET Pro")
                Else
                    MsgBox("Determine your version of the outdoor unit. Open again in a few minutes, please?", MsgBoxStyle.OkOnly, "S-NET Pro")
                End If
                Me.Close()
                Return
            End Try
        End If


        dvmDB = CXrDB.Load(My.Application.Info.DirectoryPath & "\ref\Test.xml")

        mdlCorr.CorrelationLoad(My.Application.Info.DirectoryPath & "\ref\fin.xml")
        ' The user copy in MyDocuments takes priority over the application default; the
        ' connecting-pipe file below follows the same rule.
        If My.Computer.FileSystem.FileExists(OptPath) Then
            DalriNor.opt = clsOption.Load(OptPath)
        Else
            DalriNor.opt = clsOption.Load(My.Application.Info.DirectoryPath & "\ref\Option.xml")
        End If


        If My.Computer.FileSystem.FileExists(RefPath) Then
            ConnPipe = CXNode.Load(RefPath)
        Else
            ConnPipe = CXNode.Load(My.Application.Info.DirectoryPath & "\ref\Connecting Pipe.xml")
        End If
        ' If neither file loads, a default pipe group with a "liquid" and a "gas" assembly is
        ' built, so DBLoading has a ConnPipe to add.
        If ConnPipe Is Nothing Then
            ConnPipe = New CXNode("Connecting Pipe", enmItemType.TypePipeGroup)
            ConnPipe.Nodes.Add(New CXNode("liquid", enmItemType.TypePipeAssy))
            ConnPipe.Nodes.Add(New CXNode("gas", enmItemType.TypePipeAssy))
        End If

        ' FormLoad gates chkPipe_Click and option saving on close; the timer starts polling only
        ' from here.
        FormLoad = True

        Timer1.Enabled = True


    End Sub

    ''' <summary>
    ''' Recalculates with the simulation output, then sets the verdict. With pipes included,
    ''' RefRatio is judged against fixed bounds of 95 and 105: 94.9 gives "부족", 100 gives "적정" and
    ''' 105.1 gives "과다". Without pipes, RefDOESim is compared to the options' SIMLow and SIMHigh. A
    ''' NaN fails all three comparisons and leaves the previous verdict.
    ''' </summary>
    Private Sub CondSim_SimulCompleted(sender As Object, dvm As CDVMData) Handles CondSim.SimulCompleted
        dvmData.Calc()

        ' The subcool judgement is set to 확보 on every completion; IsJudgeDOE is never assigned in
        ' this form and is only passed on to the display.
        IsJudgeSC = CI.enmJudgeSC.확보

        If chkPipe.Checked Then
            If dvmData.RefRatio.value < 95 Then
                IsJudgeSim = CI.enmJudgeDOE.부족
                _judgement = "부족"
            ElseIf dvmData.RefRatio.value <= 105 Then
                IsJudgeSim = CI.enmJudgeDOE.적정
                _judgement = "적정"
            Else
                IsJudgeSim = CI.enmJudgeDOE.과다
                _judgement = "과다"
            End If
        Else
            If dvmData.RefDOESim.value < DalriNor.opt.SIMLow Then
                IsJudgeSim = CI.enmJudgeDOE.부족
                _judgement = "부족"
            ElseIf dvmData.RefDOESim.value <= DalriNor.opt.SIMHigh Then
                IsJudgeSim = CI.enmJudgeDOE.적정
                _judgement = "적정"
            ElseIf dvmData.RefDOESim.value > DalriNor.opt.SIMHigh Then
                IsJudgeSim = CI.enmJudgeDOE.과다
                _judgement = "과다"
            End If
        End If

        Display()

    End Sub

    ''' <summary>
    ''' Shows the result on whichever control matches chkPipe; errors raised by the display controls
    ''' are skipped.
    ''' </summary>
    Public Sub Display()
        On Error Resume Next
        If chkPipe.Checked Then
            PipeResult1.Display(dvmData, IsJudgeSC, IsJudgeDOE, IsJudgeSim)
        Else
            Result1.Display(dvmData, IsJudgeSC, IsJudgeDOE, IsJudgeSim)
        End If
    End Sub

    ''' <summary>
    ''' Captured once in the constructor from the UI culture. Messages and labels use Korean only
    ''' when it is exactly "ko", so "ko-KR" gets English.
    ''' </summary>
    Dim language As CultureInfo
    Public Sub New()

        ' 이 호출은 디자이너에 필요합니다.
        InitializeComponent()

        ' InitializeComponent() 호출 뒤에 초기화 코드를 추가하세요.
        language = System.Threading.Thread.CurrentThread.CurrentUICulture

        If (language.ToString() = "ko") Then

            gbRef.Text = "냉매량 검지"
            gbRun.Text = "냉매량점검 운전현황"
            Me.Text = "냉매량 검지"
            btnEEPData.Text = "데이터 불러오기"
            chkPipe.Text = "배관 포함"
            btnPipe.Text = "배관 정보"
            Label6.Text = "냉매량 점검 단계"
            Label7.Text = "운전 누적시간"
            btnClose.Text = "닫기(&C)"
        Else
            gbRef.Text = "Refrigerant Detect"
            gbRun.Text = "Refrigerant Inspection Results"
            Me.Text = "Refrigerant Detect"
            btnEEPData.Text = "Data Import"
            chkPipe.Text = "Include Pipe"
            btnPipe.Text = "Pipe Info."
            Label6.Text = "Inspection Step"
            Label7.Text = "Time"
            btnClose.Text = "&Close"
        End If

    End Sub
    Dim FormLoad As Boolean
    ''' <summary>
    ''' Ignored until Load finishes, since ConnPipe is loaded there. Checking the box brings the
    ''' pipe result view to the front and enables pipe editing; unchecking brings back the plain
    ''' view.
    ''' </summary>
    Private Sub chkPipe_Click(sender As Object, e As EventArgs) Handles chkPipe.Click
        If FormLoad = False Then Exit Sub

        If chkPipe.Checked = True Then
            btnPipe.Enabled = True
            PipeResult1.SetPipe(ConnPipe)
            PipeResult1.BringToFront()
        Else
            btnPipe.Enabled = False
            Result1.BringToFront()
        End If

    End Sub

    ''' <summary>
    ''' ConnPipe is passed to dlgPipe and, on OK, handed to PipeResult1 again so the pipe view
    ''' reflects it. The dialog is disposed either way, and errors are skipped.
    ''' </summary>
    Private Sub btnPipe_Click(sender As Object, e As EventArgs) Handles btnPipe.Click
        On Error Resume Next
        Dim dlg As New dlgPipe(ConnPipe)
        If dlg.ShowDialog <> DialogResult.OK Then

        Else
            PipeResult1.SetPipe(ConnPipe)

        End If
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' The latest polled result code and step; sw times the inspection from the tick where the step
    ''' first turns positive.
    ''' </summary>
    Dim RefrigerantResult As Integer
    Dim RefrigerantProcess As Integer

    Dim IsProcess As Boolean
    Dim ProcessPercent As Integer
    Dim sw As New Stopwatch
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Polls the first outdoor unit's result code and step; missing entries read -999 and match no
    ''' branch. With code 0, any positive step shows progress. Codes 1, 2 and 3 set the complete,
    ''' indeterminate and subcool-lack statuses, but a step of 1–7 still shows progress text. Only
    ''' code 1 outside steps 1–7 enables btnEEPData.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Emulator = True Then
            RefrigerantProcess = CInt(NumericUpDown1.Value)
            RefrigerantResult = CInt(NumericUpDown2.Value)
        Else

            Const nObject As Integer = 2
            Const nData As Integer = 5

            Dim outdoorUnit As DeviceUnit = ServiceManager.DeviceUnitService.GetDeviceGroup("OutdoorUnit")(0)

            Dim datas As Dictionary(Of String, DataEntity) = outdoorUnit.DataEntities

            RefrigerantResult = NumericValue(datas, "RefrigerantResult")
            RefrigerantProcess = NumericValue(datas, "RefrigerantProcess")

        End If

        If RefrigerantProcess > 0 Then
            ' LastProcess is the step of the previous tick, so the stopwatch restarts only when the
            ' step rises from 0 to a positive value.
            If LastProcess = 0 Then
                sw.Reset()
                sw.Start()
            End If
            IsProcess = True

        End If


        LastProcess = RefrigerantProcess

        If RefrigerantResult = 0 Then

            If RefrigerantProcess = 0 Then
                lblRunStatus.Text = IIf(language.ToString() = "ko", "미실시", "Not executed")
                _result = "미실시"
                lblTime.Text = "--"
                btnEEPData.Enabled = False
                UltraProgressBar2.Enabled = False
                UltraProgressBar2.Value = 0
            ElseIf RefrigerantProcess > 0 Then

                lblRunStatus.Text = IIf(language.ToString() = "ko", String.Format(" {0}/8 단계", RefrigerantProcess), String.Format(" {0}/8 Step", RefrigerantProcess))

                lblTime.Text = CI.SecondToStr(sw.Elapsed)

                btnEEPData.Enabled = False
                UltraProgressBar2.Enabled = True
                ' Progress is the step out of 8 as a percentage; step 3 gives 37.5.
                UltraProgressBar2.Value = (RefrigerantProcess / 8) * 100
            End If


        ElseIf RefrigerantResult = 1 Then

            lblRunStatus.Text = IIf(language.ToString() = "ko", "정상완료", "Complete")
            ' _result is set before the step check, so Result reflects code 1 even while steps 1–7
            ' are still displayed.
            _result = "정상완료"
            If RefrigerantProcess > 0 And RefrigerantProcess < 8 Then
                lblRunStatus.Text = IIf(language.ToString() = "ko", String.Format(" {0}/8 단계", RefrigerantProcess), String.Format(" {0}/8 Step", RefrigerantProcess))

                lblTime.Text = CI.SecondToStr(sw.Elapsed)

                btnEEPData.Enabled = False
                UltraProgressBar2.Enabled = True
                UltraProgressBar2.Value = (RefrigerantProcess / 8) * 100

            Else

                lblTime.Text = "--"

                btnEEPData.Enabled = True
                UltraProgressBar2.Enabled = False
                UltraProgressBar2.Value = 0

            End If
        ElseIf RefrigerantResult = 2 Then

            lblRunStatus.Text = IIf(language.ToString() = "ko", "판정불가", "Indeterminate")
            _result = "판정불가"
            If RefrigerantProcess > 0 And RefrigerantProcess < 8 Then
                lblRunStatus.Text = IIf(language.ToString() = "ko", String.Format(" {0}/8 단계", RefrigerantProcess), String.Format(" {0}/8 Step", RefrigerantProcess))

                lblTime.Text = CI.SecondToStr(sw.Elapsed)

                btnEEPData.Enabled = False
                UltraProgressBar2.Enabled = True
                UltraProgressBar2.Value = (RefrigerantProcess / 8) * 100
            Else

                lblTime.Text = "--"

                btnEEPData.Enabled = False
                UltraProgressBar2.Enabled = False
                UltraProgressBar2.Value = 0

            End If

        ElseIf RefrigerantResult = 3 Then

            lblRunStatus.Text = IIf(language.ToString() = "ko", "과냉도 확보불가", "Subcool Lack")
            _result = "과냉도 확보불가"
            If RefrigerantProcess > 0 And RefrigerantProcess < 8 Then
                lblRunStatus.Text = IIf(language.ToString() = "ko", String.Format(" {0}/8 단계", RefrigerantProcess), String.Format(" {0}/8 Step", RefrigerantProcess))

                lblTime.Text = CI.SecondToStr(sw.Elapsed)

                btnEEPData.Enabled = False
                UltraProgressBar2.Enabled = True
                UltraProgressBar2.Value = (RefrigerantProcess / 8) * 100

            Else

                lblTime.Text = "--"

                btnEEPData.Enabled = False
                UltraProgressBar2.Enabled = False
                UltraProgressBar2.Value = 0

            End If

        End If

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        ' / is floating-point division, so this holds only while ModulesAdded is 0. The first click
        ' adds option 10, and later clicks add option 14.
        If ModulesAdded / 2 = 0 Then

            Dim Mdl As New CModule()

            Mdl.ProjectCode = 81
            Mdl.OptionCode = 10
            ' OdCount is raised first, so the new module goes into slot OdCount - 1, right after
            ' the existing ones.
            dvmData.OdCount = dvmData.OdCount + 1
            Dim Index = dvmData.OdCount - 1
            dvmData.MdlList(Index) = Mdl


        Else
            Dim Mdl As New CModule()

            Mdl.ProjectCode = 81
            Mdl.OptionCode = 14

            dvmData.OdCount = dvmData.OdCount + 1
            Dim Index = dvmData.OdCount - 1
            dvmData.MdlList(Index) = Mdl


        End If


        ModulesAdded = ModulesAdded + 1
    End Sub

    ''' <summary>
    ''' IsJudgeSC and IsJudgeSim are set in CondSim_SimulCompleted; all three are passed to the
    ''' result controls by Display.
    ''' </summary>
    Dim IsJudgeSC As CI.enmJudgeSC
    Dim IsJudgeDOE As CI.enmJudgeDOE
    Dim IsJudgeSim As CI.enmJudgeDOE
    ''' <summary>
    ''' Adds an indoor unit with ProjectCode 66, which DBLoading maps to family 6, and capacity
    ''' 14500; its keycode is the next 1-based position.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim keycode As Integer = dvmData.IdList.Count + 1
        Dim IDN As New CIdUnit(keycode)
        IDN.ProjectCode = 66
        IDN.OptionCode = 14500

        dvmData.IdList.Add(IDN)
    End Sub

    ''' <summary>
    ''' Kept across calls: LastProcess between timer ticks and ModulesAdded between Button3 clicks.
    ''' </summary>
    Dim LastProcess, ModulesAdded As Integer
    ''' <summary>
    ''' Raises the same data request as btnEEPData, without the emulator branch and without
    ''' disabling any button.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        RaiseEvent RefrigerantDataRequested(Me, New EventArgs)
    End Sub

End Class
