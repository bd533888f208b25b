/*
 * Shows a topmost fixed dialog with no control box, holding a captioned group box with a message
 * label and a marquee progress bar that animates without a progress value. The constructor builds
 * the controls and then sets the three texts, and SetText can replace them afterwards.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace TalbeNia.View
{
    public class ProgressBarView : System.Windows.Forms.Form
    {
        private Infragistics.Win.Misc.UltraGroupBox _ultraGroupBox;
        private System.Windows.Forms.ProgressBar progressBar1;
        private Infragistics.Win.Misc.UltraLabel _ultraLabel;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProgressBarView));
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            this._ultraGroupBox = new Infragistics.Win.Misc.UltraGroupBox();
            this._ultraLabel = new Infragistics.Win.Misc.UltraLabel();
            this.progressBar1 = new System.Windows.Forms.ProgressBar();
            ((System.ComponentModel.ISupportInitialize)(this._ultraGroupBox)).BeginInit();
            this._ultraGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // _ultraGroupBox
            // 
            resources.ApplyResources(this._ultraGroupBox, "_ultraGroupBox");
            this._ultraGroupBox.CaptionAlignment = Infragistics.Win.Misc.GroupBoxCaptionAlignment.Left;
            this._ultraGroupBox.Controls.Add(this._ultraLabel);
            this._ultraGroupBox.Controls.Add(this.progressBar1);
            this._ultraGroupBox.Name = "_ultraGroupBox";
            this._ultraGroupBox.UseWaitCursor = true;
            this._ultraGroupBox.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2003;

            // _ultraLabel
            // 
            resources.ApplyResources(this._ultraLabel, "_ultraLabel");
            appearance1.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(appearance1, "appearance1");
            appearance1.ForceApplyResources = "";
            this._ultraLabel.Appearance = appearance1;
            this._ultraLabel.Name = "_ultraLabel";
            this._ultraLabel.UseWaitCursor = true;
            // 
            // progressBar1
            // 
            resources.ApplyResources(this.progressBar1, "progressBar1");
            this.progressBar1.Name = "progressBar1";
            this.progressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.progressBar1.UseWaitCursor = true;
            // 
            // $this
            //
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
            this.ControlBox = false;
            this.Controls.Add(this._ultraGroupBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "ProgressBarView";
            this.TopMost = true;
            this.UseWaitCursor = true;
            ((System.ComponentModel.ISupportInitialize)(this._ultraGroupBox)).EndInit();
            this._ultraGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        private System.ComponentModel.IContainer components = null;
        public ProgressBarView(string formTitle, string subjectTitle, string message)
        {
            InitializeComponent();
            this.Text = formTitle;
            this._ultraGroupBox.Text = subjectTitle;
            this._ultraLabel.Text = message;
        }
        /// <summary>
        /// Takes the same three strings as the constructor, so a dialog already on screen can be
        /// relabelled in place.
        /// </summary>
        public void SetText(string formTitle, string subjectTitle, string message)
        {
            this.Text = formTitle;
            this._ultraGroupBox.Text = subjectTitle;
            this._ultraLabel.Text = message;
        }

    }
}
