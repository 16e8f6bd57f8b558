/*
 * Shows a modal WinForms dialog that hosts a WebView2 page where the user picks or types a
 * suggestion for a procedure, and a static service opens the dialog and stores the choice. The
 * form hands itself to the page as its scripting object. The page then pulls the suggestion list
 * and the procedure's current pick as JSON, and calls back ApplySelection or Cancel.
 * EntryDialogService.SelectEntry shows the dialog and inserts a new suggestion row when the chosen
 * entry has a default Id. It then saves the chosen label against the procedure.
 */
using App.Calendar2;
using App.Data4;
using App.Resources;
using Bankruptcy.Core;
using CreditorRegistry;
using DataSync;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace App.Mail.Tracking
{
    /// <summary>
    /// COM-visible because EntryDialog_Load hands the form itself to the web view as its scripting
    /// object, so its public methods are what the page script can reach.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class EntryDialog : Form
    {
        private const string index = @"suggestionVU.index.html";

        private SuggestionDataSet suggestions;
        /// <summary>
        /// Snapshot of the suggestion rows taken in the constructor; rows that SaveEntry adds later
        /// to the same data set do not show up in this list.
        /// </summary>
        private List<KeyedLabel> entries;
        /// <summary>
        /// Result of the dialog; only ApplySelection sets it, so it stays null after a cancel.
        /// </summary>
        private KeyedLabel newItem;
        private Guid proc_Id;
        /// <summary>
        /// Returned when the page sends the sentinel string. It carries a fresh non-default Id, so
        /// SelectEntry never inserts it as a new suggestion, but still stores its empty label for
        /// the procedure.
        /// </summary>
        private KeyedLabel emptyItem;
        private System.ComponentModel.IContainer components;
        private GARTARO.WebView2Adapter.UCWebView2Container ucWebView21;

        public KeyedLabel GetSelectedEntry()
        {
            return newItem;
        }

        public string SerializeEntries()
        {
            return JsonConvert.SerializeObject(entries);
        }

        /// <summary>
        /// Called from page script with either the exact string "des-moines", which selects
        /// emptyItem, or a serialized KeyedLabel. It sets DialogResult to OK and closes, which ends
        /// ShowDialog in EntryDialogService. If the deserializer throws, DialogResult is never set.
        /// </summary>
        public void ApplySelection(string json)
        {
            if (json == "des-moines")
            {
                newItem = emptyItem;
            }
            else
            {
                newItem = JsonConvert.DeserializeObject<KeyedLabel>(json);
            }

            DialogResult = DialogResult.OK;

            Close();
        }

        /// <summary>
        /// On a modal form, setting DialogResult hides the form and ends ShowDialog, after which
        /// ShowEntryDialog returns null.
        /// </summary>
        public void Cancel()
        {
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// GetEntryJson already returns JSON text or null, so the page receives that text encoded
        /// once more as a JSON string, or the literal null.
        /// </summary>
        public string SerializeProcedureEntry()
        {
            return JsonConvert.SerializeObject(EntryDialogService.GetEntryJson(proc_Id));
        }

        /// <summary>
        /// emptyItem is built before InitializeComponent. The entries list copies Id, Label and
        /// IsActive from every row of suggestions.Suggestion as it is at this moment.
        /// </summary>
        public EntryDialog(Guid proc_Id, SuggestionDataSet suggestions)
        {
            emptyItem = new KeyedLabel
            {
                Id = Guid.NewGuid(),
                Label = string.Empty,
                IsActive = false
            };

            InitializeComponent();

            this.proc_Id = proc_Id;

            this.suggestions = suggestions;

            entries = suggestions.Suggestion.Select(row => new KeyedLabel
            {
                Id = row.Id,
                Label = row.Label,
                IsActive = row.IsActive
            }).ToList();
        }

        /// <summary>
        /// The scripting object is assigned before Navigate, so it is in place by the time the page
        /// starts loading.
        /// </summary>
        private void EntryDialog_Load(object sender, EventArgs e)
        {
            ucWebView21.ObjectForScriptng = this;

            ucWebView21.Navigate(AppPaths.CombineWithBase(StringTable.SuggestionPageFile()));
        }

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
            ucWebView21 = new GARTARO.WebView2Adapter.UCWebView2Container();

            SuspendLayout();
            // 
            // ucWebView2Container1
            // 
            ucWebView21.Dock = DockStyle.Fill;
            ucWebView21.IsAvailableBrowserWarnMessages = false;
            ucWebView21.IsAvailableConsoleMessages = true;
            ucWebView21.IsAvailableRuntimeErrorMessages = true;
            ucWebView21.IsWebBrowserContextMenuAvailable = false;
            ucWebView21.Location = new System.Drawing.Point(0, 0);
            ucWebView21.Name = "deja";
            ucWebView21.Size = new System.Drawing.Size(759, 278);
            ucWebView21.TabIndex = 0;
            ucWebView21.UserAgent = "apg";
            // 
            // EntryDialog
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(759, 278);
            Controls.Add(ucWebView21);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "ric";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "ea";
            Load += new EventHandler(EntryDialog_Load);
            ResumeLayout(false);
        }
    }
}

