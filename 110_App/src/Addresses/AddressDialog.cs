/*
 * Hosts an address-editing HTML page in a dialog and acts as that page's scripting object. The
 * address travels as JSON. The constructor parses the incoming text into an AddressModel and keeps
 * the raw text as well. GetHeaderValue hands the address back to the page wrapped with two flags,
 * and SetFooter stores the page's edited JSON and closes with OK. StartJobs and the Escape key
 * close the dialog without accepting.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using AmaCore;
using App.Contracts;
using App.Resources;
using App.Views;
using Bankruptcy.Core;
using OBVEVO.Domain.Address;

namespace Addresses
{
    /// <summary>
    /// Форма выбора адреса в сочетании веб-страницей HTML
    /// </summary>
    [ComVisible(true)]
    public class AddressDialog : BrowserFormBase, IHeaderAccess
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof (AddressDialog));
        private readonly JavaScriptSerializer serializer;
        private AddressModel address;
        private string addressJson;
        private string contextName;

        /// <summary>
        /// Hides the base HookContextMenu with a getter for the current model, so OpenPage has to
        /// call base.HookContextMenu explicitly to reach the handler hookup.
        /// </summary>
        public new AddressModel HookContextMenu() => this.address;

        public void Address(AddressModel value) => this.address = value;

        public string AddressJson() => this.addressJson;

        /// <summary>
        /// Hides the base warning popup. It parses json first and only then stores the text and the
        /// model, so on a parse error both keep their earlier values and the error is logged and
        /// shown in a dialog.
        /// </summary>
        public new void ShowPage(string json)
        {
            try
            {
                AddressModel address = this.serializer.Deserialize<AddressModel>(json);
                this.addressJson = json;
                this.Address(address);
            }
            catch (Exception ex)
            {
                log.Error((object) StringTable.Etv(), ex);
                MessageDisplay.ShowExceptionDialog(StringTable.Etv(), ex, (IWin32Window) null);
            }
        }

        public string ContextName() => this.contextName;

        /// <summary>
        /// Hides the base information popup and only records the context name that GetContextKey
        /// returns.
        /// </summary>
        public new void ShowMessage(string value) => this.contextName = value;

        public override string GetTitleText() => StringTable.EtW();

        public string GetHeader() => StringTable.Etw();

        public string GetHeaderValue()
        {
            Dictionary<string, object> data = new Dictionary<string, object>();
            // When nothing is stored yet, an empty AddressModel is serialized and stored, so the
            // page receives an address object even for a new dialog.
            if (string.IsNullOrEmpty(this.AddressJson()))
                this.ShowPage(this.serializer.Serialize((object) new AddressModel()));
            // DeserializeObject yields plain dictionaries, so the address is embedded as a nested
            // object rather than as a quoted string.
            object address = this.serializer.DeserializeObject(this.AddressJson());
            data.Add(StringTable.bMh(), address);
            data.Add(StringTable.EtX(), true);
            data.Add(StringTable.Etx(), false);
            return this.serializer.Serialize((object) data);
        }

        public void SetFooter(string json)
        {
            // Parse errors are handled inside ShowPage, so OK is set and the form closes either
            // way, keeping the earlier address in that case.
            this.ShowPage(json);
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        public override void StartJobs()
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        public AddressDialog(string addressJson, string contextName = "")
        {
            this.InitializeLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            // Must exist before ShowPage(addressJson) below, which deserializes with it.
            this.serializer = new JavaScriptSerializer();
            this.ShowPage(addressJson);
            this.ShowMessage(contextName);
            this.Browser.ScriptErrorsSuppressed = false;
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Browser.PreviewKeyDown += new PreviewKeyDownEventHandler(this.Browser_PreviewKeyDown);
            this.ClientSize = new System.Drawing.Size(400, 436);
            // Set before OpenPage navigates, so the page's script can call into this dialog from
            // the start.
            this.Browser.ObjectForScripting = (object) this;
            this.VerticalScroll.Enabled = false;
            this.HorizontalScroll.Enabled = false;
            this.OpenPage();
        }

        private void OpenPage()
        {
            this.Browser.Navigate(AppPaths.ad());
            // Right after Navigate the document may still be missing, and then this call returns
            // without hooking; the base Navigated handler attaches the menu filter once the page
            // has loaded.
            base.HookContextMenu();
        }

        private void InitializeLayout()
        {
            this.SuspendLayout();
            this.Name = StringTable.BCx();
            this.ResumeLayout(false);
        }

        private void Browser_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            // 27 is the Escape key code; Escape closes the dialog without this code setting a
            // result.
            if (e.KeyValue != 27)
                return;
            this.Close();
        }

        public override string GetContextKey() => this.ContextName();
    }
}
