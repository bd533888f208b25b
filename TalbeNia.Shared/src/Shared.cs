using System;
using System.Windows.Forms;
using Infragistics.Win;

namespace TalbeNia.Shared
{
	/// <summary>
	/// The directories start with a backslash, so they are meant to be joined after a base path.
	/// localDataDirectory is relative to the working directory instead.
	/// </summary>
	public static class FilePathName
	{
		public const string recordDirectory = "\\S-NET pro\\RecordData";
        public const string reportDirectory = "\\S-NET pro\\Report";
        public const string settingDirectory = "\\S-NET pro\\Setting";

        public const string localDataDirectory = ".\\LocalData";

        public const string projectDirectory = "\\Projects";

        public const string helpDocDirectory = "\\HelpDoc";

        public const string baseReportDirectory = "\\ReportTemplate";

        public const string reportTemplateFile = "DBExport.xls";

        public const string errorCodeHelpFileEN	 = @"ErrorInfo_en.chm";
		public const string errorCodeHelpFileKO = @"ErrorInfo_kr.chm";

		/// <summary>
		/// The file names are used exactly as spelled, so a change must match the file on disk.
		/// </summary>
		public const string validValueHelpFileEN = @"Vaild_Range_en.chm";
		public const string validValueHelpFileKO = @"Vaild_Range_kr.chm";

        public const string manualHelpFileEN = @"S-NET pro User Manual_en.chm";
        public const string manualHelpFileKO = @"S-NET pro User Manual_kr.chm";
	}

    public enum GadgetDockStyle
    {
        Top,
        Bottom,
        Left,
        Right,
        FrameFloating,
        FrameMain,
        PanelFill,
        PanelNone
    }

	public enum MainViewEventType
	{
		/// <summary>
		/// MainView에서 시작 버튼이 클릭되면 발생한다.
		/// </summary>
		StartButtonClick = 1,
		/// <summary>
		/// MainView에서 정지 버튼이 클릭되면 발생한다.
		/// </summary>
		StopButtonClick = 2,
		/// <summary>
		/// MainView에서 파일 메뉴가 클릭되면 발생한다.
		/// </summary>
		SetFileMenuClick = 3,
		/// <summary>
		/// MainView에서 원시 데이터 버튼이 클릭되면 발생한다.
		/// </summary>
		RawDataViewButtonClick = 4,
		/// <summary>
		/// MainView에서 데이터 백업 버튼이 클릭되면 발생한다.
		/// </summary>
		DataBackupButtonClick = 5,
		/// <summary>
		/// MainView에서 리모콘 버튼이 클릭되면 발생한다.
		/// </summary>
		RemoconButtonClick = 6,
		/// <summary>
		/// MainView에서 그래프 버튼이 클릭되면 발생한다.
		/// </summary>
		GraphButtonClick = 7,
	}

	/// <summary>
	/// GraphView에 대한 이벤트를 처리할 수 있다.
	/// </summary>
	public enum GraphViewEventType
	{
		SelectFactorButtonClick = 1,
		SelectFactorViewCancleButtonClick = 2,
		SelectFactorViewOKButtonClick = 3,
	}

	public enum GagetEntityStyle
	{
		/// <summary>
		/// The comments on Ox, Hex and Lamp correspond to the Type strings read from the display
		/// rule in ColumnTableGadget.
		/// </summary>
		Text,		// 기본 텍스트
        Ox,         // On/Off : O, X
		Hex,		// Hex 값
		Lamp,		// 복수 에러 램프
		Switch
	}

	public interface ITrendView
	{
		/// <summary>
		/// 그래프에 표시하고자 하는 GadgetEntity에 대한 목록을 저장한다.
		/// </summary>
		NotificationCollection<GadgetEntity> GadgetEntities { get; }

		string Name { get; set; }

		/// <summary>
		/// 생성된 그래프의 개체를 구분한다.
		/// </summary>
		int Number { get; set; }

		/// <summary>
		/// 이 그래프에 표시되는 항목의 수
		/// </summary>
		int ItemCount { get; }

		/// <summary>
		/// 그래프에 표시되지 않는 Key에 대한 목록을 나타낸다.
		/// </summary>
		NotificationCollection<DisplayKEY> KeysOfNotGeneratedGadgetEntity { get; }

