/*
 * Edits an IStringFilter with a combo box of string comparison choices and one text box. The
 * EndWith choice can be left out of the list, and the FilterItem accessors then shift combo
 * indices to keep them aligned with enum values. As with the date editor, the setter keeps the
 * given filter and the getter writes the controls back into that same object. Text and choice
 * changes raise FilterChanged(true), and the validation hooks do nothing.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using GARTARO.Filters.GUI;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core.Controls
{
	public class EditStringValue : System.Windows.Forms.UserControl, IFieldValueEditor, OBVEVO.Common.CS.IValidateable
	{
		private FilterItemSpec m_currFilterItemSpec;
		public FilterItemSpec FilterItemSpec {
			get{return m_currFilterItemSpec;}
			set{m_currFilterItemSpec = value;}
		}

		public event OnModify FilterChanged;

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ComboBox comboBoxCompareVariants;
		internal System.Windows.Forms.TextBox txtValue;

		/// <summary>
		/// When false, the EndWith item is omitted, so combo indices after it are one lower than
		/// their enum values.
		/// </summary>
		private bool bVisibleCompareVariantEndWith = true;
		public EditStringValue() : this(true)
		{
		}
		public EditStringValue(bool visibleCompareVariantEndWith){
			bVisibleCompareVariantEndWith = visibleCompareVariantEndWith;
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			foreach(var csv in System.Enum.GetValues(typeof(CompareStringVariants))) {
				// Skipping only EndWith (value 2) keeps Like and StartWith at indices 0 and 1 and
				// moves Equal to index 2.
				if(bVisibleCompareVariantEndWith || (CompareStringVariants)csv != CompareStringVariants.EndWith)
					comboBoxCompareVariants.Items.Add(CompareVariant.GetName(csv));
			}

			comboBoxCompareVariants.TabStop = false;
			comboBoxCompareVariants.SelectedIndex = 0;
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
			this.txtValue = new System.Windows.Forms.TextBox();
			this.comboBoxCompareVariants = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// txtValue
			// 
			this.txtValue.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.txtValue.Location = new System.Drawing.Point(168, 10);
			this.txtValue.MaxLength = 255;
			this.txtValue.Name = "txtValue";
			this.txtValue.Size = new System.Drawing.Size(292, 21);
			this.txtValue.TabIndex = 1;
			this.txtValue.Text = "";
			this.txtValue.TextChanged += new System.EventHandler(this.txtValue_TextChanged);
			// 
			// comboBoxCompareVariants
			// 
			this.comboBoxCompareVariants.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxCompareVariants.Location = new System.Drawing.Point(10, 10);
			this.comboBoxCompareVariants.Name = "comboBoxCompareVariants";
			this.comboBoxCompareVariants.Size = new System.Drawing.Size(150, 21);
			this.comboBoxCompareVariants.TabIndex = 0;
			this.comboBoxCompareVariants.SelectedIndexChanged += new System.EventHandler(this.comboBoxCompareVariants_SelectedIndexChanged);
			// 
			// EditStringValue
			// 
			this.Controls.Add(this.comboBoxCompareVariants);
			this.Controls.Add(this.txtValue);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "EditStringValue";
			this.Size = new System.Drawing.Size(470, 40);
			this.ResumeLayout(false);

		}
		#endregion

		private void comboBoxCompareVariants_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(FilterChanged != null) FilterChanged(true);
		}

		private void txtValue_TextChanged(object sender, EventArgs e){
			if(FilterChanged != null) FilterChanged(true);
		}
		

		IStringFilter EditFilterItem;
		public IFilterItem FilterItem
		{
			get{
				if(EditFilterItem != null){
					int variantIndex = comboBoxCompareVariants.SelectedIndex;
					// Worked example with EndWith hidden: selecting the third item gives index 2,
					// which is at least 2, so it becomes 3, CompareStringVariants.Equal.
					if(!bVisibleCompareVariantEndWith && variantIndex >= (int)CompareStringVariants.EndWith) variantIndex++;
					EditFilterItem.CompareStringVariant = (CompareStringVariants)variantIndex;
					EditFilterItem.ValueToCompareWith = txtValue.Text;
				}
				return (IFilterItem)EditFilterItem;
			}
			set{
				// A non-IStringFilter value throws InvalidCastException; null leaves the controls
				// unchanged and makes the getter return null.
				EditFilterItem = (IStringFilter)value;
				if(EditFilterItem != null)	{
					int variantIndex = (int)EditFilterItem.CompareStringVariant;
					// Reverse of the getter's shift: Equal (3) becomes index 2. An EndWith value
					// (2) is not shifted and so selects the Equal item when EndWith is hidden.
					if(!bVisibleCompareVariantEndWith && variantIndex > (int)CompareStringVariants.EndWith) variantIndex--;
					comboBoxCompareVariants.SelectedIndex = variantIndex;
					txtValue.Text = EditFilterItem.ValueToCompareWith;
				}
			}
		}

		/// <summary>
		/// Fixed height this editor reports; its designer size is 40 pixels high.
		/// </summary>
		public int ControlHeight {
			get{ return 70;}
		}

		#region IValidateable Members


		/// <summary>
		/// Empty, so the string box gets no validation handler and ValidateControls reports
		/// nothing.
		/// </summary>
		public void InitializeValidation(System.EventHandler handler)
		{
		}

		public void ValidateControls(OBVEVO.Common.CS.ValidationContext context)
		{
		}

		#endregion
	}
}
