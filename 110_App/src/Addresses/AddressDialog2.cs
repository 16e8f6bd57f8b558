/*
 * Shows an address editor as a modal form whose body is a web page. On Load the form hands itself
 * to the browser control aait as its scripting object and navigates it. Page script then reads the
 * address and options as JSON through SerializeAddress and SerializeOptions, and returns an edited
 * address through LoadAddress, which closes the dialog with OK. StartJobs and a bare Escape close
 * it with Cancel instead.
 */
using App.Contracts;
using App.Resources;
using OBVEVO.Domain.Address;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Addresses
{
    /// <summary>
    /// Lets page script call the public methods of the instance that is passed as
    /// ObjectForScripting.
    /// </summary>
    [ComVisible(true)]
    public class AddressDialog2 : global::App.Views.BrowserFormBase, global::App.Contracts.ILogSink
    {

        /// <summary>
        /// Extra height, in pixels, added to the form when the options turn on the country section.
        /// </summary>
        const int CountrySectionHeight = 65;


        private OBVEVO.Domain.Address.Address address;

        public OBVEVO.Domain.Address.Address HookContextMenu()
        {
            return address;
        }

        public void SetAddress(OBVEVO.Domain.Address.Address value)
        {
            address = value;
        }


        private OBVEVO.Domain.Address.AddressOptions options;

        public OBVEVO.Domain.Address.AddressOptions Options()
        {
            return options;
        }

        public void SetOptions(OBVEVO.Domain.Address.AddressOptions value)
        {
            options = value;
        }


        private IContainer components;



        /// <summary>
        /// Only reachable through the public constructor, so designer setup always runs before the
        /// address and options are set.
        /// </summary>
        private AddressDialog2()
        {
            InitializeComponent();
        }


        /// <summary>
        /// A null address or null options become fresh default instances, so
        /// AdjustSizeForCountrySection and the serializers can read them without a null check.
        /// </summary>
        public AddressDialog2(OBVEVO.Domain.Address.Address address, OBVEVO.Domain.Address.AddressOptions addressOptions = null) : this()
        {
            this.SetAddress(address ?? new OBVEVO.Domain.Address.Address());
            this.SetOptions(addressOptions ?? new OBVEVO.Domain.Address.AddressOptions());

            // Must come after SetOptions, because the added height depends on ShowCountrySection.
            AdjustSizeForCountrySection();
        }


        private void AdjustSizeForCountrySection()
        {
            if (this.Options().ShowCountrySection)
            {
                // Only the height changes: a form 378 pixels tall becomes 443.
                Size = new Size(Size.Width, Size.Height + CountrySectionHeight);
            }
        }

        public string SerializeAddress()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(HookContextMenu());
        }


        public string SerializeOptions()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(this.Options());
        }


        /// <summary>
        /// Takes the edited address as JSON, replaces the stored address and rebuilds AddressString
        /// from the new fields. It then sets DialogResult, which closes a modal form.
        /// </summary>
        public void LoadAddress(string json)
        {

            SetAddress(Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.Address.Address>(json));
            HookContextMenu().AddressString = HookContextMenu().ToReadblestring();
            DialogResult = System.Windows.Forms.DialogResult.OK;
        }


        public override void StartJobs()
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }


        /// <summary>
        /// ObjectForScripting is assigned before Navigate so that the loaded page can already reach
        /// this form.
        /// </summary>
        private void InitializeBrowser()
        {
            aait.ObjectForScripting = this;

            aait.Navigate(global::Bankruptcy.Core.AppPaths.ak());
            base.HookContextMenu();
        }


        /// <summary>
        /// Escape with no modifier cancels and returns true, which marks the key as handled. Any
        /// other key, or Escape with Ctrl, Shift or Alt, goes to the base handling.
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            if (Control.ModifierKeys == Keys.None && keyData == Keys.Escape)
            {
                DialogResult = DialogResult.Cancel;
                return true;
            }

            return base.ProcessDialogKey(keyData);
        }


        /// <summary>
        /// Hooked to Load in InitializeComponent, so navigation starts when the form loads rather
        /// than in the constructor.
        /// </summary>
        private void HandleLoad(object sender, EventArgs e)
        {
            InitializeBrowser();
        }



        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        /// <summary>
        /// Designer setup: DPI auto-scaling, a fixed single border with no minimize or maximize
        /// box, and a minimum size. The form name, caption and font name come from StringTable.
        /// </summary>
        private void InitializeComponent()
        {
            SuspendLayout();

            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;

            ClientSize = new Size(389, 339);
            Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            FormBorderStyle = FormBorderStyle.FixedSingle;
            Location = new Point(0, 0);
            MaximizeBox = false;
            MinimizeBox = false;
            MinimumSize = new Size(405, 378);
            Name = StringTable.EUP();
            Text = StringTable.EUp();


            Load += new System.EventHandler(HandleLoad);
            ResumeLayout(false);

        }
    }
}
