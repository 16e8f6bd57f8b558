/*
 * Holds lookup collections for page entries and string pairs, a WinForms window that hosts a
 * WebView2 container, and small JSON and attribute helpers. The form's Load handler connects the
 * navigator's navigated, failed and script-requested callbacks to the container, then navigates to
 * the current entry's start address. Navigation events are filtered by the configured base URL,
 * and the resulting URL is passed back to the navigator. Contractor types fill JSON-ready fields
 * from a contact row. The extension classes read custom attributes off enum fields and return an
 * empty string when the attribute is absent.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using Newtonsoft.Json;
namespace App.Lists
{
    /// <summary>
    /// Lookups return the first match in list order, so any later entry with the same Title or
    /// BaseAddress cannot be reached through them.
    /// </summary>
    public class ItemCollection2 : List<PageEntry>
    {
        /// <summary>
        /// Runs the Title filter twice, once to test for a match and once to take it, and returns
        /// null when nothing matches.
        /// </summary>
        public PageEntry FindByKey(string key)
        {
            if ((from x in this where x.Title == key select x).Any()) return (from x in this where x.Title == key select x).First();
            return null;
        }
        /// <summary>
        /// Same pattern as FindByKey, but compares BaseAddress; returns null when no entry matches.
        /// </summary>
        public PageEntry FindByCode(string code)
        {
            if ((from x in this where x.BaseAddress == code select x).Any()) return (from x in this where x.BaseAddress == code select x).First();
            return null;
        }
        /// <summary>
        /// Returns the titles of enabled entries in list order; an empty list gives an empty array.
        /// </summary>
        public string[] GetActiveKeys()
        {
            return (from x in this where x.IsEnabled == true select x.Title).ToArray();
        }
        /// <summary>
        /// Resets the Status of every entry to RegionKind.Unspecified.
        /// </summary>
        public void ApplyToAll()
        {
            foreach (PageEntry entry in this) entry.Status = RegionKind.Unspecified;
        }
    } // end of class ItemCollection2
    public class StringMap
    {
        private readonly Dictionary<string, string> items = new Dictionary<string, string>();
        /// <summary>
        /// Scans the key/value pairs for an equal key and returns string.Empty when none is found,
        /// so callers never get an exception for a missing key.
        /// </summary>
        public string GetValue(string key)
        {
            if (items != null && (from x in items where x.Key == key select x).Any()) return (from x in items where x.Key == key select x).First().Value;
            return string.Empty;
        }
        /// <summary>
        /// Builds an array parallel to keys, where values[i] belongs to keys[i]. For example, keys
        /// {"a","b"} with only "a" stored gives {stored value of "a", StringTable.DefaultText()}.
        /// </summary>
        public string[] GetValues(string[] keys)
        {
            string[] values; { values = new string[(from x in keys select x).Count()]; for (int i = 0; i < (from x in keys select x).Count(); i++) if ((from x in items where x.Key == keys[i] select x).Any()) { values[i] = (from x in items where x.Key == keys[i] select x).First().Value; } else { values[i] = App.Resources.StringTable.DefaultText(); } }
            return values;
        }
        /// <summary>
        /// Returns the live dictionary itself, so changes made by callers affect this map and skip
        /// the empty checks in SetValue.
        /// </summary>
        public Dictionary<string, string> GetAll()
        {
            return items;
        }
        public void SetValue(string key, string value)
        {
            // A null or empty key or value is ignored, so an existing entry cannot be blanked
            // here; a non-empty value for an existing key overwrites it.
            if (!string.IsNullOrEmpty(key) && !string.IsNullOrEmpty(value)) items[key] = value;
        }
        public void Clear()
        {
            items.Clear();
        }

    } // end of class StringMap
    public class NoOpHelper
    {
        public static void DoNothing()
        {
        }
    } // end of class NoOpHelper
} // end of namespace App.Lists
namespace App.Efrsb.CreditorReport
{
    /// <summary>
    /// ComVisible lets the form be handed to the page as the container's scripting object, which
    /// happens in Load.
    /// </summary>
    [ComVisible(true)]
    public class BrowserForm : Form
    {
        private const string BlankPage = "about:blank";
        public global::App.Lists.BankruptClient Config;
        public bool IsReady;
        /// <summary>
        /// Chosen in a field initializer before the constructor runs, so
        /// FormatHelper.IsNewUiEnabled at construction time fixes which navigator type this form
        /// uses.
        /// </summary>
        private readonly BrowserNavigator navigator = CreateNavigator();
        private IContainer components;
        private static BrowserNavigator CreateNavigator()
        {
            if (FormatHelper.IsNewUiEnabled()) return new global::App.Efrsb.Messages.MessageDispatcher();
            return new BrowserNavigator();
        }
        internal TextBox AddressBox;
        private GARTARO.WebView2Adapter.UCWebView2Container webViewContainer;
        /// <summary>
        /// After the designer setup, assigns a runtime-not-found control, titled with the form name
        /// from StringTable, as the container's RuntimeErrorUserControl.
        /// </summary>
        public BrowserForm()
        {
            this.InitializeComponent();
            GARTARO.WebView2Adapter.UCWebView2RuntimeNotFound runtimeNotFound = new GARTARO.WebView2Adapter.UCWebView2RuntimeNotFound();
            runtimeNotFound.SetDefaultTextWithCustomFormName(App.Resources.StringTable.WebViewFormName());
            webViewContainer.RuntimeErrorUserControl = runtimeNotFound;
        }
        private void BrowserForm_Load(object sender, EventArgs e)
        {
            // The scripting object, the three callbacks and the webView reference are all set
            // before the first Navigate call. Config must already be assigned, because
            // Config.Sequence is dereferenced below.
            webViewContainer.ObjectForScriptng = this;
            navigator.AddNavigated(new BrowserNavigator.NavigatedHandler(webViewContainer.Navigate));
            navigator.AddNavigationFailed(new BrowserNavigator.NavigationFailedHandler(SetAddressText));
            navigator.AddScriptRequested(new BrowserNavigator.ScriptRequestedHandler(InvokeScriptAsync));
            navigator.webView = webViewContainer;
            // A null CurrentEntry yields a null start address, which is passed to Navigate
            // unchanged.
            string startAddress = GetStartAddress(Config.Sequence.CurrentEntry);
            webViewContainer.Navigate(startAddress);
        }
        private void SetAddressText(string address)
        {
            AddressBox.Text = address;
        }
        private void WebView_NewWindowRequested(object sender, GARTARO.WebView2Adapter.NewWindowRequestedEventArgs e)
        {
            // Allowed URLs other than the blank page are opened through Process.Start. Handled is
            // set in every case, so disallowed URLs are dropped and the container opens no window
            // of its own.
            if (IsAllowedUrl(e.Url) && e.Url != App.Resources.StringTable.AboutBlankUrl()) Process.Start(e.Url);
            e.Handled = true;
        }
        private void WebView_NavigationStarting(object sender, GARTARO.WebView2Adapter.NavigationStartingEventArgs e)
        {
            // Cancels any navigation whose URL fails IsAllowedUrl.
            if (!IsAllowedUrl(e.Url)) e.Cancel = true;
        }
        private bool IsAllowedUrl(string url)
        {
            return url.StartsWith(Config.BaseUrl()) || url == App.Resources.StringTable.AboutBlankUrl();
        }
        private async Task<bool> InvokeScriptAsync(string script, object[] arguments)
        {
            // Trims the script, then runs it under ScriptHostName with a copy of the arguments.
            // Any exception becomes false, so the navigator receives a flag instead of an error.
            script = script.Trim();
            try { await webViewContainer.InvokeScript(script, App.Resources.StringTable.ScriptHostName(), arguments.ToArray()); return true; }
            catch { return false; }
        }
        private void WebView_NavigationCompleted(object sender, GARTARO.WebView2Adapter.NavigationCompletedEventArgs e)
        {
            // Failed navigations are ignored. With the new UI off, the URL is handed to the
            // navigator here; with it on, WebView_SourceChanged does this instead, and the same
            // flag decides between them.
            if (e.IsSuccess == false) return;
            if (FormatHelper.IsNewUiEnabled() == false) navigator.OpenUrl(webViewContainer.Url, Config);
        }
        private void WebView_SourceChanged()
        {
            if (FormatHelper.IsNewUiEnabled()) navigator.OpenUrl(webViewContainer.Url, Config);
        }
        private string GetStartAddress(global::App.Lists.PageEntry entry)
        {
            if (entry != null)
            {
                // StartUrl is preferred; ScriptName is used when StartUrl is null or empty.
                if (string.IsNullOrEmpty(entry.StartUrl)) return entry.ScriptName;
                else return entry.StartUrl;
            }
            return null;
        }
        private void BrowserForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Removes the handlers added in Load. Delegates built from the same target and method
            // compare equal, so these new instances match the ones that were added.
            navigator.RemoveNavigated(new BrowserNavigator.NavigatedHandler(webViewContainer.Navigate));
            navigator.RemoveNavigationFailed(new BrowserNavigator.NavigationFailedHandler(SetAddressText));
            navigator.RemoveScriptRequested(new BrowserNavigator.ScriptRequestedHandler(InvokeScriptAsync));
        }
        public void RunOnBrowserThread()
        {
            // Passes ShowCompletedMessage to the container's RaiseEventSafeAsync rather than
            // calling it directly.
            webViewContainer.RaiseEventSafeAsync(new Action(ShowCompletedMessage));
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) components.Dispose();
            base.Dispose(disposing);
        }
        /// <summary>
        /// Designer layout: a read-only address box sits above the web view. The context menu,
        /// built-in error page, console messages and browser warnings are off, and runtime error
        /// messages are on. All container events, Load and FormClosing are wired here.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(BrowserForm));
            AddressBox = new TextBox();
            webViewContainer = new GARTARO.WebView2Adapter.UCWebView2Container();
            SuspendLayout();
            AddressBox.Anchor = AnchorStyles.Right | AnchorStyles.Left | AnchorStyles.Bottom | AnchorStyles.Top;
            AddressBox.Location = new Point(12, 12);
            AddressBox.Name = App.Resources.StringTable.AddressBoxName();
            AddressBox.ReadOnly = true;
            AddressBox.Size = new Size(1370, 20);
            AddressBox.TabIndex = 11;
            webViewContainer.Anchor = AnchorStyles.Right | AnchorStyles.Left | AnchorStyles.Bottom | AnchorStyles.Top;
            webViewContainer.IsAvailableBrowserWarnMessages = false;
            webViewContainer.IsAvailableConsoleMessages = false;
            webViewContainer.IsAvailableRuntimeErrorMessages = true;
            webViewContainer.IsBuiltInErrorPageEnabled = false;
            webViewContainer.IsWebBrowserContextMenuAvailable = false;
            webViewContainer.Location = new Point(12, 39);
            webViewContainer.Name = App.Resources.StringTable.WebViewContainerName();
            webViewContainer.ObjectForScriptingName = App.Resources.StringTable.ScriptingObjectName();
            webViewContainer.Size = new Size(1370, 910);
            webViewContainer.TabIndex = 12;
            webViewContainer.UserAgent = App.Resources.StringTable.DefaultText();
            webViewContainer.NavigationStarting += new EventHandler<GARTARO.WebView2Adapter.NavigationStartingEventArgs>(WebView_NavigationStarting);
            webViewContainer.NavigationCompleted += new EventHandler<GARTARO.WebView2Adapter.NavigationCompletedEventArgs>(WebView_NavigationCompleted);
            webViewContainer.NewWindowRequested += new EventHandler<GARTARO.WebView2Adapter.NewWindowRequestedEventArgs>(WebView_NewWindowRequested);
            webViewContainer.SourceChanged += new Action(WebView_SourceChanged);
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.MediumSeaGreen;
            ClientSize = new Size(1394, 961);
            Controls.Add(webViewContainer);
            Controls.Add(AddressBox);
            Icon = (Icon)resources.GetObject(App.Resources.StringTable.FormIconKey());
            MinimumSize = new Size(810, 720);
            Name = App.Resources.StringTable.BrowserFormName();
            StartPosition = FormStartPosition.CenterParent;
            Text = App.Resources.StringTable.BrowserFormTitle();
            FormClosing += new FormClosingEventHandler(BrowserForm_FormClosing);
            Load += new EventHandler(BrowserForm_Load);
            ResumeLayout(false);
            PerformLayout();
        }
        private void ShowCompletedMessage()
        {
            // Shows the completion notice with this form as owner.
            global::AmaCore.MessageDisplay.ShowInformation(this, App.Resources.StringTable.OperationCompletedMessage());
        }
    } // end of class BrowserForm
    public static class AttributeExtensions
    {
        public static TAttribute GetAttribute<TAttribute>(this CourtActKind value)
            where TAttribute : Attribute
        {
            // Finds the enum field named by value.ToString(). SingleOrDefault gives null when the
            // attribute is absent and throws if the field has more than one of that type.
            return value.GetType().GetField(value.ToString()).GetCustomAttributes(false).OfType<TAttribute>().SingleOrDefault();
        }
        public static string GetStringValue(this CourtActKind value)
        {
            StringValueAttribute attribute;
            // Returns an empty string when the member has no StringValueAttribute.
            return (attribute = GetAttribute<StringValueAttribute>(value)) == null ? string.Empty : attribute.GetValue();
        }
    }
    /// <summary>
    /// Holds a string set once through the constructor; only GetValue exposes it.
    /// </summary>
    public class StringValueAttribute : Attribute
    {
        public string GetValue()
        {
            return value;
        }
        private void SetValue(string value)
        {
            this.value = value;
        }
        public StringValueAttribute(string value)
        {
            SetValue(value);
        }
        private string value;
    }
    public class Contractor
    {
        /// <summary>
        /// JSON names come from the JsonProperty attributes, so DialogHelper is written as "ogrn".
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }
        [JsonProperty("isPhysical")]
        public bool IsPhysical { get; set; }
        [JsonProperty("inn")]
        public string Inn { get; set; }
        [JsonProperty("ogrn")]
        public string DialogHelper { get; set; }
        public Contractor(global::CreditorRegistry.BankContactCollection.ContactRow row)
        {
            // A null row leaves every property at its default: null strings and false.
            bool flag = row != null;
            if (flag)
            {
                // The row counts as physical when TypeId equals the GUID for
                // CreditorGroup.Person2. Person names combine the first, middle and Name columns,
                // with null columns turned into empty strings.
                this.IsPhysical = (row.TypeId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.CreditorGroup.Person2));
                bool isPhysical = this.IsPhysical;
                if (isPhysical)
                {
                    this.Name = global::AmaCore.TextUtils.FormatPersonName((row.IsFirstNameNull() ? string.Empty : row.FirstName), (row.IsMiddleNameNull() ? string.Empty : row.MiddleName),
                        (row.IsNameNull() ? string.Empty : row.Name));
                }
                else
                {
                    this.Name = (row.IsNameNull() ? string.Empty : row.Name);
                }
                // Inn and DialogHelper are copied only when the row's column is not null;
                // otherwise they stay null.
                bool flag2 = !row.IsInnNull();
                if (flag2)
                {
                    this.Inn = row.Inn;
                }
                bool flag3 = !row.IsOgrnNull();
                if (flag3)
                {
                    this.DialogHelper = row.Ogrn;
                }
            }
        }
    }
} // end of namespace App.Efrsb.CreditorReport
namespace App.Efrsb.Messages
{
    /// <summary>
    /// Adds split name fields for physical persons, stored under the "lastname", "firstname" and
    /// "middlename" keys.
    /// </summary>
    public class IndividualContractor : global::App.Efrsb.CreditorReport.Contractor
    {
        [JsonProperty("lastname")]
        public string LastName { get; set; }
        [JsonProperty("firstname")]
        public string FirstName { get; set; }
        [JsonProperty("middlename")]
        public string MiddleName { get; set; }
        public IndividualContractor(global::CreditorRegistry.BankContactCollection.ContactRow row) : base(row)
        {
            // The base constructor has already set IsPhysical, and it is false for a null row, so
            // row is only read here when it is non-null. Non-physical rows leave the three names
            // null.
            bool flag = base.IsPhysical;
            if (flag)
            {
                this.LastName = (row.IsNameNull() ? string.Empty : row.Name);
                this.FirstName = (row.IsFirstNameNull() ? string.Empty : row.FirstName);
                this.MiddleName = (row.IsMiddleNameNull() ? string.Empty : row.MiddleName);
            }
        }
    }
} // end of namespace App.Efrsb.Messages
namespace App.Efrsb.CreditorReport
{
    internal static class ContractorExtensions
    {
        public static string ToJson(this Contractor contractor)
        {
            // Uses JsonConvert's default settings.
            return JsonConvert.SerializeObject(contractor);
        }
    }
    public class MessageInfo2
    {
        [JsonProperty("title")]
        public string Title
        {
            // Title is the MessageTypeAttribute title, or empty when the member has none; Type is
            // the enum member name.
            get { return MessageType.GetTitle(); }
        }
        [JsonProperty("type")]
        public string Type
        {
            get { return MessageType.ToString(); }
        }
        /// <summary>
        /// Newtonsoft serializes this private property because of its JsonProperty attribute; with
        /// default settings the enum is written as its numeric value.
        /// </summary>
        [JsonProperty("messageType")]
        private EfrsbMessageType MessageType { get; set; }
        public MessageInfo2(EfrsbMessageType messageType)
        {
            MessageType = messageType;
        }
    }
    public static class MessageExtensions
    {
        public static string ToJson(this MessageInfo2 message)
        {
            return JsonConvert.SerializeObject(message);
        }
    }
    public static class MessageTypeExtensions
    {
        public static TAttribute GetAttribute<TAttribute>(this EfrsbMessageType value)
            where TAttribute : Attribute
        {
            return value.GetType().GetField(value.ToString()).GetCustomAttributes(false).OfType<TAttribute>().SingleOrDefault();
        }
        public static string GetTitle(this EfrsbMessageType value)
        {
            MessageTypeAttribute attribute;
            // Empty string when the member has no MessageTypeAttribute; GetDescription follows the
            // same rule.
            return (attribute = GetAttribute<MessageTypeAttribute>(value)) == null ? string.Empty : attribute.GetTitle();
        }
        public static string GetDescription(this EfrsbMessageType value)
        {
            MessageTypeAttribute attribute;
            return (attribute = GetAttribute<MessageTypeAttribute>(value)) == null ? string.Empty : attribute.GetDescription();
        }
    }
    public static class PayloadExtensions
    {
        public static string ToJson(this MessagePayload payload)
        {
            return JsonConvert.SerializeObject(payload);
        }
    }
    public static class DescriptionExtensions
    {
        public static string GetDescription(this TimeZoneKind value)
        {
            // Reads System.ComponentModel's DescriptionAttribute and returns the first one, or an
            // empty string when there is none.
            DescriptionAttribute[] array = (DescriptionAttribute[])value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            if (array.Length == 0)
            {
                return string.Empty;
            }
            return array[0].Description;
        }
    }
    internal class DisplayTextAttribute : Attribute
    {
        public string GetValue()
        {
            return value;
        }
        private void SetValue(string value)
        {
            this.value = value;
        }
        /// <summary>
        /// The parameterless form stores an empty string, so it reads the same as a missing
        /// attribute.
        /// </summary>
        public DisplayTextAttribute() : this(string.Empty)
        {
        }
        public DisplayTextAttribute(string value)
        {
            this.SetValue(value);
        }
        private string value;
    }
    internal static class EnumExtensions
    {
        public static string ToJson(this ReportItem item)
        {
            return JsonConvert.SerializeObject(item);
        }

        /// <summary>
        /// Works for any enum type, using the same field lookup and SingleOrDefault rule as the
        /// type-specific versions.
        /// </summary>
        public static TAttribute GetAttribute<TAttribute>(this Enum value)
            where TAttribute : Attribute
        {
            return value.GetType().GetField(value.ToString()).GetCustomAttributes(false).OfType<TAttribute>().SingleOrDefault();
        }

        public static string GetDisplayText(this Enum value)
        {
            DisplayTextAttribute attribute;
            // Returns an empty string both when the attribute is missing and when it holds an
            // empty value.
            return (attribute = GetAttribute<DisplayTextAttribute>(value)) == null ? string.Empty : attribute.GetValue();
        }
    }
} // end of namespace App.Efrsb.CreditorReport
