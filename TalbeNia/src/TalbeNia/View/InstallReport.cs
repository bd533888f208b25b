/*
 * Lays out bitmap panels in a letter-size report and saves the report as a PDF. AddBitmapPanel and
 * AddPageBreak place controls in the detail section at the shared nextTop cursor, so the order of
 * calls is the order of the layout. When the report run ends, the ReportEnd handler offers a file
 * name from GenerateFileName, exports the PDF and raises SaveReportEnded with the chosen path.
 */
using System;
using DataDynamics.ActiveReports;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Resources;
using System.Reflection;
using System.Text.RegularExpressions;
using TalbeNia.Shared;
using TalbeNia.Service;

namespace TalbeNia.View
{

	public class InstallReport : DataDynamics.ActiveReports.ActiveReport
	{
		/// <summary>
		/// Vertical position, in inches, for the next detail control; the constructor sets it below
		/// the header and AddBitmapPanel only moves it down.
		/// </summary>
		private float nextTop = 0;
		public event EventHandler<StringEventArgs> SaveReportEnded;

		private DataDynamics.ActiveReports.PageHeader pageHeader;
		private DataDynamics.ActiveReports.Detail detail;
		private DataDynamics.ActiveReports.PageFooter pageFooter;
		private DataDynamics.ActiveReports.Export.Pdf.PdfExport pdfExport1;
		private DataDynamics.ActiveReports.ReportInfo reportInfo1;
		private DataDynamics.ActiveReports.ReportInfo reportInfo2; 
		private DataDynamics.ActiveReports.Picture _headerLogo;
		private System.Windows.Forms.PictureBox pictureBox1;
		private DataDynamics.ActiveReports.Label label1;
		private DataDynamics.ActiveReports.Label _issuedLabel;
		private int pictureCount = 0;
        private DataDynamics.ActiveReports.Label _uiVersion;

		/// <summary>
		/// Constructor
		/// </summary>
		public InstallReport()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Shared.dll is loaded by path from the executable's folder, so construction fails if
			// that file is absent; a missing logo resource leaves the image null.
			Assembly sharedAssembly = Assembly.LoadFrom(Application.StartupPath + "\\" + "Shared.dll");
			var sharedResources = new ResourceManager("TalbeNia.Shared.Properties.Resources", sharedAssembly);
			var image = (Image)sharedResources.GetObject("QuavilorLogoSimple");
			PageSettings.Margins.Top = (float)0.10;
			PageSettings.Margins.Bottom = (float)0.10;
			PageSettings.Margins.Left = (float)0.10;
			PageSettings.Margins.Right = (float)0.10;

			_headerLogo.Image = image;

            // Appends the version to the text the designer applied from resources, so that text
            // acts as a prefix.
            _uiVersion.Text += ServiceManager.ConfigService.Version;
			
			// page title
			nextTop = (float)0.311; // header image의 원본비율(6.4 x 0.64) 기준으로, label1은 image의 중앙에 위치 + 일부 margin
			
			// Replaces the designer's fixed M/d/yyyy with the current culture's short date; the
			// time stays h:mm, a 12-hour clock with no AM/PM marker.
			reportInfo1.FormatString="{RunDateTime:" + System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern + " h:mm}";

		}

