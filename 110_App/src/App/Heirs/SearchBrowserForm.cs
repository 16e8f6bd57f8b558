/*
 * Hosts a browser-based search dialog that loads a page on open and exchanges JSON with it through
 * public methods. The constructor keeps the record to prefill, a callback for the chosen result, a
 * token and a support expiry date. The page can read the current record and the search settings,
 * run an address lookup, and return a chosen result, which is deserialized, passed to the callback
 * and closes the form.
 */
using System;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using Bankruptcy.Core;
using App.Shared;
using App.Views;
using App.Resources;
using AmaCore;
using Dialogs;
using DataAccess;
using OBVEVO.Domain.Search;
using Newtonsoft.Json;
namespace App.Heirs
{
    /// <summary>
    /// COM visibility is required for the public methods to be reachable through COM, which is how
    /// browser-hosted script reaches a .NET object.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class SearchBrowserForm : BrowserFormBase
    {
        #region мои константы и переменные    
        /// <summary>
        /// Holds the raw JSON last passed to ShowPage, so it stays readable after the form closes.
        /// </summary>
        public string ResponseJson;
        private C record;
        private System.Action<C> onRecordSelected;
        private string searchToken;
        private DateTime supportExpiresOn;
        #endregion
        #region отрисовка формы
        public SearchBrowserForm(C record, System.Action<C> onSelected, string token, DateTime supportUntil)
        {InitializeComponent();
            this.record = record;
            onRecordSelected = onSelected;
            searchToken = token;
            supportExpiresOn = supportUntil;
            aait.ScriptErrorsSuppressed = false;
            MaximizeBox = false;
            MinimizeBox = false;
        }

        private void InitializeComponent()
        {SuspendLayout();
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(552, 350);
            Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Location = new System.Drawing.Point(0, 0);
            MinimumSize = new System.Drawing.Size(552, 350);
            Name = StringTable.EYC();
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = StringTable.cHm();
            Load += SearchBrowserForm_Load;
            ResumeLayout(false);
        }
        #endregion
        #region functions

        private void SearchBrowserForm_Load(object sender, EventArgs e)
        {
            aait.Navigate(AppPaths.R());
        }
        public void Dismiss ()
        {
                Close();
        }
        /// <summary>
        /// The callback runs before Close, so it receives the result while the form still exists.
        /// </summary>
        public void ShowPage(string json)
        {
            ResponseJson = json;
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            C result = serializer.Deserialize<C>(json);
            onRecordSelected(result);
            Close();
        }

        public string SerializeRecord()
        {
            // With no record, a fixed string is returned instead of serializer output.
            if (record == null)
            {
                return StringTable.ao();
            }
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            return serializer.Serialize(record);
        }
        public string BuildSearchSettingsJson()
        {
            string token = string.Empty;
            bool available = true;
            try
            {
                token = searchToken;
            }
            catch (Exception)
            {
                available = false;
            }
            string baseAddress = AppConfig.k().ApiBaseUrl;
            string version = AppConfig.k().FullVersion;
            string searchUrl = string.Format(StringTable.EYc(), baseAddress, token, version);
            // Support counts as active up to and including the expiry moment, compared against
            // local time.
            bool supportActive = supportExpiresOn >= DateTime.Now;
            return JsonConvert.SerializeObject(new SearchSettings
            {
                Token = token,
                SearchUrl = searchUrl,
                SupportIsActive = supportActive,
                SearchAvailable = available,
                Version = version
            });
        }
        public string ShowMessage(string text)
        {
            // Returns the lookup results for the given text as serialized JSON rather than
            // displaying anything.
            return ContactSearchMapper.SerializeResults(AddressRepository.LoadByNameOrNumber(text, false));
        }
        #endregion
    }
}
