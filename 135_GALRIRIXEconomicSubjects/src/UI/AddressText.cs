/*
 * A one-line address summary shows a title label and then either a read-only box with the address
 * or a label saying it matches another address. Callers set TextValue first, which resets the
 * "same as" state. They then call SafeFixUsingPreviousAddress to collapse a duplicate into a
 * reference to the earlier entry.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Summary description for AdressText.
	/// </summary>
	public class AddressText : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Label lTitle;
		private System.Windows.Forms.TextBox txtAddress;
		private System.Windows.Forms.Label lTheSameAs;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private string title="";
		/// <summary>
		/// This is the name placed in another instance's "same as" label when that instance matches
		/// this one, through the overload taking an AddressText.
		/// </summary>
		public string TitleForTheSameAs;
		public AddressText()
		{
			InitializeComponent();
            TitleForTheSameAs = "предыдущим";
		}

		#region XP Title Fixes

		public string Title
		{
			get 
			{
				return title;
			}
			set 
			{
				title=value;
				// The colon is added only to the label, so the getter returns the title without
				// it.
				lTitle.Text=value+":";
			}
		}

		public void InitTitles(string t, string tForTheSameAs)
		{
			Title = t;
            TitleForTheSameAs = tForTheSameAs;
		}

		#endregion // #region XP Title Fixes

		public string TextValue
		{
			set 
			{
				txtAddress.Text=value;
				// An empty address hides both the title and the box. Any new value also clears an
				// earlier "same as" state, so each refresh starts from plain text.
				lTitle.Visible=
					txtAddress.Visible=(value!=String.Empty);
				lTheSameAs.Visible=false;
			}
			get 
			{
				return txtAddress.Text;
			}
		
		}
		public void SafeFixUsingPreviousAddress(string previous_address, string previous_name_text)
		{
			// Hidden boxes are skipped, whether they are empty or already matched to an earlier
			// address. So the first match wins and later comparisons cannot overwrite it.
			if(txtAddress.Visible)
			{
				if(txtAddress.Text==previous_address)
				{
					txtAddress.Visible=false;
					lTheSameAs.Visible=true;
                    lTheSameAs.Text = "совпадает с " + previous_name_text;
				}
			}
		}

        public void SafeFixUsingPreviousAddress(AddressText previous)
        {
            SafeFixUsingPreviousAddress(previous.TextValue, previous.TitleForTheSameAs);
        }

		#region Initialization and Finalization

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
        void InitializeComponent()
        {
            this.lTitle = new System.Windows.Forms.Label();
            this.txtAddress = new System.Windows.Forms.TextBox();
            this.lTheSameAs = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lTitle
            // 
            this.lTitle.Location = new System.Drawing.Point(0, 0);
            this.lTitle.Name = "lTitle";
            this.lTitle.Size = new System.Drawing.Size(88, 20);
            this.lTitle.TabIndex = 0;
            this.lTitle.Text = "Юридический:";
            this.lTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtAddress
            // 
            this.txtAddress.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right));
            this.txtAddress.Location = new System.Drawing.Point(80, 0);
            this.txtAddress.Name = "txtAddress";
            this.txtAddress.ReadOnly = true;
            this.txtAddress.Size = new System.Drawing.Size(72, 20);
            this.txtAddress.TabIndex = 1;
            this.txtAddress.Text = "";
            // 
            // lTheSameAs
            // 
            this.lTheSameAs.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right));
            this.lTheSameAs.Location = new System.Drawing.Point(80, 0);
            this.lTheSameAs.Name = "lTheSameAs";
            this.lTheSameAs.Size = new System.Drawing.Size(72, 20);
            this.lTheSameAs.TabIndex = 2;
            this.lTheSameAs.Text = "совпадает с";
            this.lTheSameAs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // AddressText
            // 
            this.Controls.Add(this.lTheSameAs);
            this.Controls.Add(this.txtAddress);
            this.Controls.Add(this.lTitle);
            this.Name = "AddressText";
            this.Size = new System.Drawing.Size(153, 21);
            this.ResumeLayout(false);

        }
        #endregion
	}
}