		private void InstallReport_ReportEnd(object sender, System.EventArgs e)
		{
			pdfExport1.ImageQuality = DataDynamics.ActiveReports.Export.Pdf.ImageQuality.Highest;
			SaveFileDialog saveFileDialog = new SaveFileDialog();
			// The current directory is saved and then restored at the end, because the file dialog
			// may change it.
			String currentPath = System.IO.Directory.GetCurrentDirectory();
			
			saveFileDialog.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + "\\S-NET pro\\Report";
			saveFileDialog.Title = "Save File";
			saveFileDialog.Filter = "PDF Files|*.pdf";
			saveFileDialog.FileName = GenerateFileName();

			// Creating the folder lets the dialog open in the report folder on first use.
			if ( false == Directory.Exists(saveFileDialog.InitialDirectory) )
			{
				Directory.CreateDirectory(saveFileDialog.InitialDirectory);
			}


			// Cancelling the dialog skips both the export and SaveReportEnded.
			if(DialogResult.OK == saveFileDialog.ShowDialog())
			{
				pdfExport1.Export(this.Document, saveFileDialog.FileName);
				if ( null != SaveReportEnded )
				{
					SaveReportEnded(this, new StringEventArgs(saveFileDialog.FileName));
				}
			}
			Directory.SetCurrentDirectory(currentPath);
			saveFileDialog.Dispose();
		}
		/// <summary>
		/// A full-page panel starts with a page break at the cursor plus 0.1 of space; any other
		/// panel gets a 0.5 gap. A 0.315 title and a 0.05 margin then come before the picture.
		/// </summary>
		internal void AddBitmapPanel(Bitmap panelBitmap, bool pageFull, string label)
		{
			if (pageFull )
			{
				PageBreak newPageBreak = new PageBreak();
				newPageBreak.Location = new PointF(0, nextTop);
				this.detail.Controls.Add(newPageBreak);
				nextTop += (float)0.100; // 페이지 2개 이상이 꽉차서 출력되는 경우를 방지하기 위함.
			}
			else
			{
				float gap = (float)(0.500);
				nextTop += gap;
			}

			#region BitmapPanel title(Image label)
			DataDynamics.ActiveReports.Label titleLabel = new DataDynamics.ActiveReports.Label();
			titleLabel.Height = (float)0.31500;
			titleLabel.HyperLink = null;
			titleLabel.Left = (float)0.137;
			titleLabel.Style = "font-family: Arial Unicode MS; font-size: 12pt; font-weight: bold; text-decoration: underline";
			titleLabel.Text = "■ " + label;
			titleLabel.Top = nextTop;
			titleLabel.Width = (float)5.427;
			detail.Controls.Add(titleLabel);
			nextTop += titleLabel.Height;

			float labelMarginBottom = (float)0.050;
			nextTop += labelMarginBottom;
			#endregion

			DataDynamics.ActiveReports.Picture picture1 = new DataDynamics.ActiveReports.Picture();
			// One side is fixed and the other is scaled by the bitmap's aspect ratio. A 1600x1000
			// bitmap that is not full-page is 8.229 wide and 1000*8.229/1600 = 5.143 high. A
			// full-page 1000x2000 bitmap is 10.351 high and 5.176 wide.
			if (pageFull )
			{				
				picture1.Height = (float)10.351;	
				picture1.Width = panelBitmap.Width * picture1.Height / panelBitmap.Height;
			}
			else
			{
				picture1.Width = (float)8.229;
				picture1.Height = panelBitmap.Height * picture1.Width / panelBitmap.Width;
			}
			picture1.Image = panelBitmap;
			picture1.Left = (float)0.137;
			picture1.Top = nextTop;
			picture1.SizeMode = DataDynamics.ActiveReports.SizeModes.Stretch;
			nextTop += picture1.Height;
			detail.Controls.Add(picture1);
			// Keeps the section 5 taller than its last control. From nextTop 0.311, a 1600x1000
			// panel ends at 0.311+0.5+0.315+0.05+5.143 = 6.319, so the section height is 11.319.
			detail.Height = nextTop + 5;
		}

		/// <summary>
		/// Places a break at the cursor without moving nextTop, so the next panel's gap is measured
		/// from the same point.
		/// </summary>
		internal void AddPageBreak()
		{
			PageBreak newPageBreak = new PageBreak();
			newPageBreak.Location = new PointF(0, nextTop);
			detail.Controls.Add(newPageBreak);
		}