		/// <summary>
		/// Y축의 최대/최소값을 설정한다.
		/// </summary>
		/// <param name="minValue"></param>
		/// <param name="maxValue"></param>
		void Zoom(double minValue, double maxValue);

		/// <summary>
		/// 시간축 배율 변경
		/// </summary>
		/// <param name="second"></param>
		void SetTimeLength(int second);
	}

	public enum ChangeType
	{
		/// <summary>
		/// 개체가 추가되었다.
		/// </summary>
		Added,
		/// <summary>
		/// 개체가 제거되었다.
		/// </summary>
		Removed,
		/// <summary>
		/// 개체가 바뀌었다.
		/// </summary>
		Replaced,
		/// <summary>
		/// 모든 개체가 제거되었다.
		/// </summary>
		Cleared,
	}

	#region Enum Define

	/// <summary>
	/// These explicit values may be used as indexes or stored, so existing numbers should not be
	/// reassigned.
	/// </summary>
	public enum DeviceUnitValueType
	{
		ComSendNum = 0,
		ComRcvNum = 1,
		OutdoorNum = 2,
		IndoorNum = 3,
		ModelNum = 4
	}

	public enum IndoorOptionModeType
	{
		None,
        EnterDownload,
        SendGeneral,
        SendExtend,
        SendCompleteDownload,
        ResponseGeneal,
        ResponseExtend,
        ResponseCompleteDownload
	}

    public struct IndoorHistoryData
    {
        public int RoomTemp;
        public int EvaInTemp;
        public int EvaOutTemp;
        public int EEVStep;
    }

    public struct OutdoorRefrigerantData
    {
        public int CompCount;
        public double Tdb;
        public double FanStep;
        public double Pd;
        public double Ps;
        public double Hz1;
        public double Hz2;
        public double Td1;
        public double Td2;
        public double Tipm1;
        public double Tipm2;
        public double Tliquid;
        public double Tcondout;
        public double Ts;
    }

    public struct IndoorRefrigerantData
	{
        public double Tdb;
        public double Tevapin;
        public double Tevapout;
	}

    public enum IndoorOptionType : byte
    {
        None,
        Product,
        Installation,
        Cycle
    }


	#region Replay관련
	public enum ReceivePacketType
	{
		GeneralPacket,
        ErrorHistoryPacket,
        ErrorcodeHistoryPacket,
        KeyOperationHistoryPacket,
        KeyResetHistoryPacket,
		RefrigerantResult,
        EEPROM0x11,
        EEPROM0x31,
        EEPROM0xF6
	}

	public enum ReplayActionType
	{
		PathButtonClick,
		PlayButtonClick,
		PauseButtonClick,
		StopButtonClick,
		SimulationTimeChange,
		MouseDown,
		MouseUp,
		Started
	}

    public enum TaskState
    {
		Initial, 		// 시작이 안됨
		OnReading,		// 읽는 중
		OnWriting,		// 쓰는 중
        FailRetrying,   // 실패하여 재시도 하는 중
		WritingFinished,	// 완료
        WritingFailed,
        DisplayOptionCode   // 일체형 실내기의 경우 옵션코드를 읽어서 보여주는 상태
    }

	public enum MeasureType
	{
		None,
		Celsius,
		Fahrenheit,
		kW,
		Btu,
		kgfcm2,
        kPa,
        psi 
	}

	public enum DataEntityType
	{
		NUMERIC = 1,
		BOOL = 2,
		LIST = 3,
		MASK = 4
	}

	/// <summary>
	/// The numeric values are fixed and paired by position with CommunicationStatusColor. Add new
	/// states at the end only.
	/// </summary>
	public enum CommunicationStatus
	{
		Connected = 0,
        Disconnected = 1,			// 통신이 끊겨 있는 상태
        OnReplay = 2,				// 리플레이 중인 상태
        ReplayPaused = 3,			// 리플레이 일시 정지 상태
        IndoorOptionWriting = 4     // 실내기 옵션 다운로드 중 상태
	}