namespace App.Mail.Tracking
{
    public class EntryDialogService
    {
        /// <summary>
        /// The using block disposes the dialog afterwards. Only on OK does it call
        /// ControlPersonCache's ProcessById for the procedure and return the selected entry; a
        /// cancel or a closed window yields null.
        /// </summary>
        public static KeyedLabel ShowEntryDialog(Guid procedureId, SuggestionDataSet suggestions, IWin32Window owner = null)
        {
            using (EntryDialog dialog = new EntryDialog(procedureId, suggestions))
            {
                dialog.ShowDialog(owner);

                if (dialog.DialogResult == DialogResult.OK)
                {
                    ControlPersonCache.Instance().ProcessById(DbConnectionManager.Connection, procedureId, DocumentCode.DT, null);

                    return dialog.GetSelectedEntry();
                }

                return null;
            }
        }

        public static KeyedLabel SelectEntry(Guid procedureId, SuggestionDataSet suggestions, IWin32Window owner = null)
        {
            KeyedLabel entry = ShowEntryDialog(procedureId, suggestions, owner);

            if (entry == null)
            {
                return null;
            }
            else
            {
                // An entry whose Id is default(Guid) did not come from an existing suggestion row,
                // so it is inserted into the suggestions data set before the label is stored.
                if (entry.Id == default(Guid))
                {
                    SaveEntry(suggestions, entry);
                }
                StoreEntryJson(procedureId, entry.Label);
            }

            return entry;
        }

        /// <summary>
        /// Creates a row through RecordRepository2, adds it to the table, copies Label and
        /// IsActive, then writes the data set back; the entry's Id is not copied onto the row.
        /// </summary>
        public static void SaveEntry(SuggestionDataSet suggestions, KeyedLabel entry)
        {
            SuggestionDataSet.SuggestionRow row = RecordRepository2.CreateRecord(suggestions);

            suggestions.Suggestion.AddSuggestionRow(row);

            row.Label = entry.Label;
            row.IsActive = entry.IsActive;

            RecordRepository2.InsertDataSet(suggestions, null);
        }

        /// <summary>
        /// SelectEntry passes the plain label text here, and it is saved for the procedure through
        /// InfoSaver.
        /// </summary>
        public static void StoreEntryJson(Guid procedureId, string text)
        {
            InfoSaver.Save(procedureId, text, null);
        }

        /// <summary>
        /// Compares the procedure's ProposalText with suggestion labels using exact, case-sensitive
        /// equality and takes the first match. Returns null if the procedure has no row or the text
        /// is blank, and returns the JSON text null when no label matches.
        /// </summary>
        public static string GetEntryJson(Guid procedureId)
        {
            SuggestionDataSet suggestions = RecordRepository2.LoadAll();

            ManagerProcedureDataSet.ManagerProcedureRow procRow = ProcedureService.LoadByIdentifier(procedureId).ManagerProcedure.FirstOrDefault();

            if (procRow == null || String.IsNullOrWhiteSpace(procRow.ProposalText))
            {
                return null;
            }

            SuggestionDataSet.SuggestionRow suggestion = suggestions.Suggestion.Where(row => row.Label.Equals(procRow.ProposalText)).FirstOrDefault();

            KeyedLabel entry = suggestion == null ? null : new KeyedLabel
            {
                Id = suggestion.Id,
                Label = suggestion.Label,
                IsActive = suggestion.IsActive
            };

            return JsonConvert.SerializeObject(entry);
        }
    }
}
