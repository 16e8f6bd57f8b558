/*
 * Drives a WinForms web browser through a configured sequence of menu entries. BrowserController
 * loads its entry list from an embedded XML resource and opens a BrowserForm whose
 * DocumentCompleted event calls back into the controller. On each loaded page the controller runs
 * precondition actions, injects a fill script and a click script, runs postcondition actions and
 * then advances the navigation history. Values passed between steps and scripts live in one
 * process-wide SessionValues list keyed by name, and resources are located by substring match on
 * manifest names. PageEntry, PageSequence and BankruptClient build a similar ordered page list
 * from XML instructions and prefix relative addresses with a configured base URL.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.IO;
using Newtonsoft.Json;
using log4net;


using System.Runtime.CompilerServices;
using System.Reflection;
using System.Runtime.InteropServices;
using App.Efrsb.Messages;
using App.Lists;
namespace App.Lists
{
    /// <summary>
    /// ComVisible is needed because OpenBrowser assigns this object to ObjectForScripting, which
    /// lets page script call its public members.
    /// </summary>
    [ComVisible(true)]
    public class BrowserController {
        public string ContextName;
        public MenuEntryList Configuration;
        /// <summary>
        /// Created in OpenBrowser. NavigateTo, NavigateNext and OnPageLoaded read
        /// navigation.currentEntry, so OpenBrowser must run before any of them.
        /// </summary>
        public NavigationHistory navigation;
        /// <summary>
        /// Set by OpenBrowser. Only AttachDocumentHandler checks it for null; the other members
        /// dereference it directly.
        /// </summary>
        public BrowserForm browser;
        public bool IsVerbose = false;
        public bool LoggingEnabled;
        public int RetryCount;
        public int Attempts = 0;
        /// <summary>
        /// LogInfo writes through this logger only when LoggingEnabled is set, while ReadSetting
        /// logs its exceptions at debug level regardless of that flag.
        /// </summary>
        public static ILog Log = LogManager.GetLogger(typeof(BrowserController));
        /// <summary>
        /// Every resource lookup in this controller passes this name to Assembly.Load, except
        /// OnInstructionCreated.
        /// </summary>
        public string AssemblyName { get { return "A"; } }
        /// <summary>
        /// OpenBrowser already subscribes OnPageLoaded through the BrowserForm constructor. Calling
        /// this afterwards adds a second subscription, so OnPageLoaded would run twice per
        /// DocumentCompleted.
        /// </summary>
        public void AttachDocumentHandler() {
            if (browser != null) {
            browser.Browser.DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(this.OnPageLoaded);
            }
        }
        /// <summary>
        /// Opens the first manifest resource whose name contains resourceName and deserializes it.
        /// The 'as' cast leaves Configuration null if the result is not a MenuEntryList.
        /// </summary>
        public void LoadConfiguration(string resourceName) { Configuration = new XmlSerializer(typeof(MenuEntryList)).Deserialize(ScriptHelper.Instance.OpenResourceStream(Assembly.Load(AssemblyName), resourceName)) as MenuEntryList; }
        public string DocumentName { get { return "C12M.exe"; } }
        /// <summary>
        /// Loads the entry list first, then sets the urlmon user-agent option for the process, so
        /// later WebBrowser requests made in this process carry it.
        /// </summary>
        public BrowserController(string resourceName) {
            LoadConfiguration(resourceName);
            ScriptHelper.Instance.SetSessionOption("B");
        }
        public void LogInfo(string message) { if (LoggingEnabled) { Log.Info(message); } }
        /// <summary>
        /// GetValue throws if the key was never stored. ScriptHelper first injects _controlapi.js
        /// through RPOFillScript, then calls RPOCallClickScript with the stored value.
        /// </summary>
        public void InvokeDocumentScript(string key) { ScriptHelper.Instance.InvokeScript(browser.Browser.Document, ScriptHelper.Instance.ReadResourceText(Assembly.Load(AssemblyName), "_controlapi.js"), "RPOCallClickScript", new object[] { SessionValues.CreateSession().GetValue(key) }); }
        /// <summary>
        /// Argument order is value then key, the reverse of StoreValue.
        /// </summary>
        public void StoreText(string value, string key) { SessionValues.CreateSession().Set(key, value); }
        /// <summary>
        /// A missing key makes GetValue throw; the exception is logged and "" is returned with
        /// nothing stored. A key stored with null gets 0 stored and returns "". Example: after
        /// Set("k", null), the first call returns "" and the next returns 0.
        /// </summary>
        public object ReadSetting(string key) {
            try {
                object value = SessionValues.CreateSession().GetValue(key);
                if (value != null) {
                    return value;
                } else {
                    SessionValues.CreateSession().Set(key, 0);
                    return "";
                }
            } catch (Exception ex) {
                Log.DebugFormat("E", ex);
                return "";
            }
        }
        public void StoreValue(string key, object value) { SessionValues.CreateSession().Set(key, value); }
        public void SetStatus(string text) { browser.StatusBox.Text = text; }
        /// <summary>
        /// target is only written to the log. Whether to advance is decided by navigation.IsAtEnd:
        /// before the end NavigateNext runs, and at the end GetTertiaryRules runs.
        /// </summary>
        public void NavigateTo(string target) {
            LogInfo("N" + navigation.currentEntry.entryName + "O" + target);
            if (!navigation.IsAtEnd()) {
                NavigateNext();
            } else
                navigation.GetTertiaryRules();
        }
        /// <summary>
        /// Peeks at the next entry and does nothing when it is null. An entry with an address is
        /// navigated to, and OnPageLoaded then runs from DocumentCompleted. An entry without one is
        /// processed at once against the current document by calling OnPageLoaded directly with
        /// null event args.
        /// </summary>
        public void NavigateNext() {
            MenuEntry next = navigation.CreateDialogModel();
            if (next != null) {
                if (!string.IsNullOrEmpty(next.entryGroup)) {
                    navigation.MoveForward();
                    LogInfo("Q" + navigation.currentEntry.entryName);
                    browser.Browser.Navigate(navigation.currentEntry.entryGroup);
                } else {
                    navigation.MoveForward();
                    LogInfo("Q" + navigation.currentEntry.entryName);
                    OnPageLoaded(browser.Browser, null);
                }
            }
        }
        public void OnPageIdle(object sender, EventArgs e) { }
        /// <summary>
        /// sender must be the WebBrowser, because page.Url and page.Document are dereferenced
        /// without checks; e is not used and may be null.
        /// </summary>
        public void OnPageLoaded(object sender, EventArgs e) {//Действия по заполнению страницы по таблице действий
            browser.StatusBox.Text = "";
            WebBrowser page = sender as WebBrowser;
            // The current URL and the WebBrowser are stored so that precondition and postcondition
            // actions can read them from the shared session.
            SessionValues.CreateSession().Set("S", page.Url.ToString());
            SessionValues.CreateSession().Set("T", (page));
            // Stays true when the entry has no precondition actions or is already marked Filled.
            bool ready = true;
            if (navigation.currentEntry.entryCalls != null) {
                // Preconditions are checked only until the entry is marked Filled, so a reload
                // after filling goes straight to the postconditions.
                if (navigation.currentEntry.entryCalls.Any(call => call.returnKind == ResultCode.Precondition) && navigation.currentEntry.GetHandler() != StatusCode.Filled) {
                    ready = false;
                    // Each result goes through Convert.ToBoolean and the first false stops the
                    // loop. Example: if the results would be true, false, true, the third action
                    // is never invoked and ready ends false.
                    foreach (ActionRegistry action in navigation.currentEntry.entryCalls.Where(call => call.returnKind == ResultCode.Precondition)) {
                        bool passed = Convert.ToBoolean(action.Invoke());
                        if (passed == false) {
                            ready = false;
                            break;
                        }
                        ready = passed;
                    }
                }
            }
            if (!ready) {
                LogInfo("U");
            }
            else {
                LogInfo("V");
            }
            // When not ready, nothing else happens; the entry waits for a later DocumentCompleted
            // to rerun this method.
            if (ready) {
                // Filling happens at most once per entry, because SetHandler(Filled) at the end of
                // this block skips it on later loads.
                if (navigation.currentEntry.GetHandler() != StatusCode.Filled) {
                    LogInfo("W"); LogInfo("W"); LogInfo("W");
                    LogInfo("X" + navigation.currentEntry.entryName);
                    LogInfo("W"); LogInfo("W"); LogInfo("W");
                    // When entryTitle is set, it names an embedded resource whose text becomes the
                    // script. Otherwise the script is found from entryName through
                    // ChannelKind.Script.
                    string script = navigation.currentEntry.entryTitle;
                    if (string.IsNullOrEmpty(navigation.currentEntry.entryTitle)) {
                        script = AssemblyHolder.GetOrCreate(AssemblyName).ResolveResource(ChannelKind.Script, navigation.currentEntry.entryName);
                    }else script = AssemblyHolder.GetOrCreate(AssemblyName).LoadResourceText(navigation.currentEntry.entryTitle);
                    // The script text and "Y" go to the page's RPOFillScript, the same call
                    // ScriptHelper.InvokeScript makes before its other calls.
                    page.Document.InvokeScript("RPOFillScript", new object[] { script, "Y"});
                    LogInfo("Z" + navigation.currentEntry.entryName + "z" + page.Url?.ToString());
                    // The click script receives the session values of requiredKeys in order.
                    // GetValues truncates at the first missing key and adds one empty value.
                    page.Document.InvokeScript("RPOCallClickScript", SessionValues.CreateSession().GetValues(navigation.currentEntry.requiredKeys));
                    navigation.currentEntry.SetHandler(StatusCode.Filled);
                }
                // Defaults to true. Postconditions are evaluated only once the entry is Filled,
                // and the first false result stops them.
                bool finished = true;
                if (navigation.currentEntry.entryCalls != null && navigation.currentEntry.entryCalls.Any(call => call.returnKind == ResultCode.Postcondition) && navigation.currentEntry.GetHandler() == StatusCode.Filled) {
                    foreach (ActionRegistry action in navigation.currentEntry.entryCalls.Where(call => call.returnKind == ResultCode.Postcondition)) {
                        if (Convert.ToBoolean(action.Invoke()) == false) {
                            finished = false;
                            break;
                        }
                    }
                }
                if (!finished) {
                    LogInfo("1");
                }
                else {
                    LogInfo("2"); //Процесс окончен успешно В этом месте окно менеджера не должно закрываться для автоматизации!!!
                }
                // The history advances here only when the postconditions passed and the next entry
                // has an address; a next entry without an address is not advanced to from here.
                var next = navigation.CreateDialogModel();
                if (next != null) {
                    if (finished && !string.IsNullOrEmpty(next.entryGroup)) {
                        NavigateTo("T");
                    }
                }
                // This reads navigation.current rather than currentEntry. When it carries this
                // literal name and the postconditions passed, GetTertiaryRules runs, the same call
                // NavigateTo makes at the end of the history.
                if (finished && navigation.current.entryName == "9")
                    navigation.GetTertiaryRules();
            }
        }//Действия по заполнению страницы по таблице действий
        /// <summary>
        /// The order matters. navigation must exist before Navigate, because the resulting
        /// DocumentCompleted runs OnPageLoaded against navigation.currentEntry, and that starts the
        /// chain of page steps.
        /// </summary>
        public BrowserForm OpenBrowser(string key) {
            browser = new BrowserForm(OnPageLoaded);
            SessionValues.CreateSession().Set("xbk.xbw", browser.Browser);
            browser.Controller = this;
            browser.Closed += OnBrowserClosed;
            navigation = new NavigationHistory(Configuration, Configuration.FindByKey(key));
            // This overrides the true set in the BrowserForm constructor, so page script errors
            // are reported by the browser rather than suppressed.
            browser.Browser.ScriptErrorsSuppressed = false;
            browser.Browser.ObjectForScripting = this;
            navigation.AddNavigated(OnInstructionCreated);
            browser.Show();
            browser.Browser.Navigate(navigation.currentEntry.entryGroup); //Внут запускает это событие, где проходится весь обход таблицы
            return browser;
        }
        /// <summary>
        /// Runs after the form closes, using whatever Document the browser still exposes.
        /// ScriptHelper returns false without calling anything when that Document is null.
        /// </summary>
        public void OnBrowserClosed(object sender, EventArgs e) {
            ScriptHelper.Instance.InvokeScript(browser.Browser.Document, ScriptHelper.Instance.ReadResourceText(Assembly.Load(AssemblyName), "a.js"), "InstructionOpenedScript", null);
        }
        /// <summary>
        /// Loads _controlapi.js from the assembly named "B", not from AssemblyName as the other
        /// script calls do.
        /// </summary>
        private void OnInstructionCreated(object sender, EventArgs e)
        {
            ScriptHelper.Instance.InvokeScript(browser.Browser.Document, ScriptHelper.Instance.ReadResourceText(Assembly.Load("B"), "_controlapi.js"), "RPONewInstructionCreatedScript", new object[] { "" });
        }
    }
    /// <summary>
    /// Hosts the WebBrowser and a read-only status box; the page-load callback comes from the
    /// controller through the constructor.
    /// </summary>
    public class BrowserForm : Form {
        public BrowserController Controller;
        public WebBrowser Browser;
        public TextBox StatusBox;
        IContainer components;
        Label loadingLabel;
        TextBox statusTextBox;
        WebBrowser webBrowser;
        /// <summary>
        /// InitializeComponent must run first, because it creates the controls that the following
        /// lines wire up.
        /// </summary>
        public BrowserForm(Action<object, EventArgs> pageLoaded) {

            InitializeComponent();
            // The Action is wrapped in the event's own delegate type, which the compiler accepts
            // because the event's args type derives from EventArgs.
            webBrowser.DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(pageLoaded);
            // Each navigation start clears the status text, so messages refer only to the current
            // page.
            webBrowser.Navigating += OnNavigating;
            StatusBox = statusTextBox;
            webBrowser.ScriptErrorsSuppressed = true;
            statusTextBox.ReadOnly = true;
            Browser = webBrowser;
        }
        public void ResetAddressBox(object sender) { statusTextBox.Text = ""; }
        private void OnNavigating(object sender, EventArgs e) { statusTextBox.Text = ""; }
        /// <summary>
        /// True when entryLabel is empty or equals the current URL string exactly. Example: with an
        /// empty label it returns true, with a different URL it returns false. Needs Controller,
        /// its navigation and webBrowser.Url to be set.
        /// </summary>
        public bool IsExpectedUrl() { return (!string.IsNullOrEmpty(Controller.navigation.currentEntry.entryLabel) && !string.Equals(Controller.navigation.currentEntry.entryLabel, webBrowser.Url.ToString())) == false; }
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) { if (disposing && (components != null)) { components.Dispose(); } base.Dispose(disposing); }
        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(BrowserForm));
            this.loadingLabel = new System.Windows.Forms.Label();
            this.statusTextBox = new System.Windows.Forms.TextBox();
            this.webBrowser = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // lblLoad
            // 
            this.loadingLabel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.loadingLabel.AutoSize = true;
            this.loadingLabel.BackColor = System.Drawing.Color.White;
            this.loadingLabel.Font = new System.Drawing.Font("B", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.loadingLabel.Location = new System.Drawing.Point(326, 361);
            this.loadingLabel.Name = "xbz";
            this.loadingLabel.Size = new System.Drawing.Size(391, 30);
            this.loadingLabel.TabIndex = 7;
            this.loadingLabel.Text = "DocHuman is still loading ... Please wait";
            this.loadingLabel.Visible = false;
            // 
            // txtStatus
            // 
            this.statusTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.statusTextBox.Location = new System.Drawing.Point(12, 9);
            this.statusTextBox.Name = "xca";
            this.statusTextBox.Size = new System.Drawing.Size(1018, 20);
            this.statusTextBox.TabIndex = 10;
            // 
            // wbSSO
            // 
            this.webBrowser.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.webBrowser.Location = new System.Drawing.Point(12, 35);
            this.webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser.Name = "xcb";
            this.webBrowser.Size = new System.Drawing.Size(1018, 706);
            this.webBrowser.TabIndex = 11;
            // 
            // frmSSO
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.MediumSeaGreen;
            this.ClientSize = new System.Drawing.Size(1042, 753);
            this.Controls.Add(this.webBrowser);
            this.Controls.Add(this.statusTextBox);
            this.Controls.Add(this.loadingLabel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("KubchikStyle")));
            this.MinimumSize = new System.Drawing.Size(1050, 780);
            this.Name = "C";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "D";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
namespace App.Lists
{
    public class NamedValue
    {
        public string Name;
        public Object Value;
        public NamedValue(string name, Object value)
        {
            Name = name;
            Value = value;
        }
        public NamedValue() { }
    }
    /// <summary>
    /// Lookups scan the list and take the first item with a matching Name, so a later duplicate
    /// name is never returned.
    /// </summary>
    public class NamedValueList: List<NamedValue>
    {
        /// <summary>
        /// Enumerable.First throws InvalidOperationException when no item has the name.
        /// </summary>
        public NamedValue FindByName(string name) => this.First(item => item.Name == name);
        /// <summary>
        /// The result follows the order of names, repeats duplicates, and throws if any name is
        /// absent.
        /// </summary>
        public NamedValueList FindAll(string[] names)
        {
            NamedValueList result = new NamedValueList();
            foreach (var name in names)
            {
                result.Add(this.First(item => item.Name == name));
            }
            return result;
        }
        /// <summary>
        /// The first missing name ends the loop, and the catch appends a single empty-string value.
        /// Example: with names a, b, c and b absent, the result is [value of a, ""].
        /// </summary>
        public object[] GetValues(string[] names)
        {
            NamedValueList found = new NamedValueList();
            try
            {
                foreach (var name in names)
                {
                    found.Add(this.First(item => item.Name == name));
                }
            }
            catch (Exception)
            {
                found.Add(new NamedValue{Name = "",Value = ""});
            }
            return found.Select(item => item.Value).ToArray();
        }
        /// <summary>
        /// Throws InvalidOperationException when the name is absent; callers such as ReadSetting
        /// catch it.
        /// </summary>
        public object GetValue(string name) 
            => this.First(item => item.Name == name).Value;
        public bool ContainsName(string name) => this.Any(item => item.Name == name);
    }
}
namespace App.Efrsb.Messages
{
    public sealed class SessionValues : NamedValueList
    {
        static SessionValues instance;
        /// <summary>
        /// The constructor stores itself in instance, so once one object is built every later call
        /// returns that same object.
        /// </summary>
        public static SessionValues CreateSession() => instance ?? new SessionValues();
        private SessionValues()
        {
            instance = this;
        }
        /// <summary>
        /// Updates the first item with the key or appends a new one. On an empty list All returns
        /// true, so the first Set always appends.
        /// </summary>
        public void Set(string key, object value)
        {
            if (this.All(item => item.Name != key))
            {
                Add(new NamedValue(key, value));
            }
            else
            {
                this.First(item => item.Name == key).Value = value;
            }

        }
        /// <summary>
        /// Clears every stored value, including the URL and browser entries that OnPageLoaded and
        /// OpenBrowser store.
        /// </summary>
        public void GetContext() { Clear(); }
    }

}
namespace App.Lists
{
    public sealed class AssemblyHolder
    {
        static AssemblyHolder instance;
        Assembly assembly;
        /// <summary>
        /// The first call constructs and caches an instance. Later calls reload the named assembly
        /// into the cached instance and return it when its AssemblyName does not compare equal to
        /// the string; otherwise the method reaches the final return and gives null.
        /// </summary>
        public static AssemblyHolder GetOrCreate(string assemblyName)
        {
            if (instance != null)
            {
                if (!instance.assembly.GetName().Equals(assemblyName))
                {
                    instance.assembly = Assembly.Load(assemblyName);
                    return instance;
                }
            }
            else
            {
                return new AssemblyHolder(assemblyName);
            }
            return null;
        }
        private AssemblyHolder(string assemblyName)
        {
            assembly = Assembly.Load(assemblyName);
            instance = this;
        }
        private AssemblyHolder() { }
        /// <summary>
        /// Appends a suffix chosen by kind to name before the substring lookup. An unlisted kind
        /// returns an empty string.
        /// </summary>
        public string ResolveResource(ChannelKind kind, string name)
        {
            switch (kind)
            {
                case ChannelKind.Script:
                    return ScriptHelper.Instance.ReadResourceText(assembly, name + "B.js");
                case ChannelKind.CustomInput:
                    return ScriptHelper.Instance.ReadResourceText(assembly, name + "_customrpoinput.js");
                case ChannelKind.Raw:
                    return ScriptHelper.Instance.ReadResourceText(assembly, name);
            }
            return string.Empty;
        }

        public string LoadResourceText(string name)
        {
            return ScriptHelper.Instance.ReadResourceText(assembly, name);
        }
    }

    public sealed class ScriptHelper
    {
        [DllImport("urlmon.dll", EntryPoint = "UrlMkSetSessionOption", CharSet = CharSet.Ansi)]
        private static extern int UrlMkSetSessionOption(int option, string buffer, int bufferLength, int reserved);
        private const int UrlmonOptionUserAgent = 0x10000001;
        static ScriptHelper instance;
        /// <summary>
        /// Created lazily on first use and shared for the process.
        /// </summary>
        public static ScriptHelper Instance { get { return instance ?? (instance = new ScriptHelper()); } }
        private ScriptHelper()
        {
            instance = this;
        }
        /// <summary>
        /// Sets the user-agent option for urlmon requests made by this process, passing the string
        /// with its character count as the length.
        /// </summary>
        public void SetSessionOption(string value)
        {
            UrlMkSetSessionOption(UrlmonOptionUserAgent, value, value.Length, 0);
        }
        /// <summary>
        /// Returns the first manifest resource whose lower-cased name contains the lower-cased
        /// name, so ties follow GetManifestResourceNames order. Example: "a.js" also matches a
        /// resource named "Lib.data.js". With no match it returns an empty string.
        /// </summary>
        public string ReadResourceText(Assembly assembly, string name)
        {
            foreach (string resource in assembly.GetManifestResourceNames())
            {
                if (resource.ToLower().IndexOf(name.ToLower()) != -1)
                {
                    return new StreamReader(assembly.GetManifestResourceStream(resource)).ReadToEnd();
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Uses the same matching as ReadResourceText but returns the open stream, which the caller
        /// owns, or null when nothing matches.
        /// </summary>
        public Stream OpenResourceStream(Assembly assembly, string name)
        {
            foreach (string resource in assembly.GetManifestResourceNames())
            {
                if (resource.ToLower().IndexOf(name.ToLower()) != -1)
                {
                    Stream stream = assembly.GetManifestResourceStream(resource);
                    return stream;
                }
            }
            return null;
        }
        /// <summary>
        /// Each call passes the script text to RPOFillScript before calling function. With a null
        /// document no script runs and a boxed false is returned.
        /// </summary>
        public object InvokeScript(HtmlDocument document, string script, string function, object[] args)
        {
            if (document != null)
            {
                document.InvokeScript("RPOFillScript", new object[] { script, "Y" });
                return document.InvokeScript(function, args);
            }
            return false;
        }
        public string JoinParts(string first, string second, string third) => first + second + third;

        }
    /// <summary>
    /// Gives value equality to a wrapped value, so two wrappers are equal when their values are
    /// equal under the default comparer.
    /// </summary>
    internal sealed class Wrapper<TValue>
        {
        private readonly TValue value;
        public TValue Value => value;

        public Wrapper(TValue item)
        {
            value = item;
        }

        public override bool Equals(object obj)
        {
            return obj is Wrapper<TValue> other &&
                   EqualityComparer<TValue>.Default.Equals(value, other.value);
        }

        public override int GetHashCode()
        {
            // unchecked lets the multiplication wrap instead of throwing. A null value hashes as 0
            // under the default comparer, leaving only the constant part.
            return unchecked(1096074325 * -1521134295 + EqualityComparer<TValue>.Default.GetHashCode(value));
        }

        public override string ToString()
        {
            // The argument is typed string, so a null value formats as an empty string.
            return string.Format("{0}", value == null ? null : value.ToString());
        }
    }
}
namespace App.Lists
{
    public class PageEntry
    {
        public string BaseAddress;
        public string Title;
        public string ScriptName;
        public bool IsEnabled;
        public string[] Dependencies;
        public string[] ResourceNames;
        private RegionKind status;
        /// <summary>
        /// Starting with an empty handler means raising the event never meets a null delegate.
        /// </summary>
        event EventHandler statusChanged = (sender, e) => { };
        public bool IsRequired = false;
        public string StartUrl;

        /// <summary>
        /// The event fires on every assignment of Completed, including repeated ones; other values
        /// change status silently.
        /// </summary>
        public RegionKind Status
        {
            get => status;
            set
            {
                status = value;
                if (value == RegionKind.Completed) statusChanged(this, null);
            }
        }

        public void AddStatusChanged(EventHandler handler) { statusChanged += handler; }
        public void RemoveStatusChanged(EventHandler handler) { statusChanged -= handler; }

        /// <summary>
        /// Returns the text of an embedded resource named from BaseAddress plus a suffix chosen by
        /// level, not a URL; an unlisted level returns an empty string.
        /// </summary>
        public string ResolveUrl(LevelCode level)
        {
            switch (level)
            {
                case LevelCode.Script:
                    return (this.ReadEmbeddedText(BaseAddress + "B.js"));
                case LevelCode.CustomInput:
                    return (this.ReadEmbeddedText(BaseAddress + "_customrpoinput.js"));
                case LevelCode.Raw:
                    return (this.ReadEmbeddedText(BaseAddress));
            }
            return string.Empty;
        }
        /// <summary>
        /// Uses the same case-insensitive substring match as ScriptHelper, but always against the
        /// executing assembly.
        /// </summary>
        public string ReadEmbeddedText(string name)
        {
            Assembly assembly = Assembly.GetExecutingAssembly();
            string empty = "";
            foreach (string resource in assembly.GetManifestResourceNames())
            {
                if (resource.ToLower().IndexOf(name.ToLower()) != -1)
                {
                    return new StreamReader(assembly.GetManifestResourceStream(resource)).ReadToEnd();
                }
            }
            return empty;
        }
        public bool MatchesResources(StringMap map)
        {
            // True when at least one value returned for ResourceNames differs from the empty
            // string.
            return map.GetValues(ResourceNames).Any(item => item != "");
        }
    }
}
namespace App.Efrsb.Messages
{
    public class PageSequence : ItemCollection2
    {
        public int Index;
        public PageEntry InitialPage;
        public PageEntry CurrentPage;

        event EventHandler navigated = (sender, e) => { };

        public void AddNavigated(EventHandler handler) => navigated += handler;
        public void RemoveNavigated(EventHandler handler) => navigated -= handler;
        /// <summary>
        /// After calling ApplyToAll on source, adds each dependency found by code, then the target.
        /// Example: a target with dependencies a and b gives [a, b, target], with CurrentPage a,
        /// InitialPage the target and Index 0.
        /// </summary>
        public PageSequence(ItemCollection2 source, PageEntry target)
        {
            source.ApplyToAll();
            if (source != null && target != null && target.Dependencies != null)
                foreach (string dependency in target.Dependencies)
                {
                    this.Add(source.FindByCode(dependency));
                }
            this.Add(target);
            CurrentPage = this[0];
            InitialPage = target;
            this.Index = 0;
        }
        /// <summary>
        /// Returns the entry after Index, or null when Index is at or past the last entry.
        /// </summary>
        public PageEntry GetActiveKeys()
        {
            if ((Index + 1) < this.Count) 
                return this[(this.Index + 1)];
            else
                return null;
        }
        /// <summary>
        /// Index always increments, but CurrentPage moves only when the new Index is in range and
        /// the list has more than one entry. Example: with 3 entries at Index 2, Index becomes 3
        /// and CurrentPage stays on the last entry.
        /// </summary>
        public void ApplyToAll()
        {
            if (Index < this.Count && this.Count > 1)
            {
                Index++;
                if (Index < Count)
                {
                    CurrentPage = this[Index];
                }
            }
            else Index++;
        }
        /// <summary>
        /// Returns the entry before Index, or null at the start.
        /// </summary>
        public PageEntry PreviousPage()
        {
            if (this.Index > 0 && this.Index - 1 < this.Count)
                return this[this.Index - 1];
            else
                return null;
        }
        public string[] GetResourceNames(StringMap map)
        {
            return map.GetValues(CurrentPage.ResourceNames);
        }
    }
}
namespace App.Lists
{
    [ComVisible(true)]
    public class BankruptClient
    {
        public const string OldSiteUrl = "https://old.bankrot.fedresurs.ru";
        public const string NewSiteUrl = "https://bankrot-lk.fedresurs.ru";
        string baseUrl;

        public ItemCollection2 Configuration;
        public PageSequence Sequence;
        public readonly string SourceName;
        /// <summary>
        /// The value is read once and cached, so configuration changes after the first read are not
        /// seen here.
        /// </summary>
        public string BaseUrl
        {
            get
            {
                if (baseUrl == null)
                    baseUrl = ReadBaseUrl();
                return baseUrl;
            }
        }
        /// <summary>
        /// Picks between two fallback values depending on FormatHelper.IsNewUiEnabled; it is used
        /// only when the setting is absent.
        /// </summary>
        string DefaultBaseUrl()
        {
            if (global::App.Efrsb.CreditorReport.FormatHelper.IsNewUiEnabled())
            {
                return "H";
            }
            else
                return "I";
        }
        public StringMap ResourceFilter = new StringMap();
        public BankruptClient(string resourceName)
        {
            // Configuration is null when no resource name contains resourceName.
            Configuration = this.LoadInstructions(resourceName);
            SourceName = resourceName;
        }
        
        /// <summary>
        /// Builds the page sequence for key and shrinks the form when the primary screen is
        /// narrower than 1650 pixels. Without an owner the form is shown modeless and returned.
        /// With an owner it is shown modally, disposed after it closes, and null is returned.
        /// </summary>
        public global::App.Efrsb.CreditorReport.BrowserForm OpenWindow(string key, IWin32Window owner = null)
        {
            global::App.Efrsb.CreditorReport.BrowserForm form = new global::App.Efrsb.CreditorReport.BrowserForm();
            form.Config = this;

            Sequence = new PageSequence(Configuration, Configuration.FindByKey(key));
            if (Screen.PrimaryScreen.Bounds.Width < 1650)
            {
                form.Size = new Size(new Point(810, 600));
            }

            if (owner == null)
                form.Show();
            else
            {
                form.ShowDialog(owner);
                form.Dispose();
                form = null;
            }
            return form;
        }
        public string GetSiteLabel()
        {
            // Maps the current page's BaseAddress to a label, with a default for any other
            // address.
            switch (Sequence.CurrentPage.BaseAddress)
            {
                case "J":
                    return "K";
                case "L":
                    return "M";
                default:
                    return "N";
            }
        }
        public string ReadEmbeddedResource(string name)
        {
            Assembly assembly = Assembly.GetExecutingAssembly();
            string empty = "";
            foreach (string resource in assembly.GetManifestResourceNames())
            {
                if (resource.ToLower().IndexOf(name.ToLower()) != -1)
                {
                    return new StreamReader(assembly.GetManifestResourceStream(resource)).ReadToEnd();
                }
            }
            return empty;
        }
        /// <summary>
        /// Получает на вход название файла в ресурсах с инструкцией 
        /// </summary>
        ItemCollection2 LoadInstructions(string resourceName)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(ItemCollection2));
            Assembly assembly = Assembly.GetExecutingAssembly();
            foreach (string resource in assembly.GetManifestResourceNames())
            {
                // Unlike the other resource lookups, this match is case-sensitive.
                if (resource.IndexOf(resourceName) != -1)
                {
                    Stream stream = assembly.GetManifestResourceStream(resource);
                    ItemCollection2 instructions = serializer.Deserialize(stream) as ItemCollection2;
                    // Relative addresses are prefixed before the list is returned, so callers only
                    // ever see full addresses.
                    this.ApplyBaseUrl(instructions);
                    return instructions;
                }
            }
            return null;
        }
        /// <summary>
        /// Trailing slashes are trimmed from the setting, e.g. "base/" becomes "base". A missing
        /// setting falls back to DefaultBaseUrl.
        /// </summary>
        string ReadBaseUrl() => ConfigurationManager.AppSettings["O"]?.TrimEnd(new char[] { '/' }) ?? DefaultBaseUrl();
        /// <summary>
        /// Вставляет в поля инструкции корректную ссылку, с учётом параметра переопределяющего ссылки (O)
        /// </summary>
        void ApplyBaseUrl(ItemCollection2 instructions)
        {
            if (instructions == null || instructions.Count == 0)
            {
                return;
            }
            // Reads the setting again rather than using the cached BaseUrl.
            string prefix = ReadBaseUrl();
            foreach (PageEntry page in instructions)
            {
                // Values already starting with the literal are left alone. Example: with prefix
                // "base", a StartUrl of "/page" becomes "base/page".
                if (!String.IsNullOrEmpty(page.StartUrl) && !page.StartUrl.StartsWith("P"))
                {
                    page.StartUrl = string.Format("{0}{1}", prefix, page.StartUrl);
                }
                if (!String.IsNullOrEmpty(page.ScriptName) && !page.ScriptName.StartsWith("P"))
                {
                    page.ScriptName = string.Format("{0}{1}", prefix, page.ScriptName);
                }
            }
        }

    }
}
