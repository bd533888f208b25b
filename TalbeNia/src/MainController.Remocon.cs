using System;
using System.Collections.Generic;
using System.Windows.Forms;

using TalbeNia.Shared;
using TalbeNia.Service;
using TalbeNia.View;

namespace TalbeNia.Controller
{
    /// <summary>
    /// The remote controller window (Controller in the ribbon).
    /// </summary>
    public partial class MainController
    {
        private RemoconController _remoconController;

        /// <summary>
        /// Shows the one remote window, owned by the main window (closing only hides it), listing
        /// the indoor units present now; each item is named by the unit's address.
        /// </summary>
        private void ShowRemoteController()
        {
            if (_remoconController == null)
            {
                _remoconController = new RemoconController();
                _remoconController.View.Owner = _mainFrame;
                _remoconController.View._uiUnitList.Columns.Add(LocalText.GetInstance().GetDomainText("Idiom_IndoorUnit"), 120);
            }
            RemoconView view = _remoconController.View;

            view._uiUnitList.Items.Clear();
            List<DeviceUnit> indoorUnits = ServiceManager.DeviceUnitService.GetDeviceGroup("IndoorUnit");
            if (indoorUnits != null)
            {
                foreach (DeviceUnit unit in indoorUnits)
                {
                    view._uiUnitList.Items.Add(unit.Address.ToString(), string.Format("{0:D2}", unit.UserAddress), -1);
                }
            }
            view.Initialize();
            view.Show();
            view.Activate();
        }
    }
}
