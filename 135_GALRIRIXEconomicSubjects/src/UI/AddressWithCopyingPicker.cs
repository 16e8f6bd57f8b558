/*
 * An address editor wraps an AddressPicker and adds two links, each copying the structured address
 * of another instance into this one. InitThreeAddresses cross-links three instances so that each
 * can copy from the other two. It must run before a link is clicked, because the click handlers
 * read the source set by SetCopySource1 or SetCopySource2. Validation and the address string are
 * handed to the wrapped picker. InvisibleCopyAddress removes the copy row for a view without
 * copying.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using OBVEVO.Common.CS.USettings;

namespace GALRIRIX.Economic.Subjects.UI
{
    /// <summary>
    /// Summary description for AdressControl.
    /// </summary>
    public class AddressWithCopyingPicker : System.Windows.Forms.UserControl
    {
        private OBVEVO.Common.CS.Controls.AddressPicker addressPicker;
        private System.Windows.Forms.LinkLabel linklblCopyFrom2;
        private System.Windows.Forms.Label lOr;
        private System.Windows.Forms.LinkLabel linklblCopyFrom1;
        private System.Windows.Forms.Label lCopyFrom;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// These are the copy sources for the first and second link, and they stay null until set.
        /// </summary>
        private AddressWithCopyingPicker original1 = null;
        private AddressWithCopyingPicker original2 = null; 
        public AddressWithCopyingPicker()
        {
            InitializeComponent();

        }
        

        /// <summary>
        /// This exposes the wrapped picker itself, so callers load, save, validate and focus it
        /// directly.
        /// </summary>
        public OBVEVO.Common.CS.Controls.AddressPicker Original
        {
            get
            {
                return addressPicker;
            }
        }

        public string GetAddressString()
        {
            return Original.GetAddressString();
        }

        #region Validation

        public void InitializeValidation(EventHandler handler)
        {
            Original.InitializeValidation(handler);
        }

        public void ValidateControls(OBVEVO.Common.CS.ValidationContext validator)
        {
            Original.ValidateControls(validator);
        }

        #endregion

        public void SetCopySource1(string txt, AddressWithCopyingPicker source)
        {
            linklblCopyFrom1.Text = txt;
            original1 = source;
        }
        public void SetCopySource2(string txt, AddressWithCopyingPicker source)
        {
            linklblCopyFrom2.Text = txt;
            original2 = source;
        }
        /// <summary>
        /// Each instance gets the other two as sources, in argument order, with the matching
        /// caption on its link. For example, a2 links first to a1 under t1 and second to a3 under
        /// t3.
        /// </summary>
        public static void InitThreeAddresses(string t1, AddressWithCopyingPicker a1,
            string t2, AddressWithCopyingPicker a2,
            string t3, AddressWithCopyingPicker a3)
        {
            a1.SetCopySource1(t2, a2);
            a1.SetCopySource2(t3, a3);

            a2.SetCopySource1(t1, a1);
            a2.SetCopySource2(t3, a3);

            a3.SetCopySource1(t1, a1);
            a3.SetCopySource2(t2, a2);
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
            this.linklblCopyFrom2 = new System.Windows.Forms.LinkLabel();
            this.lOr = new System.Windows.Forms.Label();
            this.linklblCopyFrom1 = new System.Windows.Forms.LinkLabel();
            this.lCopyFrom = new System.Windows.Forms.Label();
            this.addressPicker = new OBVEVO.Common.CS.Controls.AddressPicker();
            this.SuspendLayout();
            // 
            // linklblCopyFrom2
            // 
            this.linklblCopyFrom2.Location = new System.Drawing.Point(232, 0);
            this.linklblCopyFrom2.Name = "linklblCopyFrom2";
            this.linklblCopyFrom2.Size = new System.Drawing.Size(80, 24);
            this.linklblCopyFrom2.TabIndex = 12;
            this.linklblCopyFrom2.TabStop = true;
            this.linklblCopyFrom2.Tag = "2";
            this.linklblCopyFrom2.Text = "почтового";
            this.linklblCopyFrom2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linklblCopyFrom2.LinkClicked += 
				new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linklblCopyFrom2_LinkClicked);
            // 
            // lOr
            // 
            this.lOr.Location = new System.Drawing.Point(208, 0);
            this.lOr.Name = "lOr";
            this.lOr.Size = new System.Drawing.Size(24, 24);
            this.lOr.TabIndex = 11;
            this.lOr.Text = "или";
            this.lOr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // linklblCopyFrom1
            // 
            this.linklblCopyFrom1.Location = new System.Drawing.Point(128, 0);
            this.linklblCopyFrom1.Name = "linklblCopyFrom1";
            this.linklblCopyFrom1.Size = new System.Drawing.Size(80, 24);
            this.linklblCopyFrom1.TabIndex = 10;
            this.linklblCopyFrom1.TabStop = true;
            this.linklblCopyFrom1.Tag = "1";
            this.linklblCopyFrom1.Text = "фактического";
            this.linklblCopyFrom1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linklblCopyFrom1.LinkClicked += 
				new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linklblCopyFrom1_LinkClicked);
            //
            // lCopyFrom
            // 
            this.lCopyFrom.Location = new System.Drawing.Point(0, 0);
            this.lCopyFrom.Name = "lCopyFrom";
            this.lCopyFrom.Size = new System.Drawing.Size(128, 24);
            this.lCopyFrom.TabIndex = 9;
            this.lCopyFrom.Text = "Скопировать адрес из";
            this.lCopyFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // addressPicker
            // 
            this.addressPicker.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right));
            this.addressPicker.AutoScroll = true;
            this.addressPicker.AutoScrollMinSize = new System.Drawing.Size(212, 80);
            this.addressPicker.IsRequired = false;
            this.addressPicker.Font = new System.Drawing.Font("Tahoma", 8.25F, 
                System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.addressPicker.Location = new System.Drawing.Point(0, 24);
            this.addressPicker.Name = "addressPicker";
            this.addressPicker.Size = new System.Drawing.Size(314, 80);
            this.addressPicker.TabIndex = 8;
            // 
            // AddressWithCopyingPicker
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(320, 112);
            this.Controls.Add(this.linklblCopyFrom2);
            this.Controls.Add(this.lOr);
            this.Controls.Add(this.linklblCopyFrom1);
            this.Controls.Add(this.lCopyFrom);
            this.Controls.Add(this.addressPicker);
            this.Name = "AddressWithCopyingPicker";
            this.Size = new System.Drawing.Size(320, 112);
            this.ResumeLayout(false);

        }


        #endregion

        private void linklblCopyFrom1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // The copy goes through GetAddressFormatString and SetAddressControlText, so the
            // source's structured form is moved rather than its display string; the second link
            // works the same way with original2.
            Original.SetAddressControlText(this.original1.Original.GetAddressFormatString());
        }

        private void linklblCopyFrom2_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Original.SetAddressControlText(this.original2.Original.GetAddressFormatString());
        }

        public void InvisibleCopyAddress()
        {
            // With the 24-pixel copy row gone, the scroll area shrinks to the picker's own height
            // of 80, and the picker moves up to the top of the control.
            AutoScrollMinSize = new Size(274, 80);
            lCopyFrom.Visible = false;
            lOr.Visible = false;
            linklblCopyFrom1.Visible = false;
            linklblCopyFrom2.Visible = false;

            int x_spot = addressPicker.Location.X;
            addressPicker.Location = new Point(0, 0);
        }

    }
}
