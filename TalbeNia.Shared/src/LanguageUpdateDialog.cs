/*
 * Dialog that checks a passkey, then downloads language translation sheets from a spreadsheet
 * service and hands every cell to a SheetParser that saves it. The OK button starts the
 * BackgroundWorker. DoWork fetches and parses on the worker thread and records any problem in
 * errorMessage. RunWorkerCompleted then shows the result label and turns the button into Close.
 */
using System;
using System.Xml.XPath;
using System.Security.Cryptography;
using Google.GData.Client;
using Google.GData.Spreadsheets;
using System.ComponentModel;
using System.Windows.Forms;

namespace TalbeNia.Shared
{
    public partial class LanguageUpdateDialog : Form
    {
        /// <summary>
        /// One service instance serves the spreadsheet query and every worksheet and list query.
        /// </summary>
        SpreadsheetsService service = new SpreadsheetsService("S-NET pro");
        string errorMessage = "";
        public LanguageUpdateDialog()
        {
            InitializeComponent();

            _backgroundWorker.DoWork += new DoWorkEventHandler(_backgroundWorker_DoWork);
            _backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(_backgroundWorker_RunWorkerCompleted);
        }

        /// <summary>
        /// Runs after DoWork ends; the label keeps its designer text unless DoWork stored an error
        /// message. Setting the button text to Close is what makes the next click close the dialog.
        /// </summary>
        void _backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            _uiActivityIndicator.AnimationEnabled = false;
            _uiActivityIndicator.Visible = false;

            _uiOKButton.Enabled = true;
            _uiOKButton.Text = "Close";
            _uiDescriptionLabel.Visible = true;

            if (errorMessage != "")
            {
                _uiDescriptionLabel.Text = errorMessage;
            }
        }

        void _backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // Credentials are set once on the shared service before the first query.
                service.setUserCredentials("SERVICE_USER_PLACEHOLDER", "SERVICE_PASSWORD_PLACEHOLDER");

                SpreadsheetQuery query = new SpreadsheetQuery();
                SpreadsheetFeed feed = service.Query(query);

                AtomEntryCollection entries = feed.Entries;
                bool isSNETSheetExist = false;
                for (int i = 0; i < entries.Count; i++)
                {
                    // Only spreadsheets with exactly this title are read. Each matching one is
                    // processed, and finding none sets the missing-sheet error.
                    if (entries[i].Title.Text != "S-NET pro language translation") continue;
                    isSNETSheetExist = true;

                    AtomLink link = entries[i].Links.FindService(GDataSpreadsheetsNameTable.WorksheetRel, "application/atom+xml");
                    WorksheetQuery wsQuery = new WorksheetQuery(link.HRef.Content);

                    SetWorksheetListView(service.Query(wsQuery));
                }

                if (!isSNETSheetExist)
                {
                    errorMessage = "Error occurred : A datasheet does not exist.";
                }

            }
            catch (Exception ex)
            {
                // Exceptions are not rethrown. Their message, plus the inner message when there is
                // one, becomes the text the completion handler shows.
                errorMessage = "Error occurred : " + ex.Message;
                if (ex.InnerException != null)
                {
                    errorMessage += ", " + ex.InnerException.Message;
                }
            }
        }

        /// <summary>
        /// Each worksheet gets its own SheetParser named by the worksheet title. The parser
        /// receives every custom cell with the zero-based row position and is saved once all its
        /// rows are parsed.
        /// </summary>
        private void SetWorksheetListView(WorksheetFeed sheetFeed)
        {
            foreach (AtomEntry element in sheetFeed.Entries)
            {
                SheetParser parser = new SheetParser(element.Title.Text);

                AtomLink listQueryUrl = element.Links.FindService(GDataSpreadsheetsNameTable.ListRel, "application/atom+xml");
                ListQuery query = new ListQuery(listQueryUrl.HRef.Content);
                ListFeed listFeed = service.Query(query);

                int rowIndex = 0;
                foreach (AtomEntry entry in listFeed.Entries)
                {
                    ListEntry row = entry as ListEntry;
                    if (row != null)
                    {
                        foreach (ListEntry.Custom cell in row.Elements)
                        {
                            parser.Parse(cell, rowIndex);
                        }
                    }
                    // The counter advances for every feed entry, including ones that are not list
                    // rows, so indices follow feed positions.
                    rowIndex++;
                }
                parser.Save();
            }
        }

        private void _uiOKButton_Click(object sender, EventArgs e)
        {
            if(_uiOKButton.Text == "Close")
            {
                Close();
                return;
            }
            // A wrong passkey is shown as plain text in the box itself by clearing PasswordChar.
            // The mouse-down handler restores masking and empties the box for another try.
            if (_uiPassword.Text != "PASSKEY_PLACEHOLDER")
            {
                _uiPassword.ForeColor = System.Drawing.Color.DimGray;
                _uiPassword.PasswordChar = '\0';
                _uiPassword.Text = "Passkey is invalid";
            }
            else
            {
                _uiOKButton.Enabled = false;
                _uiActivityIndicator.AnimationEnabled = true;
                _uiActivityIndicator.Visible = true;
                _backgroundWorker.RunWorkerAsync();
            }
        }

        private void _uiPassword_MouseDown(object sender, MouseEventArgs e)
        {
            _uiPassword.ForeColor = System.Drawing.SystemColors.WindowText;
            _uiPassword.PasswordChar = '*';
            _uiPassword.Text = "";
        }
    }
}
