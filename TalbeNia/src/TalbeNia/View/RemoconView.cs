/*
 * A remote control panel that sends commands to the units chosen in the unit list and shows the
 * state of the first chosen unit. Selecting list items rebuilds a shared list of item names, and
 * every button click goes through one handler that sends an action and a text value for that whole
 * list to the controller, then redraws the highlighted buttons. The panel is refreshed from the
 * first selected unit's data entities on each selection change and whenever the communication
 * service reports data from that unit's address. The last operation mode and fan speed are kept in
 * fields so each click redraws them the same way. Initialize loads the localized texts and clears
 * the selection, and the constructor does not call it.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using TalbeNia.Controller;

namespace TalbeNia.View
{
    /// <summary>
    /// D-Unit으로 부터 전송된 데이터 표시
    /// 
    /// 화면 : #17. AirCon 리모컨제어
    /// </summary>
    public partial class RemoconView : Form
    {
        /// <summary>
        /// Used to send every command, to step the set temperature, to look up a unit by address
        /// and to select or deselect all indoor units.
        /// </summary>
        private TalbeNia.Controller.RemoconController _remoconController;
        /// <summary>
        /// Holds the Name of each selected list item as a string. It is cleared and rebuilt on
        /// every selection change and passed whole as the target of each command. Only element 0
        /// decides what the panel shows.
        /// </summary>
        private ArrayList _seletectDevice;
        /// <summary>
        /// The fan speed last chosen or read from a unit. It starts at AUTO and is redrawn after
        /// every button click, not only after fan clicks.
        /// </summary>
        private FanSpeed _fanSpeed;
        /// <summary>
        /// Backing value for SetTemp. It is 0 until a unit reports a set temperature, and clearing
        /// the selection resets it to 0.
        /// </summary>
        private int _setTemp;
        /// <summary>
        /// Mirrors the individual-access checkbox and is passed as the last argument of every
        /// ExecuteRemocon call.
        /// </summary>
        private bool _setIndivisual;
        /// <summary>
        /// The operation mode last chosen or read from a unit. Because it starts at AUTO, the first
        /// click on any button highlights Auto even before a unit has reported a mode.
        /// </summary>
        private Operation _opMode = Operation.AUTO;
        /// <summary>
        /// Backing value for WaterSetTemp. It starts at 0 and is pulled into 30 to 50 on the first
        /// up or down press.
        /// </summary>
        private int _waterSetTemp;

        /// <summary>
        /// Takes the controller that every later command and lookup goes through. The form still
        /// needs Initialize for its texts.
        /// </summary>
        public RemoconView(RemoconController remoconController)
        {
            // Must run before anything else here, because SetUnSelectAllButton and the SetTemp
            // setter use the controls it creates.
            InitializeComponent();

            // The selection list is created empty, and fan speed and set temperature start at
            // their neutral values before the first redraw.
            this._remoconController = remoconController;
            this._seletectDevice = new ArrayList();
            this._fanSpeed = FanSpeed.AUTO;
            this._setTemp = 0;
            this._setIndivisual = false;

            // Clears every highlight and shows 0 as the set temperature, so the panel starts with
            // nothing marked.
            this.SetUnSelectAllButton();

            // The panel follows the first selected unit's data, so a command's effect shows.
            TalbeNia.Service.ServiceManager.CommunicationService.EntityReceived += (sender, e) =>
            {
                // The first selected name is parsed as an int address for each received entity. A
                // name that is not numeric text makes int.Parse throw inside this handler.
                if (this._seletectDevice.Count > 0 && e.DataEntity.SenderAddress == int.Parse((string)this._seletectDevice[0])) this.UpdatePanelStatus();
            };
        }

        /// <summary>
        /// Setting the value also writes it to the read-only text box, so every assignment
        /// refreshes the display. The getter returns the stored int, not the box text.
        /// </summary>
        public int SetTemp
        {
            get { return this._setTemp; }
            set 
            { 
                this._setTemp = value;
                this._uiTempTextBox.Text = this._setTemp.ToString();
            }
        }

        /// <summary>
        /// Works like SetTemp, but for the hot water set temperature and its own read-only text
        /// box.
        /// </summary>
        public int WaterSetTemp
        {
            get { return this._waterSetTemp; }
            set
            {
                this._waterSetTemp = value;
                this._uiWaterTempTextBox.Text = this._waterSetTemp.ToString();
            }
        }

        /// <summary>
        /// Clears the stored selection but leaves the list view's own selection and the button
        /// highlights as they are. It then sets the window, checkbox, group and button texts
        /// through LocalText, reading app texts for the title and checkboxes and domain texts for
        /// the rest. The vent buttons are not set here and keep their texts from the form
        /// resources.
        /// </summary>
        public void Initialize()
        {
            this._seletectDevice.Clear();

            this.checkBox_IndivisualAccess.Text = TalbeNia.Shared.LocalText.GetInstance().GetAppText("Remote_DisableIndividualControl");

            this.Text = TalbeNia.Shared.LocalText.GetInstance().GetAppText("Remote_Title");
            this.CheckBox_AllSelect.Text = TalbeNia.Shared.LocalText.GetInstance().GetAppText("Remote_SelectAll");
            this._uiSetTempGroup.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Indoor_SetTemp");
            this._uiOpModeGroup.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_OpMode");
            this._uiFanSpeedGroup.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Indoor_FanSpeed");
            this._uiHydroGroup.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Hydro_Power");
            this._uiWaterOpGroup.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Hydro_OpMode");

            this._uiOperAutoButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_OpAuto");
            this._uiOperCoolButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_OpCool");
            this._uiOperHeatButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_OpHeat");
            this._uiOperFanButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_OpFan");
            this._uiOperDryButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_OpDry");
            this._uiFanAutoButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_FanAuto");
            this._uiFanLowButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_FanLow");
            this._uiFanMiddleButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_FanMid");
            this._uiFanHighButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_FanHigh");
            this._uiWaterOnButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Hydro_HotWaterOn");
            this._uiWaterOffButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Hydro_HotWaterOff");
            this._uiHydroSaveButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_OpHydroEco");
            this._uiHydroNormalButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_OpHydroStandard");
            this._uiHydroPowerButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_OpHydroPower");
            this._uiHydroForceButton.Text = TalbeNia.Shared.LocalText.GetInstance().GetDomainText("Idiom_OpHydroForce");
        }

        /// <summary>
        /// Closing by the user hides the window and cancels the close, so the same instance and its
        /// selection can be shown again. It is really closed when its owner form closes, and on an
        /// exit or shutdown.
        /// </summary>
        private void RemoconView_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Only a close started by the user is turned into a hide. Every other close reason
            // goes ahead.
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                this.Hide();
            }
        }

        private void TempButton_Click(object sender, EventArgs e)
        {
            if (sender == this._uiTempUpButton)
            {
                this.SetTemp = this._remoconController.SetTempUp(this.SetTemp);
            }
            else
            {
                this.SetTemp = this._remoconController.SetTempDown(this.SetTemp);
            }
        }

        /// <summary>
        /// Stores the speed, then gives the matching button a SkyBlue fill and resets the other
        /// three. Setting both BackColor and BackColor2 gives an even fill whatever gradient the
        /// button style draws. A value outside the four cases is stored but changes no button.
        /// </summary>
        private void SetFanButtonAppearaceToHottracked(FanSpeed fanspeed)
        {
            this._fanSpeed = fanspeed;
            switch (fanspeed)
            {
                case FanSpeed.AUTO:
                    this._uiFanAutoButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiFanAutoButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiFanHighButton.Appearance.Reset();
                    this._uiFanLowButton.Appearance.Reset();
                    this._uiFanMiddleButton.Appearance.Reset();
                    break;
                case FanSpeed.HIGH:
                    this._uiFanHighButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiFanHighButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiFanAutoButton.Appearance.Reset();
                    this._uiFanLowButton.Appearance.Reset();
                    this._uiFanMiddleButton.Appearance.Reset();
                    break;
                case FanSpeed.LOW:
                    this._uiFanLowButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiFanLowButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiFanAutoButton.Appearance.Reset();
                    this._uiFanHighButton.Appearance.Reset();
                    this._uiFanMiddleButton.Appearance.Reset();
                    break;
                case FanSpeed.MIDDLE:
                    this._uiFanMiddleButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiFanMiddleButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiFanAutoButton.Appearance.Reset();
                    this._uiFanHighButton.Appearance.Reset();
                    this._uiFanLowButton.Appearance.Reset();
                    break;
            }
        }

        /// <summary>
        /// Covers ten buttons across the mode group and the vent group. For each of the ten handled
        /// values, exactly one button turns SkyBlue and the other nine are reset. The value is
        /// stored first, so later redraws in ControlButton_Click reuse it.
        /// </summary>
        private void SetOperButtonAppearaceToHottracked(Operation oper)
        {
            this._opMode = oper;
            switch (oper)
            {
                case Operation.AUTO:
                    this._uiOperAutoButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOperAutoButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOperCoolButton.Appearance.Reset();
                    this._uiOperDryButton.Appearance.Reset();
                    this._uiOperFanButton.Appearance.Reset();
                    this._uiOperHeatButton.Appearance.Reset();
                    this._uiOperAirFreshButton.Appearance.Reset();
                    this._uiOperAutoVentButton.Appearance.Reset();
                    this._uiOperExchangeVentButton.Appearance.Reset();
                    this._uiOperNormalVentButton.Appearance.Reset();
                    this._uiOperSleepButton.Appearance.Reset();
                    break;
                case Operation.COOL:
                    this._uiOperCoolButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOperCoolButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOperAutoButton.Appearance.Reset();
                    this._uiOperDryButton.Appearance.Reset();
                    this._uiOperFanButton.Appearance.Reset();
                    this._uiOperHeatButton.Appearance.Reset();
                    this._uiOperAirFreshButton.Appearance.Reset();
                    this._uiOperAutoVentButton.Appearance.Reset();
                    this._uiOperExchangeVentButton.Appearance.Reset();
                    this._uiOperNormalVentButton.Appearance.Reset();
                    this._uiOperSleepButton.Appearance.Reset();
                    break;
                case Operation.DRY:
                    this._uiOperDryButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOperDryButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOperAutoButton.Appearance.Reset();
                    this._uiOperCoolButton.Appearance.Reset();
                    this._uiOperFanButton.Appearance.Reset();
                    this._uiOperHeatButton.Appearance.Reset();
                    this._uiOperAirFreshButton.Appearance.Reset();
                    this._uiOperAutoVentButton.Appearance.Reset();
                    this._uiOperExchangeVentButton.Appearance.Reset();
                    this._uiOperNormalVentButton.Appearance.Reset();
                    this._uiOperSleepButton.Appearance.Reset();
                    break;
                case Operation.FAN:
                    this._uiOperFanButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOperFanButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOperAutoButton.Appearance.Reset();
                    this._uiOperCoolButton.Appearance.Reset();
                    this._uiOperDryButton.Appearance.Reset();
                    this._uiOperHeatButton.Appearance.Reset();
                    this._uiOperAirFreshButton.Appearance.Reset();
                    this._uiOperAutoVentButton.Appearance.Reset();
                    this._uiOperExchangeVentButton.Appearance.Reset();
                    this._uiOperNormalVentButton.Appearance.Reset();
                    this._uiOperSleepButton.Appearance.Reset();
                    break;
                case Operation.HEAT:
                    this._uiOperHeatButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOperHeatButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOperAutoButton.Appearance.Reset();
                    this._uiOperCoolButton.Appearance.Reset();
                    this._uiOperDryButton.Appearance.Reset();
                    this._uiOperFanButton.Appearance.Reset();
                    this._uiOperAirFreshButton.Appearance.Reset();
                    this._uiOperAutoVentButton.Appearance.Reset();
                    this._uiOperExchangeVentButton.Appearance.Reset();
                    this._uiOperNormalVentButton.Appearance.Reset();
                    this._uiOperSleepButton.Appearance.Reset();
                    break;
                case Operation.AIRFRESH:
                    this._uiOperAirFreshButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOperAirFreshButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOperHeatButton.Appearance.Reset();
                    this._uiOperAutoButton.Appearance.Reset();
                    this._uiOperCoolButton.Appearance.Reset();
                    this._uiOperDryButton.Appearance.Reset();
                    this._uiOperFanButton.Appearance.Reset();
                    this._uiOperAutoVentButton.Appearance.Reset();
                    this._uiOperExchangeVentButton.Appearance.Reset();
                    this._uiOperNormalVentButton.Appearance.Reset();
                    this._uiOperSleepButton.Appearance.Reset();
                    break;
                case Operation.AUTOVENT:
                    this._uiOperAutoVentButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOperAutoVentButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOperHeatButton.Appearance.Reset();
                    this._uiOperAutoButton.Appearance.Reset();
                    this._uiOperCoolButton.Appearance.Reset();
                    this._uiOperDryButton.Appearance.Reset();
                    this._uiOperFanButton.Appearance.Reset();
                    this._uiOperAirFreshButton.Appearance.Reset();
                    this._uiOperExchangeVentButton.Appearance.Reset();
                    this._uiOperNormalVentButton.Appearance.Reset();
                    this._uiOperSleepButton.Appearance.Reset();
                    break;
                case Operation.EXCHANGEVENT:
                    this._uiOperExchangeVentButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOperExchangeVentButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOperHeatButton.Appearance.Reset();
                    this._uiOperAutoButton.Appearance.Reset();
                    this._uiOperCoolButton.Appearance.Reset();
                    this._uiOperDryButton.Appearance.Reset();
                    this._uiOperFanButton.Appearance.Reset();
                    this._uiOperAirFreshButton.Appearance.Reset();
                    this._uiOperAutoVentButton.Appearance.Reset();
                    this._uiOperNormalVentButton.Appearance.Reset();
                    this._uiOperSleepButton.Appearance.Reset();
                    break;
                case Operation.NORMALVENT:
                    this._uiOperNormalVentButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOperNormalVentButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOperHeatButton.Appearance.Reset();
                    this._uiOperAutoButton.Appearance.Reset();
                    this._uiOperCoolButton.Appearance.Reset();
                    this._uiOperDryButton.Appearance.Reset();
                    this._uiOperFanButton.Appearance.Reset();
                    this._uiOperAirFreshButton.Appearance.Reset();
                    this._uiOperAutoVentButton.Appearance.Reset();
                    this._uiOperExchangeVentButton.Appearance.Reset();
                    this._uiOperSleepButton.Appearance.Reset();
                    break;
                case Operation.SLEEP:
                    this._uiOperSleepButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOperSleepButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOperHeatButton.Appearance.Reset();
                    this._uiOperAutoButton.Appearance.Reset();
                    this._uiOperCoolButton.Appearance.Reset();
                    this._uiOperDryButton.Appearance.Reset();
                    this._uiOperFanButton.Appearance.Reset();
                    this._uiOperAirFreshButton.Appearance.Reset();
                    this._uiOperAutoVentButton.Appearance.Reset();
                    this._uiOperExchangeVentButton.Appearance.Reset();
                    this._uiOperNormalVentButton.Appearance.Reset();
                    break;
            }
        }


        /// <summary>
        /// Unlike the fan and mode versions, this stores nothing. Each of the four handled values
        /// highlights one hydro mode button and resets the other three. Any other value leaves all
        /// four unchanged.
        /// </summary>
        private void SetWaterOperButtonAppearaceToHottracked(HydroOperation operation)
        {
            switch (operation)
            {
                case HydroOperation.HydroForce:
                    this._uiHydroForceButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiHydroForceButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiHydroNormalButton.Appearance.Reset();
                    this._uiHydroPowerButton.Appearance.Reset();
                    this._uiHydroSaveButton.Appearance.Reset();
                    break;
                case HydroOperation.HydroSave:
                    this._uiHydroForceButton.Appearance.Reset();
                    this._uiHydroNormalButton.Appearance.Reset();
                    this._uiHydroPowerButton.Appearance.Reset();
                    this._uiHydroSaveButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiHydroSaveButton.Appearance.BackColor2 = Color.SkyBlue;
                    break;
                case HydroOperation.HydroNormal:
                    this._uiHydroForceButton.Appearance.Reset();
                    this._uiHydroNormalButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiHydroNormalButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiHydroPowerButton.Appearance.Reset();
                    this._uiHydroSaveButton.Appearance.Reset();
                    break;
                case HydroOperation.HydroPower:
                    this._uiHydroForceButton.Appearance.Reset();
                    this._uiHydroNormalButton.Appearance.Reset();
                    this._uiHydroPowerButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiHydroPowerButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiHydroSaveButton.Appearance.Reset();
                    break;
            }
        }

        /// <summary>
        /// When isOper is false nothing changes. This is how clicks on non-power buttons leave the
        /// current on/off highlight alone.
        /// </summary>
        private void SetOnOffButtonAppearaceToHottracked(bool isOn, bool isOper)
        {
            if (isOper)
            {
                if (isOn)
                {
                    this._uiOnButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOnButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOffButton.Appearance.Reset();
                }
                else
                {
                    this._uiOffButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiOffButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiOnButton.Appearance.Reset();
                }
            }
        }

        /// <summary>
        /// The Click handler for every button on the form, chosen by comparing sender with each
        /// field. A branch sends a command, records state, or both. After any branch the mode, fan
        /// and on/off highlights are redrawn. The hot water branches redraw their own buttons
        /// inside the branch, because the closing redraw does not cover them.
        /// </summary>
        private void ControlButton_Click(object sender, EventArgs e)
        {
            // These defaults mean the closing on/off redraw does nothing unless one of the two
            // power branches sets isOper.
            bool isOn = true;
            bool isOper = false;

            if (sender == this._uiOperAutoButton)
            {
                this._opMode = Operation.AUTO;
                // The value is sent as a lowercase word for the chosen mode. _opMode is set before
                // the call, so the highlight follows the click whatever the command does.
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.ACMode, "auto", this._setIndivisual);
            }
            else if (sender == this._uiOperCoolButton)
            {
                this._opMode = Operation.COOL;
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.ACMode, "cool", this._setIndivisual);
            }
            else if (sender == this._uiOperDryButton)
            {
                this._opMode = Operation.DRY;
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.ACMode, "dry", this._setIndivisual);
            }
            else if (sender == this._uiOperFanButton)
            {
                this._opMode = Operation.FAN;
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.ACMode, "fan", this._setIndivisual);
            }
            else if (sender == this._uiOperHeatButton)
            {
                this._opMode = Operation.HEAT;
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.ACMode, "heat", this._setIndivisual);
            }
            else if (sender == this._uiOperAirFreshButton)
            {
                this._opMode = Operation.AIRFRESH;
            }
            else if (sender == this._uiOperAutoVentButton)
            {
                this._opMode = Operation.AUTOVENT;
            }
            else if (sender == this._uiOperExchangeVentButton)
            {
                this._opMode = Operation.EXCHANGEVENT;
            }
            else if (sender == this._uiOperNormalVentButton)
            {
                this._opMode = Operation.NORMALVENT;
            }
            else if (sender == this._uiOperSleepButton)
            {
                this._opMode = Operation.SLEEP;
            }
            else if (sender == this._uiFanAutoButton)
            {
                // The command goes out before _fanSpeed is updated, and the fan highlight is
                // redrawn after the chain from the stored field.
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.FanSpeed, "auto", this._setIndivisual);
                this._fanSpeed = FanSpeed.AUTO;
            }
            else if (sender == this._uiFanHighButton)
            {
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.FanSpeed, "high", this._setIndivisual);
                this._fanSpeed = FanSpeed.HIGH;
            }
            else if (sender == this._uiFanLowButton)
            {
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.FanSpeed, "low", this._setIndivisual);
                this._fanSpeed = FanSpeed.LOW;
            }
            else if (sender == this._uiFanMiddleButton)
            {
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.FanSpeed, "mid", this._setIndivisual);
                this._fanSpeed = FanSpeed.MIDDLE;
            }
            else if (sender == this._uiTempUpButton)
            {
                // SetTempUp computes the new value from the current one. The property is updated
                // before sending, so the sent text matches the number shown.
                this.SetTemp = this._remoconController.SetTempUp(this.SetTemp);
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.ACTemp, this.SetTemp.ToString(), this._setIndivisual);
            }
            else if (sender == this._uiTempDownButton)
            {
                // Works like the up branch: SetTempDown computes the value, which is shown and
                // then sent as its decimal text.
                this.SetTemp = this._remoconController.SetTempDown(this.SetTemp);
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.ACTemp, this.SetTemp.ToString(), this._setIndivisual);
            }
            else if (sender == this._uiOnButton)
            {
                // Sets isOper with the power state, so the closing redraw highlights On here and
                // Off in the next branch.
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.Power, "on", this._setIndivisual);
                isOper = true;
                isOn = true;
            }
            else if (sender == this._uiOffButton)
            {
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.Power, "off", this._setIndivisual);
                isOper = true;
                isOn = false;
            }
            else if (sender == this._uiWaterOnButton)
            {
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.WaterPower, "on", this._setIndivisual);
                // The hot water highlight is drawn right away, because the closing redraw has no
                // hot water step.
                this.SetHotWaterOnOffButtonAppearaceToHottracked(true, true);
            }
            else if (sender == this._uiWaterOffButton)
            {
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.WaterPower, "off", this._setIndivisual);
                this.SetHotWaterOnOffButtonAppearaceToHottracked(false, true);
            }
            else if (sender == this._uiHydroSaveButton)
            {
                // Each hydro mode button sends its lowercase mode word and then highlights itself
                // through SetWaterOperButtonAppearaceToHottracked.
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.WaterMode, "save", this._setIndivisual);
                this.SetWaterOperButtonAppearaceToHottracked(HydroOperation.HydroSave);
            }
            else if (sender == this._uiHydroNormalButton)
            {
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.WaterMode, "normal", this._setIndivisual);
                this.SetWaterOperButtonAppearaceToHottracked(HydroOperation.HydroNormal);
            }
            else if (sender == this._uiHydroPowerButton)
            {
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.WaterMode, "power", this._setIndivisual);
                this.SetWaterOperButtonAppearaceToHottracked(HydroOperation.HydroPower);
            }
            else if (sender == this._uiHydroForceButton)
            {
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.WaterMode, "force", this._setIndivisual);
                this.SetWaterOperButtonAppearaceToHottracked(HydroOperation.HydroForce);
            }
            else if (sender == this._uiWaterTempUp)
            {
                // The hot water temperature is kept within 30 to 50, also when it starts outside
                // (0 when the unit reports none). At a limit, the unchanged value is still sent
                // again. For example, pressing Up at 50 sends 50.
                this.WaterSetTemp = Math.Min(Math.Max(this.WaterSetTemp + 1, 30), 50);
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.WaterTemp, this.WaterSetTemp.ToString(), this._setIndivisual);
            }
            else if (sender == this._uiWaterTempDown)
            {
                // Clamps the other way round from the up branch. Starting from 0, 0 - 1 = -1,
                // which stays -1 under Min with 50 and becomes 30 under Max with 30, so Down from
                // no value sends 30. At 30 it computes 29 and sends 30 again.
                this.WaterSetTemp = Math.Max(Math.Min(this.WaterSetTemp - 1, 50), 30);
                this._remoconController.ExecuteRemocon(this._seletectDevice, Action.WaterTemp, this.WaterSetTemp.ToString(), this._setIndivisual);
            }

            // Redraws from the stored fields. A temperature or hot water press therefore also
            // reapplies the mode and fan highlights. The on/off highlight changes only after a
            // power button.
            this.SetOperButtonAppearaceToHottracked(this._opMode);
            this.SetFanButtonAppearaceToHottracked(this._fanSpeed);
            this.SetOnOffButtonAppearaceToHottracked(isOn, isOper);          
        }

        /// <summary>
        /// Rebuilds the selection from the list's current SelectedItems each time the event fires.
        /// With several items changing at once, the rebuild and the panel refresh run once per
        /// event. The order of the list, and so which unit the panel shows, is whatever order
        /// SelectedItems gives.
        /// </summary>
        private void _uiUnitList_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            this._seletectDevice.Clear();

            foreach (ListViewItem item in (sender as ListView).SelectedItems)
            {
                // The item's Name, not its displayed text, is stored. Elsewhere it is parsed as
                // the unit address.
                this._seletectDevice.Add(item.Name);
            }

            this.UpdatePanelStatus();
        }

        /// <summary>
        /// Shows the state of only the first selected unit, even when several are selected. Keys
        /// the unit lacks fall back to power off, mode AUTO and fan AUTO. The set temperature, hot
        /// water highlights and water temperature keep their previous values when their keys are
        /// missing.
        /// </summary>
        private void UpdatePanelStatus()
        {
            if (this._seletectDevice.Count > 0)
            {
                string selectedKey = (string)this._seletectDevice[0];
                // The key is parsed as an int address for the controller lookup. Non-numeric text
                // throws here.
                TalbeNia.Shared.DeviceUnit unit = this._remoconController.GetDevice(int.Parse(selectedKey));

                bool isOn = false;
                if (unit.DataEntities.ContainsKey("CK0001"))
                {
                    // Convert.ToBoolean treats any nonzero numeric value as on and zero as off.
                    isOn = Convert.ToBoolean(unit.DataEntities["CK0001"].NumericValue);
                }

                // The flags are checked in a fixed order and the first one equal to 1 wins. If
                // both "2051" and "2050" are 1, the mode shown is COOL. If none is 1, it stays
                // AUTO.
                Operation mode = Operation.AUTO;
                if (unit.DataEntities.ContainsKey("2051") && unit.DataEntities["2051"].NumericValue == 1)
                {
                    mode = Operation.COOL;
                }
                else if (unit.DataEntities.ContainsKey("2052") && unit.DataEntities["2052"].NumericValue == 1)
                {
                    mode = Operation.DRY;
                }
                else if (unit.DataEntities.ContainsKey("2053") && unit.DataEntities["2053"].NumericValue == 1)
                {
                    mode = Operation.FAN;
                }
                else if (unit.DataEntities.ContainsKey("2050") && unit.DataEntities["2050"].NumericValue == 1)
                {
                    mode = Operation.HEAT;
                }
                else if (unit.DataEntities.ContainsKey("2055") && unit.DataEntities["2055"].NumericValue == 1)
                {
                    mode = Operation.AUTO;
                }

                FanSpeed fs = FanSpeed.AUTO;
                if( unit.DataEntities.ContainsKey("CK0004") )
                {
                    // Codes 0, 2, 4 and 5 map to auto, low, middle and high. Any other code, such
                    // as 1 or 3, shows as AUTO.
                    switch((int)unit.DataEntities["CK0004"].NumericValue)
                    {
                        case 0: fs =FanSpeed.AUTO; break;
                        case 2: fs =FanSpeed.LOW; break;
                        case 4: fs =FanSpeed.MIDDLE; break;
                        case 5: fs =FanSpeed.HIGH; break;
                        default: fs = FanSpeed.AUTO; break;
                    }
                }

                this.SetFanButtonAppearaceToHottracked(fs);
                this.SetOperButtonAppearaceToHottracked(mode);
                // The power highlight is always drawn from the unit here, so either On or Off is
                // marked. A unit without CK0001 shows Off.
                this.SetOnOffButtonAppearaceToHottracked(isOn, true);


                if (unit.DataEntities.ContainsKey("CK0003"))
                {
                    TalbeNia.Shared.DataEntity de = unit.DataEntities["CK0003"];
                    // The set temperature comes from PresentData rather than NumericValue. A value
                    // Convert.ToInt32 cannot convert throws out of this method.
                    this.SetTemp = Convert.ToInt32(de.PresentData);
                }

                if (unit.DataEntities.ContainsKey("HotWaterOnOff"))
                {

                    // Only a value of exactly 1 counts as on. Any other value highlights Off.
                    if (unit.DataEntities["HotWaterOnOff"].NumericValue == 1)
                    {
                        this.SetHotWaterOnOffButtonAppearaceToHottracked(true, true);
                    }
                    else
                    {
                        this.SetHotWaterOnOffButtonAppearaceToHottracked(false, true);
                    }
                }

                HydroOperation hydroOper = HydroOperation.NoHydro;
                if (unit.DataEntities.ContainsKey("HotWaterMode"))
                {
                    // Codes 0 to 3 map to force, save, normal and power, and any other code shows
                    // Normal. The highlight is drawn only when the key exists, so without it the
                    // previous unit's hydro highlight stays.
                    switch ((int)unit.DataEntities["HotWaterMode"].NumericValue)
                    {
                        case 0: hydroOper = HydroOperation.HydroForce;  break;
                        case 1: hydroOper = HydroOperation.HydroSave;   break;
                        case 2: hydroOper = HydroOperation.HydroNormal;  break;
                        case 3: hydroOper = HydroOperation.HydroPower;  break;
                        default: hydroOper = HydroOperation.HydroNormal; break;
                    }
                    SetWaterOperButtonAppearaceToHottracked(hydroOper);
                }

                if (unit.DataEntities.ContainsKey("HotWaterSetTemp"))
                {
                    TalbeNia.Shared.DataEntity de = unit.DataEntities["HotWaterSetTemp"];
                    // Becomes the starting point for the next water up or down press, before that
                    // press clamps it into 30 to 50.
                    this.WaterSetTemp = Convert.ToInt32(de.PresentData);
                }
                
            }
            else
            {
                // With nothing selected, all highlights are cleared and the set temperature shows
                // 0.
                this.SetUnSelectAllButton();
            }
        }

        /// <summary>
        /// Works like the power on/off version. When enable is false nothing changes, otherwise one
        /// of the two hot water buttons turns SkyBlue and the other is reset.
        /// </summary>
        private void SetHotWaterOnOffButtonAppearaceToHottracked(bool power, bool enable)
        {
            if (enable)
            {
                if (power)
                {
                    this._uiWaterOnButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiWaterOnButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiWaterOffButton.Appearance.Reset();
                }
                else
                {
                    this._uiWaterOffButton.Appearance.BackColor = Color.SkyBlue;
                    this._uiWaterOffButton.Appearance.BackColor2 = Color.SkyBlue;
                    this._uiWaterOnButton.Appearance.Reset();
                }
            }
        }

        /// <summary>
        /// Resets all twenty-two buttons that any highlight method colors and sets the set
        /// temperature to 0. WaterSetTemp and its text box are left as they are, so the next water
        /// step starts from the last value.
        /// </summary>
        private void SetUnSelectAllButton()
        {
            this._uiFanAutoButton.Appearance.Reset();
            this._uiFanHighButton.Appearance.Reset();
            this._uiFanLowButton.Appearance.Reset();
            this._uiFanMiddleButton.Appearance.Reset();
            this._uiOperAutoButton.Appearance.Reset();
            this._uiOperCoolButton.Appearance.Reset();
            this._uiOperDryButton.Appearance.Reset();
            this._uiOperFanButton.Appearance.Reset();
            this._uiOperHeatButton.Appearance.Reset();
            this._uiOperAirFreshButton.Appearance.Reset();
            this._uiOperAutoVentButton.Appearance.Reset();
            this._uiOperExchangeVentButton.Appearance.Reset();
            this._uiOperNormalVentButton.Appearance.Reset();
            this._uiOperSleepButton.Appearance.Reset();
            this._uiHydroForceButton.Appearance.Reset();
            this._uiHydroNormalButton.Appearance.Reset();
            this._uiHydroSaveButton.Appearance.Reset();
            this._uiHydroPowerButton.Appearance.Reset();
            this._uiOnButton.Appearance.Reset();
            this._uiOffButton.Appearance.Reset();

            this._uiWaterOnButton.Appearance.Reset();
            this._uiWaterOffButton.Appearance.Reset();

            this.SetTemp = 0;
        }

        private void CheckBox_AllSelect_CheckStateChanged(object sender, EventArgs e)
        {
            // Only asks the controller to select or deselect all indoor units. This handler does
            // not touch the list view or the stored selection itself.
            if (this.CheckBox_AllSelect.Checked)
            {
                this._remoconController.SelectAllIndoor();
            }
            else
            {
                this._remoconController.DeSelectAllIndoor();
            }
        }

        private void checkBox_IndivisualAccess_CheckStateChanged(object sender, EventArgs e)
        {
            // Read on each command, so changing the box affects only later clicks and sends
            // nothing by itself.
            this._setIndivisual = this.checkBox_IndivisualAccess.Checked;
        }

        private void _uiUnitList_Leave(object sender, EventArgs e)
        {
            // When focus leaves the unit list, it is put straight back on the list.
            this._uiUnitList.Focus();
        }

        private void RemoconView_Load(object sender, EventArgs e)
        {

        }
    }
}
