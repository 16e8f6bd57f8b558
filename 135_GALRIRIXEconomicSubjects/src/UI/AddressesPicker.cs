/*
 * One control edits an entity's legal, actual and postal addresses, with one
 * AddressWithCopyingPicker per tab and three AddressText summary lines below the tabs. The
 * constructor titles the summaries, cross-links the three pickers for copying and hands
 * OnTextChange to each picker's validation setup; that handler rebuilds the summaries through
 * UpdateText. DataLoad fills the pickers from an IFullAddressed and then refreshes the summaries,
 * and DataSave writes the pickers back. AddressText strips the control down to the pickers alone.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using OBVEVO.Common.CS.USettings;
using OBVEVO.Common.CS;



namespace GALRIRIX.Economic.Subjects.UI
{
    /// <summary>
    /// Summary description for AddressesPicker.
    /// </summary>
    public class AddressesPicker : System.Windows.Forms.UserControl
    {
        private System.Windows.Forms.TabPage tabLegal;
        private System.Windows.Forms.TabPage tabReal;
        private System.Windows.Forms.TabPage tabPostal;
        private System.Windows.Forms.TabControl tabAddresses;
        private GALRIRIX.Economic.Subjects.UI.AddressText addressTextLegal;
        private GALRIRIX.Economic.Subjects.UI.AddressText addressTextReal;
        private GALRIRIX.Economic.Subjects.UI.AddressText addressTextPost;
        private GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker addressLegal;
        private GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker addressReal;
        private GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker addressPost;

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public AddressesPicker()
        {
            InitializeComponent();

            addressTextLegal.InitTitles(
                "Юридический", "юридическим");
            addressTextReal.InitTitles(
                "Фактический", "фактическим");
            addressTextPost.InitTitles(
                "Почтовый", "почтовым");
            // The order is real, post, legal. So the real picker's links copy from post then
            // legal, the post picker's from real then legal, and the legal picker's from real then
            // post.
            AddressWithCopyingPicker.InitThreeAddresses(
                "фактического", addressReal,
                "почтового", addressPost,
                "юридического", addressLegal);

            InitializeValidation(new EventHandler(OnTextChange));
        }

        private void SetEditorLabel(OBVEVO.Common.CS.Controls.AddressPicker picker)
        {
            // The parent's caption loses its last character, is lowercased and gets a letter
            // appended; for example, "Юридический" becomes "юридическим". An empty caption makes
            // Remove throw ArgumentOutOfRangeException.
            picker.Tag = picker.Parent.Text.
                Remove(picker.Parent.Text.Length - 1, 1).ToLower() + "м";
        }

        public void DataLoad(IFullAddressed addresses)
        {
            // Each address is cast to IAddressWithCustomProvince, so an object that doesn't
            // implement it throws InvalidCastException. The postal picker is paired with
            // addresses.Address.
            addressPost.Original.DataLoad((IAddressWithCustomProvince)addresses.Address);
            addressLegal.Original.DataLoad((IAddressWithCustomProvince)addresses.LegalAddress);
            addressReal.Original.DataLoad((IAddressWithCustomProvince)addresses.RealAddress);
            UpdateText();
        }

        public void DataSave(IFullAddressed addresses)
        {
            // Each picker is written back into the same objects DataLoad read, with the same
            // casts; the summary lines are not touched here.
            addressPost.Original.DataSave((IAddressWithCustomProvince)addresses.Address);
            addressLegal.Original.DataSave((IAddressWithCustomProvince)addresses.LegalAddress);
            addressReal.Original.DataSave((IAddressWithCustomProvince)addresses.RealAddress);
        }

        #region InitializationAndFinalization

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #endregion

        #region Web Form Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.tabLegal = new System.Windows.Forms.TabPage();
            this.addressLegal = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker();
            this.tabReal = new System.Windows.Forms.TabPage();
            this.addressReal = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker();
            this.tabPostal = new System.Windows.Forms.TabPage();
            this.addressPost = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker();
            this.tabAddresses = new System.Windows.Forms.TabControl();
            this.addressTextLegal = new GALRIRIX.Economic.Subjects.UI.AddressText();
            this.addressTextReal = new GALRIRIX.Economic.Subjects.UI.AddressText();
            this.addressTextPost = new GALRIRIX.Economic.Subjects.UI.AddressText();
            this.tabLegal.SuspendLayout();
            this.tabReal.SuspendLayout();
            this.tabPostal.SuspendLayout();
            this.tabAddresses.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabLegal
            // 
            this.tabLegal.Controls.Add(this.addressLegal);
            this.tabLegal.Location = new System.Drawing.Point(4, 25);
            this.tabLegal.Name = "tabLegal";
            this.tabLegal.Size = new System.Drawing.Size(320, 107);
            this.tabLegal.TabIndex = 0;
            this.tabLegal.Text = "Юридический";
            // 
            // addressLegal
            // 
            this.addressLegal.Anchor = System.Windows.Forms.AnchorStyles.Top | 
                System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.addressLegal.AutoScroll = true;
            this.addressLegal.AutoScrollMinSize = new System.Drawing.Size(311, 0);
            this.addressLegal.Location = new System.Drawing.Point(0, 0);
            this.addressLegal.Name = "addressLegal";
            this.addressLegal.Size = new System.Drawing.Size(320, 104);
            this.addressLegal.TabIndex = 0;
            // 
            // tabReal
            // 
            this.tabReal.Controls.Add(this.addressReal);
            this.tabReal.Location = new System.Drawing.Point(4, 25);
            this.tabReal.Name = "tabReal";
            this.tabReal.Size = new System.Drawing.Size(312, 107);
            this.tabReal.TabIndex = 1;
            this.tabReal.Text = "Фактический";
			this.tabReal.Visible = false;
			// 
			// addressReal
			// 
			this.addressReal.Anchor = System.Windows.Forms.AnchorStyles.Top | 
				System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.addressReal.AutoScroll = true;
			this.addressReal.AutoScrollMinSize = new System.Drawing.Size(311, 0);
			this.addressReal.Location = new System.Drawing.Point(0, 0);
			this.addressReal.Name = "addressReal";
			this.addressReal.Size = new System.Drawing.Size(312, 104);
			this.addressReal.TabIndex = 0;
			// 
			// tabPostal
			// 
			this.tabPostal.Controls.Add(this.addressPost);
			this.tabPostal.Location = new System.Drawing.Point(4, 25);
			this.tabPostal.Name = "tabPost";
			this.tabPostal.Size = new System.Drawing.Size(312, 107);
			this.tabPostal.TabIndex = 2;
			this.tabPostal.Text = "Почтовый";
			this.tabPostal.Visible = false;
			// 
			// addressPost
			// 
			this.addressPost.Anchor = System.Windows.Forms.AnchorStyles.Top | 
				System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.addressPost.AutoScroll = true;
			this.addressPost.AutoScrollMinSize = new System.Drawing.Size(311, 0);
			this.addressPost.Location = new System.Drawing.Point(0, 0);
			this.addressPost.Name = "addressPost";
			this.addressPost.Size = new System.Drawing.Size(312, 104);
			this.addressPost.TabIndex = 0;
			// 
			// tabAddresses
			// 
			this.tabAddresses.Anchor = System.Windows.Forms.AnchorStyles.Top | 
				System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.tabAddresses.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
			this.tabAddresses.Controls.Add(this.tabLegal);
			this.tabAddresses.Controls.Add(this.tabReal);
			this.tabAddresses.Controls.Add(this.tabPostal);
			this.tabAddresses.ItemSize = new System.Drawing.Size(80, 21);
			this.tabAddresses.Location = new System.Drawing.Point(0, 0);
			this.tabAddresses.Multiline = true;
			this.tabAddresses.Name = "tabAddresses";
			this.tabAddresses.SelectedIndex = 0;
			this.tabAddresses.Size = new System.Drawing.Size(328, 136);
			this.tabAddresses.TabIndex = 5;
			// 
			// addressTextLegal
			// 
			this.addressTextLegal.Anchor = System.Windows.Forms.AnchorStyles.Top | 
				System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.addressTextLegal.Location = new System.Drawing.Point(40, 136);
			this.addressTextLegal.Name = "addressTextLegal";
			this.addressTextLegal.Size = new System.Drawing.Size(280, 21);
			this.addressTextLegal.TabIndex = 6;
			this.addressTextLegal.TextValue = "";
			this.addressTextLegal.Title = "";
			// 
			// addressTextReal
			// 
			this.addressTextReal.Anchor = System.Windows.Forms.AnchorStyles.Top | 
				System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.addressTextReal.Location = new System.Drawing.Point(40, 160);
			this.addressTextReal.Name = "addressTextReal";
			this.addressTextReal.Size = new System.Drawing.Size(280, 21);
			this.addressTextReal.TabIndex = 7;
			this.addressTextReal.TextValue = "";
			this.addressTextReal.Title = "";
			// 
			// addressTextPost
			// 
			this.addressTextPost.Anchor = System.Windows.Forms.AnchorStyles.Top | 
				System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.addressTextPost.Location = new System.Drawing.Point(40, 184);
			this.addressTextPost.Name = "addressTextPost";
			this.addressTextPost.Size = new System.Drawing.Size(280, 21);
			this.addressTextPost.TabIndex = 8;
			this.addressTextPost.TextValue = "";
			this.addressTextPost.Title = "";
			// 
			// AddressesPicker
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(328, 216);
			this.Controls.Add(this.addressTextPost);
			this.Controls.Add(this.addressTextReal);
			this.Controls.Add(this.addressTextLegal);
			this.Controls.Add(this.tabAddresses);
			this.Name = "AddressesPicker";
			this.Size = new System.Drawing.Size(328, 216);
			this.Enter += new System.EventHandler(this.AddressesPicker_Enter);
			this.tabLegal.ResumeLayout(false);
			this.tabReal.ResumeLayout(false);
			this.tabPostal.ResumeLayout(false);
			this.tabAddresses.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void AddressesPicker_Enter(object sender, System.EventArgs e)
		{
			// Entering the control moves focus into the postal picker.
			addressPost.Original.Focus();
        }

        private void OnSetParams(object sender, LinkLabelLinkClickedEventArgs e)
        {
            System.Windows.Forms.Control ctrl = (System.Windows.Forms.Control)sender;
            // The sender's Tag holds a tab index as text, so "1" selects the second tab page. That
            // page's Tag and the sender's parent's Tag must each hold an AddressPicker, or the
            // casts throw.
            byte ind = System.Convert.ToByte(ctrl.Tag.ToString());
            ArrayList strs = ((OBVEVO.Common.CS.Controls.AddressPicker)tabAddresses.TabPages[ind].Tag).GetAddressFormatString();
            ((OBVEVO.Common.CS.Controls.AddressPicker)ctrl.Parent.Tag).SetAddressControlText(strs);
        }
        public void UpdateText()
        {
            addressTextLegal.TextValue = addressLegal.GetAddressString();
            addressTextReal.TextValue = addressReal.GetAddressString();
            addressTextPost.TextValue = addressPost.GetAddressString();

            // Comparisons run in this order: real against legal, then post against legal, then
            // post against real. A line already collapsed is skipped. So if all three are "A",
            // both real and postal read as matching legal, and postal is compared with real only
            // if it still shows its text.
            addressTextReal.SafeFixUsingPreviousAddress(addressTextLegal);
            addressTextPost.SafeFixUsingPreviousAddress(addressTextLegal);
            addressTextPost.SafeFixUsingPreviousAddress(addressTextReal);// поправим почтовый
        }

        private void OnTextChange(object sender, System.EventArgs e)
        {
            UpdateText();
        }

        public void InitializeValidation(EventHandler handler)
        {
            addressPost.InitializeValidation(handler);
            addressLegal.InitializeValidation(handler);
            addressReal.InitializeValidation(handler);
        }

        public void ValidateControls(OBVEVO.Common.CS.ValidationContext m_Validator)
        {
            addressPost.ValidateControls(m_Validator);
            addressLegal.ValidateControls(m_Validator);
            addressReal.ValidateControls(m_Validator);
        }

        public void AddressText()
	    {
            // оставить только подсказки по адресам
            int edge = 4;
            addressLegal.InvisibleCopyAddress();
            addressPost.InvisibleCopyAddress();

            addressReal.InvisibleCopyAddress();

            addressTextLegal.Visible = false;
            addressTextReal.Visible = false;
            addressTextPost.Visible = false;

            // With the picker's designer height of 104, edge makes the tab control 108 high and
            // the whole control 112 high.
            tabAddresses.Size = new Size(tabAddresses.Size.Width, addressLegal.Size.Height + edge);
            AutoScrollMinSize = new Size(287, tabAddresses.Size.Height);
            this.Size = new Size(294, tabAddresses.Size.Height + edge);
            
        }
    }
}
