/*
 * Edits a postal address made of index, region, settlement and street line, with the region either
 * chosen from a drop-down list or typed as free text. The DataLoad overloads fill the fields, show
 * one region control, hide the other and record that mode. The matching DataSave overloads write
 * the fields back, reading the region from the control the recorded mode names.
 * GetAddressFormatString, SetAddressControlText and GetAddressString move the same four values as
 * a list or as one comma-joined line, and the IValidateable members hook and check the fields,
 * also consulting the recorded mode.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Text;
using OBVEVO.Common.CS.USettings;

namespace OBVEVO.Common.CS.Controls
{
	/// <summary>
	/// Summary description for AddressPicker.
	/// </summary>
	public class AddressPicker : UserControl, IValidateable
	{
		/// <summary>
		/// Designer-created child controls, public so other code can read them directly, as
		/// DataCopyFrom does with another picker's fields.
		/// </summary>
		public System.Windows.Forms.Label label9;
		public System.Windows.Forms.Label label11;
		public System.Windows.Forms.Label label12;
		public System.Windows.Forms.TextBox txtIndex;
		public System.Windows.Forms.TextBox txtAddr;
		public System.Windows.Forms.Label label1;
		public System.Windows.Forms.TextBox txtCity;
		public System.Windows.Forms.ComboBox cmbRegion;
		/// <summary>
		/// Shares location and tab index with cmbRegion; the DataLoad overloads show one of the two
		/// and hide the other.
		/// </summary>
		public System.Windows.Forms.TextBox textBoxRegion;

		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// When true, ValidateControls demands the region, city and address fields; when false, a
		/// region is demanded only once other fields are filled in list mode.
		/// </summary>
		private bool _isRequired = false;

		/// <summary>
		/// Region mode recorded by the last DataLoad call; the free-text DataSave and
		/// ValidateControls read it. It starts in list mode.
		/// </summary>
		private AddressPickerMode _currentMode = AddressPickerMode.ComboBoxMode;
		
		public AddressPicker()
		{
			//
			// The InitializeComponent() call is required for Windows Forms designer support.
			//
			InitializeComponent();
		}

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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.label9 = new System.Windows.Forms.Label();
            this.txtIndex = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.label12 = new System.Windows.Forms.Label();
            this.txtAddr = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtCity = new System.Windows.Forms.TextBox();
            this.cmbRegion = new System.Windows.Forms.ComboBox();
            this.textBoxRegion = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(0, 56);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(51, 17);
            this.label9.TabIndex = 10;
            this.label9.Text = "Адрес:";
            this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtIndex
            // 
            this.txtIndex.Location = new System.Drawing.Point(55, 0);
            this.txtIndex.MaxLength = 6;
            this.txtIndex.Name = "txtIndex";
            this.txtIndex.Size = new System.Drawing.Size(50, 24);
            this.txtIndex.TabIndex = 0;
            this.txtIndex.Tag = "Индекс";
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new System.Drawing.Point(0, 0);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(59, 17);
            this.label11.TabIndex = 6;
            this.label11.Text = "Индекс:";
            this.label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Location = new System.Drawing.Point(104, 0);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(58, 17);
            this.label12.TabIndex = 8;
            this.label12.Text = "Регион:";
            this.label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtAddr
            // 
            this.txtAddr.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtAddr.Location = new System.Drawing.Point(57, 56);
            this.txtAddr.MaxLength = 250;
            this.txtAddr.Name = "txtAddr";
            this.txtAddr.Size = new System.Drawing.Size(155, 24);
            this.txtAddr.TabIndex = 3;
            this.txtAddr.Tag = "Адрес";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(0, 32);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(135, 17);
            this.label1.TabIndex = 12;
            this.label1.Text = "Населенный пункт:";
            // 
            // txtCity
            // 
            this.txtCity.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtCity.Location = new System.Drawing.Point(141, 28);
            this.txtCity.MaxLength = 60;
            this.txtCity.Name = "txtCity";
            this.txtCity.Size = new System.Drawing.Size(71, 24);
            this.txtCity.TabIndex = 2;
            this.txtCity.Tag = "Населенный пункт";
            // 
            // cmbRegion
            // 
            this.cmbRegion.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbRegion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbRegion.Location = new System.Drawing.Point(160, 0);
            this.cmbRegion.Name = "cmbRegion";
            this.cmbRegion.Size = new System.Drawing.Size(52, 25);
            this.cmbRegion.TabIndex = 1;
            this.cmbRegion.Tag = "Регион";
            // 
            // textBoxRegion
            // 
            this.textBoxRegion.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxRegion.Location = new System.Drawing.Point(160, 0);
            this.textBoxRegion.Name = "textBoxRegion";
            this.textBoxRegion.Size = new System.Drawing.Size(52, 24);
            this.textBoxRegion.TabIndex = 1;
            this.textBoxRegion.Tag = "Регион";
            // 
            // AddressPicker
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(212, 80);
            this.Controls.Add(this.txtAddr);
            this.Controls.Add(this.txtCity);
            this.Controls.Add(this.textBoxRegion);
            this.Controls.Add(this.txtIndex);
            this.Controls.Add(this.cmbRegion);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.label9);
            this.Controls.Add(this.label11);
            this.Controls.Add(this.label12);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.Name = "AddressPicker";
            this.Size = new System.Drawing.Size(212, 80);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		public bool IsRequired
		{
			get { return _isRequired;}
			set { _isRequired = value;}
		}

		/// <summary>
		/// Загрузить данные адреса (ComboBox mode)
		/// </summary>
		/// <param name="address">Адрес</param>
		/// <param name="provinces">Доступные регионы</param>
		public void DataLoad(IAddressWithFixedProvince address, IList provinces)
		{
			// List mode: the free-text region box is hidden and disabled so only the combo takes
			// input.
			textBoxRegion.Visible = textBoxRegion.Enabled = false;
			cmbRegion.Visible = cmbRegion.Enabled = true;

			IProvince province = null;
			// A null address leaves the current text fields untouched, and the combo is then
			// filled with nothing preselected.
			if (address != null)
			{
				txtIndex.Text = address.ZipCode;
				txtCity.Text = address.City;
				txtAddr.Text = address.AddressLine;
				province = address.ProvinceForEdit;
			}
			// With a null list the combo keeps its previous items and selection.
			if (provinces != null)
			{
				FillProvinceCombo(province == null ? "" : province.Name, provinces);
			}
			_currentMode = AddressPickerMode.ComboBoxMode;
		}

		/// <summary>
		/// Сохранить данные адреса (ComboBox mode)
		/// </summary>
		/// <param name="address">Адрес</param>
		public void DataSave(IAddressWithFixedProvince address)
		{
			// Nothing is written unless a real province is selected. The blank first entry added
			// by FillProvinceCombo is a string, so GetProvince yields null for it, and the address
			// then keeps all its old values.
			if (GetProvince() == null)
			{
				return;
			}
			address.ZipCode = txtIndex.Text;
			address.ProvinceForEdit = GetProvince();
			address.City = txtCity.Text;
			address.AddressLine = txtAddr.Text;
		}

		/// <summary>
		/// Загрузить данные адреса (TextBox mode)
		/// </summary>
		/// <param name="address">Адрес</param>
		public void DataLoad(IAddressWithCustomProvince address)
		{
			DataLoad(address, AddressPickerMode.TextBoxMode, null);
		}
		public void DataLoad(IAddressWithCustomProvince address, AddressPickerMode mode, IList provinces)
		{
            // Both flags come from the same mode, so for either enum value exactly one region
            // control is visible and enabled.
            textBoxRegion.Visible = textBoxRegion.Enabled = (mode == AddressPickerMode.TextBoxMode);
            cmbRegion.Visible = cmbRegion.Enabled = (mode == AddressPickerMode.ComboBoxMode);
            if (address != null)
            {
                txtIndex.Text = address.ZipCode;
                txtCity.Text = address.City;
                txtAddr.Text = address.AddressLine;
                switch (mode)
                {
                    case AddressPickerMode.TextBoxMode:
                        textBoxRegion.Text = address.Province;
                        break;
                    case AddressPickerMode.ComboBoxMode:
                        // Set before the list is bound; when a list is passed, FillProvinceCombo
                        // below assigns the name again after binding.
                        cmbRegion.Text = address.Province;
                        break;
                }
            }
            _currentMode = mode;
			// In free-text mode any list passed is ignored.
			if (provinces != null && _currentMode == AddressPickerMode.ComboBoxMode)
			{
				FillProvinceCombo(address == null ? "" : address.Province, provinces);
			}
		}


	    /// <summary>
	    /// The region branch is chosen by this control's own visible region box, not by the source
	    /// picker's mode. In list mode the source's selected province name is assigned as text,
	    /// which selects the matching entry in this combo's list.
	    /// </summary>
	    public void DataCopyFrom(AddressPicker picker)
		{
			txtIndex.Text = picker.txtIndex.Text;
			txtCity.Text = picker.txtCity.Text;
			txtAddr.Text = picker.txtAddr.Text;
			if (textBoxRegion.Visible)
			{
				textBoxRegion.Text = picker.textBoxRegion.Text;
			}
			else
			{
				IProvince province = picker.GetProvince();
				cmbRegion.Text = province == null ? "" : province.Name;
			}
		}
		/// <summary>
		/// Сохранить данные адреса (TextBox mode)
		/// </summary>
		/// <param name="address">Адрес</param>
		public void DataSave(IAddressWithCustomProvince address)
		{
			address.ZipCode = txtIndex.Text;
			address.City = txtCity.Text;
			address.AddressLine = txtAddr.Text;
		    // The region is saved as plain text from the control of the recorded mode, so in list
		    // mode the displayed item text is stored, not the province object.
		    switch (this._currentMode)
			{
				case AddressPickerMode.TextBoxMode:
					address.Province = textBoxRegion.Text;
					break;
				case AddressPickerMode.ComboBoxMode:
					address.Province = cmbRegion.Text;
					break;
			}
		}

		/// <summary>
		/// Unbinding the combo removes its list; the recorded mode stays, and a DataLoad with a
		/// list is needed to refill it.
		/// </summary>
		public void Clear()
		{
			txtIndex.Text = String.Empty;
			txtCity.Text = String.Empty;
			txtAddr.Text = String.Empty;
			textBoxRegion.Text = String.Empty;
			cmbRegion.DataSource = null;
		}

	    /// <summary>
		/// Получить строку адреса
		/// </summary>
		public string GetAddressString()
		{
            ArrayList lst = this.GetAddressFormatString();
            // Region shortening: cut at the second space if there is one, else at the first, and
            // keep only the next character lowercased. "North Lake Region" gives "North Lake r"
            // and "North Region" gives "North r". With no space, the combo text is used whole, or
            // the free-text box when the combo text is empty.
            int first = lst[1].ToString().IndexOf(' ');
            if (first > 0 && lst[1].ToString().IndexOf(' ', first + 1) > 0)
			{
                first = lst[1].ToString().IndexOf(' ', first + 1);
			}
            string sRegion = first > 0 ? lst[1].ToString().Remove(first, lst[1].ToString().Length - first) + " " + lst[1].ToString().ToLower()[first + 1] : cmbRegion.Text == String.Empty ? textBoxRegion.Text : cmbRegion.Text;
			StringBuilder sb = new StringBuilder();
			// Entry 1, the region, is always joined even when empty, while the others are joined
			// only when non-empty. After the leading separator is trimmed, "", "North", "", "Main
			// 1" gives "North, Main 1".
			for (int i = 0; i < lst.Count; i++)
			{
				if(i != 1)
				{
                    if (lst[i].ToString() != "")
                    {
                        sb.Append(", ").Append(lst[i].ToString());
                    }
				}
				else 
				{
                    sb.Append(", ").Append(sRegion);      
				}
			}
			return sb.ToString().TrimStart(',', ' ');
		}
        /// <summary>
        /// Получить строку для адреса
        /// </summary>
        /// <returns>Массив строк адреса</returns>
        public ArrayList GetAddressFormatString()
        {
            // The order index, region, city, street is what SetAddressControlText and
            // GetAddressString rely on.
            return new ArrayList {txtIndex.Text, cmbRegion.Text, txtCity.Text, txtAddr.Text};
        }
        /// <summary>
        /// Задать строку адреса
        /// </summary>
        /// <param name="lst">Массив строки адреса</param>
        public void SetAddressControlText(ArrayList lst)
        {
            // Expects at least four entries in the order GetAddressFormatString produces; the
            // region goes to the combo as text.
            txtIndex.Text = lst[0].ToString();
            cmbRegion.Text = lst[1].ToString();
            txtCity.Text = lst[2].ToString();
            txtAddr.Text = lst[3].ToString();
        }

        /// <summary>
        /// Получить выбранный регион
        /// </summary>
        public IProvince GetProvince()
        {
            // Null when nothing or the blank entry is selected.
            return cmbRegion.SelectedItem as IProvince;
        }

        protected virtual void FillProvinceCombo(string provinceName, IList provinces)
        {
            // The blank first entry gives a "no region" choice. Setting Text after binding selects
            // the item whose displayed text equals the name.
            ArrayList prs = new ArrayList();
            prs.Add(String.Empty);
            prs.AddRange(provinces);

            cmbRegion.DataSource = prs;
            cmbRegion.Text = provinceName;
        }

		#region IValidateable

        /// <summary>
        /// A combo has no read-only state, so it is disabled instead. The property has no getter.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                txtIndex.ReadOnly = value;
                txtAddr.ReadOnly = value;
                txtCity.ReadOnly = value;
                cmbRegion.Enabled = !value;
                textBoxRegion.ReadOnly = value;
            }
        }

        /// <summary>
        /// Every input control, both region controls included, reports to the same handler; the
        /// combo reports both text and selection changes.
        /// </summary>
        public void InitializeValidation(EventHandler handler)
		{
			txtIndex.TextChanged    += handler;
			txtCity.TextChanged		+= handler;
			txtAddr.TextChanged		+= handler;
			cmbRegion.TextChanged   += handler;
			cmbRegion.SelectedIndexChanged += handler;
			textBoxRegion.TextChanged += handler;
		}

		public void ValidateControls(ValidationContext m_Validator)
		{
			// The post index is checked on every call, whether or not the address is required.
			m_Validator.ValidatePostIndex(txtIndex);
			if (this._isRequired)
			{
				// Both region controls are checked here, whichever mode is active.
				m_Validator.ValidateRequired(cmbRegion);
				m_Validator.ValidateRequired(textBoxRegion);
				m_Validator.ValidateRequired(txtCity);
				m_Validator.ValidateRequired(txtAddr);
			}
			else if (txtIndex.Text != string.Empty || txtCity.Text != string.Empty || txtAddr.Text != string.Empty)
			{
				// Not required but partly filled: in list mode a region must be chosen, while
				// free-text mode adds no region check.
				if (_currentMode == AddressPickerMode.ComboBoxMode)
				{
					m_Validator.ValidateRequired(cmbRegion);
				}
			}
		}

		#endregion
	}

    /// <summary>
    /// Which control holds the region: the drop-down list or the free-text box.
    /// </summary>
    public enum AddressPickerMode
    {
        ComboBoxMode,
        TextBoxMode
    }
}