	public enum CommunicationStatusColor
	{
		Mark_Red = 0,	// 빨간점
		Mark_Green = 1,	// 초록점
        Mark_Blue = 2,   // 파란점
        Mark_Yellow = 3, // 노란점
        Mark_Gray = 4    // 회색점
	}

    public enum SendPacketType
	{
        RegisterDevice = 0,
        ResponseTracking,
        RequestControl,
        RequestEEPROMData,
        RequestDVMSErrorCode,
        RequestReportData,
        RequestDVMSKeyOperation,
        RequestDVMSKeyReset,
        RequestRefrigerantResult
	}

	public enum UserInfo
	{
        None,
        General,
        Advanced 
    }

    public enum AutoCheckModeState
    {
        NotCompleted,	// Product Info 정보 조회를 진행하지 않음
        Receiving,  	// Product Info 정보 조회가 진행중 
        Completed	    // Product Info 정보 조회가 종료됨
    }

    public enum SpecialPacket
    {
        ErrorCodeHistory = 0,
        KeyOperationHistory = 1,
        KeyResetHistory = 2,
        EEPROMStart0x11 = 3,
        EEPROMStart0x31 = 4,
        EEPROMStart0xF6 = 5
    }

    /// <summary>
    /// The numbers are explicit codes. Add new models with new numbers instead of renumbering
    /// existing ones.
    /// </summary>
    public enum OutdoorModelType
    {
        None = 0,
        Dvm_Geo = 1,
        Mini_Dvm_Inverter_3HP = 2,
        Mini_Dvm_Inverter_456HP = 3,
        Mini_Dvm_Digital = 4,
        Dvm_Slim_10HP = 5,
        Dvm_Slim_568HP = 6,
        Dvm_Water_20HP = 7,
        Dvm_Water_6810HP = 8,
        Dvm_Inverter = 9,
        Dvmp = 10,
        Dvmp2 = 11,
        Dvmp3_High = 12,
        Dvmp3 = 13,
        Dvmp4_Up = 14,
        Dvmp4 = 15,
        Dvm = 16,
        Ehs = 17,
        Fjmp = 18,
        Fjm = 19,
        Ghp_E = 20,
        Ghp_D = 21,
        Home_Dvm_23HP = 22, //  : HomeDVM+ 2HP, 3HP
        Home_Dvm_5HP = 23,  //  : HomeDVM+ 5HP
        Dvm_HR = 24,
        Dvm_HR2 = 25,
        RacInverter_485 = 26,
        RacInverter_AC = 27,
        CacInverter_2011 = 28,
        CacInverter = 29,
        CacNonInverter = 30,
        SuperFjm_3HP = 31, //  : SuperFJM+ 2HP, 3HP
        SuperFjm_456HP = 32, //  : SuperFJM+ 4HP, 5HP, 6HP
        DVM_S = 33
    }
    #endregion

	#endregion //Enum Define

	

	#region PacketDefinition

	public static class PacketDefinition
	{
		/// <summary>
		/// A full packet is 14 bytes. The duplicate-address form is 7 bytes, half of that.
		/// </summary>
		public const int PACKETLENGTH = 14;
		public const int PACKETLENGTH_DUPLICATEADDR = 7;
		/// <summary>
		/// The start and end marks are compared as raw byte values, so changing them changes how
		/// packets are framed.
		/// </summary>
		public const byte STARTMARK = 0x32;		// 헥사값 0x32 -> '2'의 아스키값에서 0x30을 뺀 값
		public const byte ENDMARK = 0x34;		// 헥사값 0x34 -> '4'의 아스키값에서 0x30을 뺀 값
	}

	#endregion

    #region Security

    public enum CRYPTO_METHOD : int
    {
        PC_ENCRYPT = 0,
        PC_DECRYPT = 1,
        SERVER_ENCRYPT = 2,
        SERVER_DECRYPT = 3
    }

    #endregion

	#region ReportWizard
	public enum ReportWizardDisplayStage
	{
		InstallationDisplay,
		DeviceDisplay,
		AutoCheckResult
	}
	#endregion

    #region RecentlyUsedFile
    public enum RecentlyUsedFileType
    {
        NOTDEFINE = 0,
        DVR = 1,
        DVP = 2
    }
    #endregion

}
