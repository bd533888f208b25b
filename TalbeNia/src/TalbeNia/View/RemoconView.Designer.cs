namespace TalbeNia.View
{
	partial class RemoconView
	{
		/// <summary> 
		/// 필수 디자이너 변수입니다.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary> 
		/// 사용 중인 모든 리소스를 정리합니다.
		/// </summary>
		/// <param name="disposing">관리되는 리소스를 삭제해야 하면 true이고, 그렇지 않으면 false입니다.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form 디자이너에서 생성한 코드

		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다. 
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RemoconView));
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            this._uiOpModeGroup = new System.Windows.Forms.GroupBox();
            this._uiOperDryButton = new Infragistics.Win.Misc.UltraButton();
            this._uiOperFanButton = new Infragistics.Win.Misc.UltraButton();
            this._uiOperHeatButton = new Infragistics.Win.Misc.UltraButton();
            this._uiOperCoolButton = new Infragistics.Win.Misc.UltraButton();
            this._uiOperAutoButton = new Infragistics.Win.Misc.UltraButton();
            this._uiFanSpeedGroup = new System.Windows.Forms.GroupBox();
            this._uiFanHighButton = new Infragistics.Win.Misc.UltraButton();
            this._uiFanMiddleButton = new Infragistics.Win.Misc.UltraButton();
            this._uiFanLowButton = new Infragistics.Win.Misc.UltraButton();
            this._uiFanAutoButton = new Infragistics.Win.Misc.UltraButton();
            this._uiSetTempGroup = new System.Windows.Forms.GroupBox();
            this._uiTempTextBox = new System.Windows.Forms.RichTextBox();
            this._uiTempDownButton = new Infragistics.Win.Misc.UltraButton();
            this._uiTempUpButton = new Infragistics.Win.Misc.UltraButton();
            this._uiUnitList = new MultiSelectListView();
            this.checkBox_IndivisualAccess = new System.Windows.Forms.CheckBox();
            this.CheckBox_AllSelect = new System.Windows.Forms.CheckBox();
            this._uiOnButton = new Infragistics.Win.Misc.UltraButton();
            this._uiOffButton = new Infragistics.Win.Misc.UltraButton();
            this._uiVentGroup = new System.Windows.Forms.GroupBox();
            this._uiOperAutoVentButton = new Infragistics.Win.Misc.UltraButton();
            this._uiOperSleepButton = new Infragistics.Win.Misc.UltraButton();
            this._uiOperAirFreshButton = new Infragistics.Win.Misc.UltraButton();
            this._uiOperExchangeVentButton = new Infragistics.Win.Misc.UltraButton();
            this._uiOperNormalVentButton = new Infragistics.Win.Misc.UltraButton();
            this._uiHydroGroup = new System.Windows.Forms.GroupBox();
            this._uiWaterTempTextBox = new System.Windows.Forms.RichTextBox();
            this._uiWaterTempDown = new Infragistics.Win.Misc.UltraButton();
            this._uiWaterTempUp = new Infragistics.Win.Misc.UltraButton();
            this._uiWaterOffButton = new Infragistics.Win.Misc.UltraButton();
            this._uiWaterOnButton = new Infragistics.Win.Misc.UltraButton();
            this._uiWaterOpGroup = new System.Windows.Forms.GroupBox();
            this._uiHydroForceButton = new Infragistics.Win.Misc.UltraButton();
            this._uiHydroPowerButton = new Infragistics.Win.Misc.UltraButton();
            this._uiHydroNormalButton = new Infragistics.Win.Misc.UltraButton();
            this._uiHydroSaveButton = new Infragistics.Win.Misc.UltraButton();
            this._uiOpModeGroup.SuspendLayout();
            this._uiFanSpeedGroup.SuspendLayout();
            this._uiSetTempGroup.SuspendLayout();
            this._uiVentGroup.SuspendLayout();
            this._uiHydroGroup.SuspendLayout();
            this._uiWaterOpGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // _uiOpModeGroup
            // 
            this._uiOpModeGroup.Controls.Add(this._uiOperDryButton);
            this._uiOpModeGroup.Controls.Add(this._uiOperFanButton);
            this._uiOpModeGroup.Controls.Add(this._uiOperHeatButton);
            this._uiOpModeGroup.Controls.Add(this._uiOperCoolButton);
            this._uiOpModeGroup.Controls.Add(this._uiOperAutoButton);
            resources.ApplyResources(this._uiOpModeGroup, "_uiOpModeGroup");
            this._uiOpModeGroup.Name = "_uiOpModeGroup";
            this._uiOpModeGroup.TabStop = false;
            // 
            // _uiOperDryButton
            // 
            this._uiOperDryButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOperDryButton, "_uiOperDryButton");
            this._uiOperDryButton.Name = "_uiOperDryButton";
            this._uiOperDryButton.UseAppStyling = false;
            this._uiOperDryButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperDryButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperDryButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiOperFanButton
            // 
            this._uiOperFanButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOperFanButton, "_uiOperFanButton");
            this._uiOperFanButton.Name = "_uiOperFanButton";
            this._uiOperFanButton.UseAppStyling = false;
            this._uiOperFanButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperFanButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperFanButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiOperHeatButton
            // 
            this._uiOperHeatButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOperHeatButton, "_uiOperHeatButton");
            this._uiOperHeatButton.Name = "_uiOperHeatButton";
            this._uiOperHeatButton.UseAppStyling = false;
            this._uiOperHeatButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperHeatButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperHeatButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiOperCoolButton
            // 
            this._uiOperCoolButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOperCoolButton, "_uiOperCoolButton");
            this._uiOperCoolButton.Name = "_uiOperCoolButton";
            this._uiOperCoolButton.UseAppStyling = false;
            this._uiOperCoolButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperCoolButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperCoolButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiOperAutoButton
            // 
            this._uiOperAutoButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOperAutoButton, "_uiOperAutoButton");
            this._uiOperAutoButton.Name = "_uiOperAutoButton";
            this._uiOperAutoButton.UseAppStyling = false;
            this._uiOperAutoButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperAutoButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperAutoButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiFanSpeedGroup
            // 
            this._uiFanSpeedGroup.Controls.Add(this._uiFanHighButton);
            this._uiFanSpeedGroup.Controls.Add(this._uiFanMiddleButton);
            this._uiFanSpeedGroup.Controls.Add(this._uiFanLowButton);
            this._uiFanSpeedGroup.Controls.Add(this._uiFanAutoButton);
            resources.ApplyResources(this._uiFanSpeedGroup, "_uiFanSpeedGroup");
            this._uiFanSpeedGroup.Name = "_uiFanSpeedGroup";
            this._uiFanSpeedGroup.TabStop = false;
            // 
            // _uiFanHighButton
            // 
            this._uiFanHighButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiFanHighButton, "_uiFanHighButton");
            this._uiFanHighButton.Name = "_uiFanHighButton";
            this._uiFanHighButton.UseAppStyling = false;
            this._uiFanHighButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiFanHighButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiFanHighButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiFanMiddleButton
            // 
            this._uiFanMiddleButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiFanMiddleButton, "_uiFanMiddleButton");
            this._uiFanMiddleButton.Name = "_uiFanMiddleButton";
            this._uiFanMiddleButton.UseAppStyling = false;
            this._uiFanMiddleButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiFanMiddleButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiFanMiddleButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiFanLowButton
            // 
            this._uiFanLowButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiFanLowButton, "_uiFanLowButton");
            this._uiFanLowButton.Name = "_uiFanLowButton";
            this._uiFanLowButton.UseAppStyling = false;
            this._uiFanLowButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiFanLowButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiFanLowButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiFanAutoButton
            // 
            this._uiFanAutoButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiFanAutoButton, "_uiFanAutoButton");
            this._uiFanAutoButton.Name = "_uiFanAutoButton";
            this._uiFanAutoButton.UseAppStyling = false;
            this._uiFanAutoButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiFanAutoButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiFanAutoButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiSetTempGroup
            // 
            this._uiSetTempGroup.Controls.Add(this._uiTempTextBox);
            this._uiSetTempGroup.Controls.Add(this._uiTempDownButton);
            this._uiSetTempGroup.Controls.Add(this._uiTempUpButton);
            resources.ApplyResources(this._uiSetTempGroup, "_uiSetTempGroup");
            this._uiSetTempGroup.Name = "_uiSetTempGroup";
            this._uiSetTempGroup.TabStop = false;
            // 
            // _uiTempTextBox
            // 
            resources.ApplyResources(this._uiTempTextBox, "_uiTempTextBox");
            this._uiTempTextBox.Name = "_uiTempTextBox";
            this._uiTempTextBox.ReadOnly = true;
            // 
            // _uiTempDownButton
            // 
            appearance5.ImageBackground = global::TalbeNia.Remocon.Properties.Resources.downArrow;
            resources.ApplyResources(appearance5.FontData, "appearance5.FontData");
            resources.ApplyResources(appearance5, "appearance5");
            appearance5.ForceApplyResources = "FontData|";
            this._uiTempDownButton.Appearance = appearance5;
            this._uiTempDownButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007Button;
            resources.ApplyResources(this._uiTempDownButton, "_uiTempDownButton");
            this._uiTempDownButton.Name = "_uiTempDownButton";
            appearance6.ImageBackground = global::TalbeNia.Remocon.Properties.Resources.downArrowPressed;
            resources.ApplyResources(appearance6.FontData, "appearance6.FontData");
            resources.ApplyResources(appearance6, "appearance6");
            appearance6.ForceApplyResources = "FontData|";
            this._uiTempDownButton.PressedAppearance = appearance6;
            this._uiTempDownButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiTempDownButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiTempUpButton
            // 
            appearance7.ImageBackground = global::TalbeNia.Remocon.Properties.Resources.upArrow1;
            resources.ApplyResources(appearance7.FontData, "appearance7.FontData");
            resources.ApplyResources(appearance7, "appearance7");
            appearance7.ForceApplyResources = "FontData|";
            this._uiTempUpButton.Appearance = appearance7;
            this._uiTempUpButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007Button;
            resources.ApplyResources(this._uiTempUpButton, "_uiTempUpButton");
            this._uiTempUpButton.Name = "_uiTempUpButton";
            appearance8.ImageBackground = global::TalbeNia.Remocon.Properties.Resources.upArrowPressed;
            resources.ApplyResources(appearance8.FontData, "appearance8.FontData");
            resources.ApplyResources(appearance8, "appearance8");
            appearance8.ForceApplyResources = "FontData|";
            this._uiTempUpButton.PressedAppearance = appearance8;
            this._uiTempUpButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiTempUpButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiUnitList
            // 
            this._uiUnitList.FullRowSelect = true;
            this._uiUnitList.HideSelection = false;
            resources.ApplyResources(this._uiUnitList, "_uiUnitList");
            this._uiUnitList.Name = "_uiUnitList";
            this._uiUnitList.UseCompatibleStateImageBehavior = false;
            this._uiUnitList.View = System.Windows.Forms.View.Details;
            this._uiUnitList.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this._uiUnitList_ItemSelectionChanged);
            this._uiUnitList.Leave += new System.EventHandler(this._uiUnitList_Leave);
            // 
            // checkBox_IndivisualAccess
            // 
            resources.ApplyResources(this.checkBox_IndivisualAccess, "checkBox_IndivisualAccess");
            this.checkBox_IndivisualAccess.Name = "checkBox_IndivisualAccess";
            this.checkBox_IndivisualAccess.UseVisualStyleBackColor = true;
            this.checkBox_IndivisualAccess.CheckStateChanged += new System.EventHandler(this.checkBox_IndivisualAccess_CheckStateChanged);
            // 
            // CheckBox_AllSelect
            // 
            resources.ApplyResources(this.CheckBox_AllSelect, "CheckBox_AllSelect");
            this.CheckBox_AllSelect.Name = "CheckBox_AllSelect";
            this.CheckBox_AllSelect.UseVisualStyleBackColor = true;
            this.CheckBox_AllSelect.CheckStateChanged += new System.EventHandler(this.CheckBox_AllSelect_CheckStateChanged);
            // 
            // _uiOnButton
            // 
            this._uiOnButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOnButton, "_uiOnButton");
            this._uiOnButton.Name = "_uiOnButton";
            this._uiOnButton.UseAppStyling = false;
            this._uiOnButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOnButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiOffButton
            // 
            this._uiOffButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOffButton, "_uiOffButton");
            this._uiOffButton.Name = "_uiOffButton";
            this._uiOffButton.UseAppStyling = false;
            this._uiOffButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOffButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiVentGroup
            // 
            this._uiVentGroup.Controls.Add(this._uiOperAutoVentButton);
            this._uiVentGroup.Controls.Add(this._uiOperSleepButton);
            this._uiVentGroup.Controls.Add(this._uiOperAirFreshButton);
            this._uiVentGroup.Controls.Add(this._uiOperExchangeVentButton);
            this._uiVentGroup.Controls.Add(this._uiOperNormalVentButton);
            resources.ApplyResources(this._uiVentGroup, "_uiVentGroup");
            this._uiVentGroup.Name = "_uiVentGroup";
            this._uiVentGroup.TabStop = false;
            // 
            // _uiOperAutoVentButton
            // 
            this._uiOperAutoVentButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOperAutoVentButton, "_uiOperAutoVentButton");
            this._uiOperAutoVentButton.Name = "_uiOperAutoVentButton";
            this._uiOperAutoVentButton.UseAppStyling = false;
            this._uiOperAutoVentButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperAutoVentButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperAutoVentButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiOperSleepButton
            // 
            this._uiOperSleepButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOperSleepButton, "_uiOperSleepButton");
            this._uiOperSleepButton.Name = "_uiOperSleepButton";
            this._uiOperSleepButton.UseAppStyling = false;
            this._uiOperSleepButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperSleepButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperSleepButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiOperAirFreshButton
            // 
            this._uiOperAirFreshButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOperAirFreshButton, "_uiOperAirFreshButton");
            this._uiOperAirFreshButton.Name = "_uiOperAirFreshButton";
            this._uiOperAirFreshButton.UseAppStyling = false;
            this._uiOperAirFreshButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperAirFreshButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperAirFreshButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiOperExchangeVentButton
            // 
            this._uiOperExchangeVentButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOperExchangeVentButton, "_uiOperExchangeVentButton");
            this._uiOperExchangeVentButton.Name = "_uiOperExchangeVentButton";
            this._uiOperExchangeVentButton.TextRenderingMode = Infragistics.Win.TextRenderingMode.GDI;
            this._uiOperExchangeVentButton.UseAppStyling = false;
            this._uiOperExchangeVentButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperExchangeVentButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperExchangeVentButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiOperNormalVentButton
            // 
            this._uiOperNormalVentButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiOperNormalVentButton, "_uiOperNormalVentButton");
            this._uiOperNormalVentButton.Name = "_uiOperNormalVentButton";
            this._uiOperNormalVentButton.TextRenderingMode = Infragistics.Win.TextRenderingMode.GDIPlus;
            this._uiOperNormalVentButton.UseAppStyling = false;
            this._uiOperNormalVentButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperNormalVentButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiOperNormalVentButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiHydroGroup
            // 
            this._uiHydroGroup.Controls.Add(this._uiWaterTempTextBox);
            this._uiHydroGroup.Controls.Add(this._uiWaterTempDown);
            this._uiHydroGroup.Controls.Add(this._uiWaterTempUp);
            resources.ApplyResources(this._uiHydroGroup, "_uiHydroGroup");
            this._uiHydroGroup.Name = "_uiHydroGroup";
            this._uiHydroGroup.TabStop = false;
            // 
            // _uiWaterTempTextBox
            // 
            resources.ApplyResources(this._uiWaterTempTextBox, "_uiWaterTempTextBox");
            this._uiWaterTempTextBox.Name = "_uiWaterTempTextBox";
            this._uiWaterTempTextBox.ReadOnly = true;
            // 
            // _uiWaterTempDown
            // 
            appearance1.ImageBackground = global::TalbeNia.Remocon.Properties.Resources.downArrow;
            resources.ApplyResources(appearance1.FontData, "appearance1.FontData");
            resources.ApplyResources(appearance1, "appearance1");
            appearance1.ForceApplyResources = "FontData|";
            this._uiWaterTempDown.Appearance = appearance1;
            this._uiWaterTempDown.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007Button;
            resources.ApplyResources(this._uiWaterTempDown, "_uiWaterTempDown");
            this._uiWaterTempDown.Name = "_uiWaterTempDown";
            appearance3.ImageBackground = global::TalbeNia.Remocon.Properties.Resources.downArrowPressed;
            resources.ApplyResources(appearance3.FontData, "appearance3.FontData");
            resources.ApplyResources(appearance3, "appearance3");
            appearance3.ForceApplyResources = "FontData|";
            this._uiWaterTempDown.PressedAppearance = appearance3;
            this._uiWaterTempDown.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiWaterTempDown.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiWaterTempUp
            // 
            appearance2.ImageBackground = global::TalbeNia.Remocon.Properties.Resources.upArrow1;
            resources.ApplyResources(appearance2.FontData, "appearance2.FontData");
            resources.ApplyResources(appearance2, "appearance2");
            appearance2.ForceApplyResources = "FontData|";
            this._uiWaterTempUp.Appearance = appearance2;
            this._uiWaterTempUp.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007Button;
            resources.ApplyResources(this._uiWaterTempUp, "_uiWaterTempUp");
            this._uiWaterTempUp.Name = "_uiWaterTempUp";
            appearance4.ImageBackground = global::TalbeNia.Remocon.Properties.Resources.upArrowPressed;
            resources.ApplyResources(appearance4.FontData, "appearance4.FontData");
            resources.ApplyResources(appearance4, "appearance4");
            appearance4.ForceApplyResources = "FontData|";
            this._uiWaterTempUp.PressedAppearance = appearance4;
            this._uiWaterTempUp.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiWaterTempUp.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiWaterOffButton
            // 
            this._uiWaterOffButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiWaterOffButton, "_uiWaterOffButton");
            this._uiWaterOffButton.Name = "_uiWaterOffButton";
            this._uiWaterOffButton.UseAppStyling = false;
            this._uiWaterOffButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiWaterOffButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiWaterOnButton
            // 
            this._uiWaterOnButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiWaterOnButton, "_uiWaterOnButton");
            this._uiWaterOnButton.Name = "_uiWaterOnButton";
            this._uiWaterOnButton.UseAppStyling = false;
            this._uiWaterOnButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiWaterOnButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiWaterOpGroup
            // 
            this._uiWaterOpGroup.Controls.Add(this._uiHydroForceButton);
            this._uiWaterOpGroup.Controls.Add(this._uiHydroPowerButton);
            this._uiWaterOpGroup.Controls.Add(this._uiHydroNormalButton);
            this._uiWaterOpGroup.Controls.Add(this._uiHydroSaveButton);
            resources.ApplyResources(this._uiWaterOpGroup, "_uiWaterOpGroup");
            this._uiWaterOpGroup.Name = "_uiWaterOpGroup";
            this._uiWaterOpGroup.TabStop = false;
            // 
            // _uiHydroForceButton
            // 
            this._uiHydroForceButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiHydroForceButton, "_uiHydroForceButton");
            this._uiHydroForceButton.Name = "_uiHydroForceButton";
            this._uiHydroForceButton.UseAppStyling = false;
            this._uiHydroForceButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiHydroForceButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiHydroForceButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiHydroPowerButton
            // 
            this._uiHydroPowerButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiHydroPowerButton, "_uiHydroPowerButton");
            this._uiHydroPowerButton.Name = "_uiHydroPowerButton";
            this._uiHydroPowerButton.UseAppStyling = false;
            this._uiHydroPowerButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiHydroPowerButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiHydroPowerButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiHydroNormalButton
            // 
            this._uiHydroNormalButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiHydroNormalButton, "_uiHydroNormalButton");
            this._uiHydroNormalButton.Name = "_uiHydroNormalButton";
            this._uiHydroNormalButton.UseAppStyling = false;
            this._uiHydroNormalButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiHydroNormalButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiHydroNormalButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // _uiHydroSaveButton
            // 
            this._uiHydroSaveButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            resources.ApplyResources(this._uiHydroSaveButton, "_uiHydroSaveButton");
            this._uiHydroSaveButton.Name = "_uiHydroSaveButton";
            this._uiHydroSaveButton.UseAppStyling = false;
            this._uiHydroSaveButton.UseFlatMode = Infragistics.Win.DefaultableBoolean.False;
            this._uiHydroSaveButton.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this._uiHydroSaveButton.Click += new System.EventHandler(this.ControlButton_Click);
            // 
            // RemoconView
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this._uiWaterOpGroup);
            this.Controls.Add(this._uiWaterOffButton);
            this.Controls.Add(this._uiWaterOnButton);
            this.Controls.Add(this._uiHydroGroup);
            this.Controls.Add(this._uiVentGroup);
            this.Controls.Add(this._uiOffButton);
            this.Controls.Add(this._uiOnButton);
            this.Controls.Add(this.CheckBox_AllSelect);
            this.Controls.Add(this.checkBox_IndivisualAccess);
            this.Controls.Add(this._uiSetTempGroup);
            this.Controls.Add(this._uiFanSpeedGroup);
            this.Controls.Add(this._uiOpModeGroup);
            this.Controls.Add(this._uiUnitList);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RemoconView";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.RemoconView_FormClosing);
            this.Load += new System.EventHandler(this.RemoconView_Load);
            this._uiOpModeGroup.ResumeLayout(false);
            this._uiFanSpeedGroup.ResumeLayout(false);
            this._uiSetTempGroup.ResumeLayout(false);
            this._uiVentGroup.ResumeLayout(false);
            this._uiHydroGroup.ResumeLayout(false);
            this._uiWaterOpGroup.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}

		#endregion

        public MultiSelectListView _uiUnitList;
		private System.Windows.Forms.GroupBox _uiOpModeGroup;
        private Infragistics.Win.Misc.UltraButton _uiOperAutoButton;
        private Infragistics.Win.Misc.UltraButton _uiOperCoolButton;
        private Infragistics.Win.Misc.UltraButton _uiOperHeatButton;
        private Infragistics.Win.Misc.UltraButton _uiOperFanButton;
        private Infragistics.Win.Misc.UltraButton _uiOperDryButton;
		private System.Windows.Forms.GroupBox _uiFanSpeedGroup;
        private Infragistics.Win.Misc.UltraButton _uiFanHighButton;
        private Infragistics.Win.Misc.UltraButton _uiFanMiddleButton;
        private Infragistics.Win.Misc.UltraButton _uiFanLowButton;
        private Infragistics.Win.Misc.UltraButton _uiFanAutoButton;
		private System.Windows.Forms.GroupBox _uiSetTempGroup;
        private Infragistics.Win.Misc.UltraButton _uiTempUpButton;
        private Infragistics.Win.Misc.UltraButton _uiTempDownButton;
        private System.Windows.Forms.RichTextBox _uiTempTextBox;
        private System.Windows.Forms.CheckBox checkBox_IndivisualAccess;
        private System.Windows.Forms.CheckBox CheckBox_AllSelect;
        private Infragistics.Win.Misc.UltraButton _uiOnButton;
        private Infragistics.Win.Misc.UltraButton _uiOffButton;
        private System.Windows.Forms.GroupBox _uiVentGroup;
        private Infragistics.Win.Misc.UltraButton _uiOperAutoVentButton;
        private Infragistics.Win.Misc.UltraButton _uiOperSleepButton;
        private Infragistics.Win.Misc.UltraButton _uiOperAirFreshButton;
        private Infragistics.Win.Misc.UltraButton _uiOperExchangeVentButton;
        private Infragistics.Win.Misc.UltraButton _uiOperNormalVentButton;
        private System.Windows.Forms.GroupBox _uiHydroGroup;
        private System.Windows.Forms.RichTextBox _uiWaterTempTextBox;
        private Infragistics.Win.Misc.UltraButton _uiWaterTempDown;
        private Infragistics.Win.Misc.UltraButton _uiWaterTempUp;
        private Infragistics.Win.Misc.UltraButton _uiWaterOffButton;
        private Infragistics.Win.Misc.UltraButton _uiWaterOnButton;
        private System.Windows.Forms.GroupBox _uiWaterOpGroup;
        private Infragistics.Win.Misc.UltraButton _uiHydroForceButton;
        private Infragistics.Win.Misc.UltraButton _uiHydroPowerButton;
        private Infragistics.Win.Misc.UltraButton _uiHydroNormalButton;
        private Infragistics.Win.Misc.UltraButton _uiHydroSaveButton;
	}
}
