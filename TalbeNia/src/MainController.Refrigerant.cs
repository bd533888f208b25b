using SSim;
using TalbeNia.Shared;
using TalbeNia.Service;

namespace TalbeNia.Controller
{
    /// <summary>
    /// Refrigerant Detect: SSim's window follows the outdoor unit's own refrigerant check; its Data
    /// Import downloads the check's records (0x64 in Projects\RuleScript\ProtocolRule.xml), whose
    /// averages the window judges the charge from.
    /// </summary>
    public partial class MainController
    {
        private frmRef _refrigerantView;

        private void ShowRefrigerantDetect()
        {
            if (_refrigerantView != null)
            {
                _refrigerantView.Activate();
                return;
            }
            _refrigerantView = new frmRef();
            _refrigerantView.RefrigerantDataRequested += (sender, e) => ServiceManager.DeviceErrorHistoryService.RequestRefrigerantResult();
            ServiceManager.DeviceErrorHistoryService.StateChanged += DeviceErrorHistoryService_RefrigerantStateChanged;
            // Also when the window closes itself on opening (no unit data, or software too old).
            _refrigerantView.FormClosed += (sender, e) =>
            {
                ServiceManager.DeviceErrorHistoryService.StateChanged -= DeviceErrorHistoryService_RefrigerantStateChanged;
                _refrigerantView = null;
            };
            _refrigerantView.Show(_mainFrame);
        }

        private void DeviceErrorHistoryService_RefrigerantStateChanged(object sender, DeviceErrorHistoryStateEventArgs e)
        {
            if (e.State != DeviceErrorHistoryServiceState.RefrigerantDownloadFinished)
            {
                return;
            }
            // One table per outdoor unit address and one indoor snapshot per record.
            RefrigerantResult result = new RefrigerantResult();
            result.GetInputData(ServiceManager.DeviceErrorHistoryService.ErrorDataTable, ServiceManager.DeviceErrorHistoryService.IndoorHistories);
            _refrigerantView.GetParameter(result);
        }
    }
}
