/*
 * Hosts a web page in a WebView2 container inside a fixed-size dialog and links it to a bridge
 * object that page script can call. The public constructor gives the IFieldSource to the form and
 * sets the source's Field back to the form, so each can reach the other before Load runs. On Load
 * the bridge is exposed to script and the page at the given URI is opened. AddressBridge answers
 * script calls with JSON. It runs address normalization as a task and reports the outcome later
 * through the form's Write. It closes the dialog through Flush, or by setting DialogResult in
 * WriteValue.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DataAccess2;
using App.Resources;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.PassportDocument;
using System.Runtime.InteropServices;

namespace App.WebHost
{
    [ComVisible(true)]
    public class WebHostForm : Form, ILogWriter
	{
		private readonly IFieldSource source;
		private readonly string scriptUri;
		private System.ComponentModel.IContainer components;
		private GARTARO.WebView2Adapter.UCWebView2Container webView;
		
		/// <summary>
		/// InitializeComponent must run before FitToScreen, because the size being clamped is the
		/// 909x771 client size set there.
		/// </summary>
		private WebHostForm()
		{
			this.InitializeComponent();
			this.FitToScreen();
		}
		
		public WebHostForm(IFieldSource source, string scriptURI) : this()
		{
			this.source = source;
			this.source.Field = this;
			this.scriptUri = scriptURI;
		}
		
        /// <summary>
        /// The script object is assigned before Navigate so that it is already in place when
        /// navigation starts.
        /// </summary>
        private void OnFormLoad(object obj, EventArgs e)
        {
            this.webView.ObjectForScriptng = this.source;
            this.webView.Navigate(this.scriptUri);
        }
        
        /// <summary>
        /// Shrinks the form to the primary screen's working area. MinimumSize is lowered first
        /// because a form is not sized below its MinimumSize. For example, with a 700-pixel-high
        /// working area, both a larger MinimumSize.Height and Height become 700.
        /// </summary>
        private void FitToScreen()
        {
            Rectangle workingArea = Screen.PrimaryScreen.WorkingArea;
            
            if (Height > workingArea.Height)
            {
                if (MinimumSize.Height > workingArea.Height)
                {
                    MinimumSize = new System.Drawing.Size(MinimumSize.Width, workingArea.Height);
                }
                Height = workingArea.Height;
            }
            
            if (Width > workingArea.Width)
            {
                if (MinimumSize.Width > workingArea.Width)
                {
                    MinimumSize = new System.Drawing.Size(workingArea.Width, MinimumSize.Height);
                }
                Width = workingArea.Width;
            }
        }
        
        /// <summary>
        /// Builds a script call on the UI thread through BeginInvoke. Each argument's ToString is
        /// joined and wrapped using StringTable strings, then placed with scriptName into a
        /// StringTable format template. A null argument throws inside the delegate.
        /// </summary>
        public void Write(string scriptName, params object[] args)
        {
            if (!this.IsDisposed)
            {
                if (InvokeRequired)
                {
                    this.BeginInvoke(new Action(() =>
                    {
                        string arguments = StringTable.Kn() + string.Join(StringTable.bge(), args.Select(arg => arg.ToString())) + StringTable.Kn();
                        string script = string.Format(StringTable.bgF(), scriptName, arguments);
                        if (this.webView.IsHandleCreated)
                        {
                            this.webView.InvokeScript(script);
                        }
                    }));
                }
            }
        }
        
        private void OnFormClosed(object obj, FormClosedEventArgs e)
        {
            if (!IsDisposed)
            {
                Dispose();
            }
        }
        
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            
            base.Dispose(disposing);
        }
        
        private void InitializeComponent()
        {
            webView = new GARTARO.WebView2Adapter.UCWebView2Container();
            SuspendLayout();
            webView.Dock = DockStyle.Fill;
            webView.IsAvailableBrowserWarnMessages = false;
            webView.IsAvailableConsoleMessages = true;
            webView.IsAvailableRuntimeErrorMessages = true;
            webView.IsWebBrowserContextMenuAvailable = false;
            webView.Location = new System.Drawing.Point(0, 0);
            webView.Name = "d";
            webView.Size = new System.Drawing.Size(909, 771);
            webView.TabIndex = 0;
            webView.UserAgent = "AMA_Debtor";
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(909, 771);
            Controls.Add(webView);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "DoBalanceForm";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Balance";
            FormClosed += OnFormClosed;
            Load += new EventHandler(this.OnFormLoad);
            ResumeLayout(false);
        }
        
        /// <summary>
        /// AddressBridge.Reset reaches this through Field, so resetting the bridge closes the form.
        /// </summary>
        void ILogWriter.Flush()
        {
            Close();
        }
    }
    
    [ComVisible(true)]
    public class AddressBridge : IFieldSource
	{
		private IAddressResolver resolver;

		public FamilyMember Model { get; private set; }
		
		public AddressBridge(IAddressResolver resolver, FamilyMember model)
		{
			this.resolver = resolver;
			Model = model;
		}

		public ILogWriter Field { get; set; }
		
		public void Reset()
		{
			var writer = Field;
			if (writer != null)
			{
				writer.Flush();
			}
		}
		
		/// <summary>
		/// Returns a request id at once. The result JSON, or the base exception message, arrives
		/// later through Field.Write with that id, so the page can match the reply. A null or empty
		/// h normalizes a new default Address.
		/// </summary>
		public string ReadValue(string h)
		{
			Guid requestId = Guid.NewGuid();
			OBVEVO.Domain.Address.Address address = new OBVEVO.Domain.Address.Address();
			
			if (!string.IsNullOrEmpty(h))
			{
				address = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.Address.Address>(h);
			}

            // Normalize runs on the caller's synchronization context, which must exist or
            // FromCurrentSynchronizationContext throws. The continuation gets no scheduler, so it
            // uses TaskScheduler.Current, which is the thread pool outside a running task.
            System.Threading.Tasks.Task.Factory.StartNew<OBVEVO.Domain.Address.Address>(() => this.resolver.Normalize(address), System.Threading.CancellationToken.None, System.Threading.Tasks.TaskCreationOptions.None, System.Threading.Tasks.TaskScheduler.FromCurrentSynchronizationContext()).ContinueWith(task =>
            {
                if (task.IsFaulted)
                {
                    this.Field.Write(StringTable.CIG(), new object[] { requestId.ToString(), task.Exception.GetBaseException().Message });
                    return;
                }
                this.Field.Write(StringTable.CIg(), new object[] { requestId.ToString(), Newtonsoft.Json.JsonConvert.SerializeObject(task.Result) });
            });
			
			return requestId.ToString();
		}
		
		public string ReadLabel()
		{
			return Newtonsoft.Json.JsonConvert.SerializeObject(Model);
		}
		
		/// <summary>
		/// Replaces Model with the page's JSON and gives it a new Id when none came. Sets
		/// DialogResult to OK when Field is a Form, which closes a modal dialog.
		/// </summary>
		public void WriteValue(string doBalance)
		{
			Model = Newtonsoft.Json.JsonConvert.DeserializeObject<FamilyMember>(doBalance);
			
			Guid? id = Model.Id;
			
			if (!id.HasValue)
			{
				Model.Id = Guid.NewGuid();
			}
			
			if (Model.Relationship == RelationshipType.UnknownDependent)
			{
				Model.Certificate = null;
			}
			
			System.Windows.Forms.Form form = Field as System.Windows.Forms.Form;
			if (form != null)
			{
				form.DialogResult = DialogResult.OK;
			}
		}
		
		public string ReadName()
		{
			return resolver.GetCountry();
		}
		
		public string ReadValue(string sj, string ay = null)
		{
			return Newtonsoft.Json.JsonConvert.SerializeObject(resolver.FindSubdivisions(sj, ay));
		}
	}
}
