/*
 * Lists user requests and view states numbered implicitly from ReplayRequesting = 0, so each
 * member's value is its position; inserting or reordering members changes the value of every
 * member that follows.
 */
namespace TalbeNia.Controller
{
	public enum UserInterationState
	{
		ReplayRequesting = 0,
		ReplayStarted,

		SerialConnectRequesting,
		SerialDisconnectRequesting,
		SerialDisconnected,

		RemoteControllerRequesting,

		OptionShowRequesting,
		AboutShowRequesting,

		RecordStopRequesting,
		RecordStartRequesting,

		SerialPortChangRequest,

		ResetView,
		ReportWizardRequesting,
		BackupDirRequesting,
		HelpOpenRequesting,
		RangeHelpOpenRequesting,
		ErrorCodeRequesting,
		RawDataViewerOpenRequesting,
		TrackingViewerOpenRequesting,
		AbnormalDataBackupRequesting,
		EEPROMWriterOpenRequesting,
		IndoorOptionWriterOpenRequesting,
		RefrigerantOpenRequesting,
		AutoStartUpOpenRequesting,
		CloseApplication,
		DVM_S_HistoryRequesting
	}
}