		/// <summary>
		/// Builds yyyy.MM.dd_HH.mm_&lt;site name&gt; &lt;outdoor
		/// location&gt;_&lt;region&gt;_&lt;serial&gt;.pdf from the local clock, the site info rows
		/// and the display service. Each month, day, hour and minute is padded to two digits, so
		/// hour 9 becomes 09.
		/// </summary>
		public string GenerateFileName()
		{
			var year = DateTime.Now.Year.ToString();
			var month = string.Format("{0,2:D2}", DateTime.Now.Month);
			var day   = string.Format("{0,2:D2}", DateTime.Now.Day);
			var sysDate = year + "." + month + "." + day;

			var hour  = string.Format("{0,2:D2}", DateTime.Now.Hour);
			var min   = string.Format("{0,2:D2}", DateTime.Now.Minute);
			var sysTime = hour + "." + min;

			// Matches any single character that file names may not contain; each such character is
			// replaced by one space.
			string invalidStr = string.Format("[{0}]",Regex.Escape(new string(Path.GetInvalidFileNameChars())));
			Regex invalidCharRegex = new Regex(invalidStr, RegexOptions.Singleline | RegexOptions.CultureInvariant | RegexOptions.Compiled );

			// The row is found by its localized key with quotes doubled for the filter. Only the
			// first match is used, and a missing row throws; an empty value gives an empty part.
			var strSiteName = (TalbeNia.Service.ServiceManager.ReportDataService.ReportDataSet.SiteInfoTable.Select("ItemStringKey = '" + TalbeNia.Shared.Localizer.GetInstance()["Report_SiteInfo_SiteName"].Replace("'", "''") + "'"))[0]["Value"] as string ?? "";
			strSiteName = invalidCharRegex.Replace(strSiteName," ");
			// The name is cut to 40 characters after the replacement, so the limit counts the
			// substituted spaces.
			if ( 40 < strSiteName.Length )
			{
				strSiteName = strSiteName.Substring(0,40);
			}

			var strOutdoorUnitLocation = (TalbeNia.Service.ServiceManager.ReportDataService.ReportDataSet.SiteInfoTable.Select("ItemStringKey = '" + TalbeNia.Shared.Localizer.GetInstance()["Report_SiteInfo_OutdoorUnitLocation"].Replace("'", "''") + "'"))[0]["Value"] as string ?? "";
			strOutdoorUnitLocation = invalidCharRegex.Replace(strOutdoorUnitLocation," ");
			if ( 40 < strOutdoorUnitLocation.Length )
			{
				strOutdoorUnitLocation = strOutdoorUnitLocation.Substring(0,40);
			}

			var outdoorSerialNumberEntity = ServiceManager.DisplayService.GetGadgetEntity(new DisplayKEY(200, "Outdoor_SerialNumber"));
			String outdoorSerialNumber = "";
			// A missing entity or a null value leaves the serial empty, so the name ends in _.pdf.
			if ( null != outdoorSerialNumberEntity && null != outdoorSerialNumberEntity.Value )
			{
				outdoorSerialNumber = (string)outdoorSerialNumberEntity.Value;
			}
			else
			{
				outdoorSerialNumber = "";
			}


			return sysDate+"_"+sysTime+"_"+strSiteName+" "+strOutdoorUnitLocation
							+ "_"+ ServiceManager.CurrentProject.RegionalName  /* 지역 = D-40 */
							+ "_"+outdoorSerialNumber+".pdf";
		}

		private void detail_Format(object sender, System.EventArgs e)
		{

		}

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}


		/// <summary>
		/// Designer layout: an 8.5 by 11 page, a header with logo, title and version, a footer with
		/// page count, run time and issued label, and the ReportEnd hook that triggers saving.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InstallReport));
			this.pageHeader = new DataDynamics.ActiveReports.PageHeader();
			this.detail = new DataDynamics.ActiveReports.Detail();
			this.pageFooter = new DataDynamics.ActiveReports.PageFooter();
			this.pdfExport1 = new DataDynamics.ActiveReports.Export.Pdf.PdfExport();
			this._headerLogo = new DataDynamics.ActiveReports.Picture();
			this.label1 = new DataDynamics.ActiveReports.Label();
			this.reportInfo2 = new DataDynamics.ActiveReports.ReportInfo();
			this.reportInfo1 = new DataDynamics.ActiveReports.ReportInfo();
			this._issuedLabel = new DataDynamics.ActiveReports.Label();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this._uiVersion = new DataDynamics.ActiveReports.Label();
			((System.ComponentModel.ISupportInitialize)(this._headerLogo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.label1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.reportInfo2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.reportInfo1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this._issuedLabel)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this._uiVersion)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			// 
			// pageHeader
			// 
			this.pageHeader.Controls.AddRange(new DataDynamics.ActiveReports.ARControl[] {
            this._headerLogo,
            this.label1,
            this._uiVersion});
			this.pageHeader.Height = 0.3541667F;
			this.pageHeader.Name = "pageHeader";
			// 
			// detail
			// 
			this.detail.CanShrink = true;
			this.detail.ColumnSpacing = 0F;
			this.detail.Height = 10F;
			this.detail.Name = "detail";
			this.detail.Format += new System.EventHandler(this.detail_Format);
			// 
			// pageFooter
			// 
			this.pageFooter.Controls.AddRange(new DataDynamics.ActiveReports.ARControl[] {
            this.reportInfo2,
            this.reportInfo1,
            this._issuedLabel});
			this.pageFooter.Height = 0.25F;
			this.pageFooter.Name = "pageFooter";
			// 
			// _headerLogo
			// 
			resources.ApplyResources(this._headerLogo, "_headerLogo");
			this._headerLogo.ImageData = null;
			this._headerLogo.Name = "_headerLogo";
			this._headerLogo.SizeMode = DataDynamics.ActiveReports.SizeModes.Zoom;
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// reportInfo2
			// 
			this.reportInfo2.FormatString = "Page {PageNumber} of {PageCount}";
			resources.ApplyResources(this.reportInfo2, "reportInfo2");
			this.reportInfo2.Name = "reportInfo2";
			// 
			// reportInfo1
			// 
			this.reportInfo1.FormatString = "{RunDateTime:M/d/yyyy h:mm}";
			resources.ApplyResources(this.reportInfo1, "reportInfo1");
			this.reportInfo1.Name = "reportInfo1";
			// 
			// _issuedLabel
			// 
			resources.ApplyResources(this._issuedLabel, "_issuedLabel");
			this._issuedLabel.Name = "_issuedLabel";
			// 
			// pictureBox1
			// 
			resources.ApplyResources(this.pictureBox1, "pictureBox1");
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.TabStop = false;
			// 
			// _uiVersion
			// 
			resources.ApplyResources(this._uiVersion, "_uiVersion");
			this._uiVersion.Name = "_uiVersion";
			// 
			// InstallReport
			// 
			this.MasterReport = false;
			this.PageSettings.PaperHeight = 11F;
			this.PageSettings.PaperWidth = 8.5F;
			this.PrintWidth = 8.366F;
			this.Sections.Add(this.pageHeader);
			this.Sections.Add(this.detail);
			this.Sections.Add(this.pageFooter);
			this.StyleSheet.Add(new DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; fon" +
                    "t-size: 10pt; color: Black", "Normal"));
			this.StyleSheet.Add(new DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"));
			this.StyleSheet.Add(new DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: it" +
                    "alic", "Heading2", "Normal"));
			this.StyleSheet.Add(new DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"));
			this.ReportEnd += new System.EventHandler(this.InstallReport_ReportEnd);
			((System.ComponentModel.ISupportInitialize)(this._headerLogo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.label1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.reportInfo2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.reportInfo1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this._issuedLabel)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this._uiVersion)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();

		}
	}
}
