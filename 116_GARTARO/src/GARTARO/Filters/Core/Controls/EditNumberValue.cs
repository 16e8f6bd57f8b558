/*
 * Edits a numeric filter: a combo box of number comparison choices and two value boxes, the second
 * shown only for the interval choice. Unlike the date and string editors it keeps no filter
 * object: the FilterItem getter builds a new NumberFieldFilter from FilterItemSpec on every read,
 * parsing the boxes according to the spec's subformat, and the setter only copies values into the
 * controls. FilterItemSpec must therefore be set before FilterItem is read or written, and it must
 * be an NFISpec. Validation checks both boxes with the rule that matches the subformat.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using GARTARO.Filters.GUI;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core.Controls
{
	public class EditNumberValue : System.Windows.Forms.UserControl, IFieldValueEditor, OBVEVO.Common.CS.IValidateable
	{
		public event OnModify FilterChanged;

		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.TextBox txtValue;
		internal System.Windows.Forms.TextBox txtValue2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ComboBox comboBoxCompareVariants;
		
		public EditNumberValue()
		{
			InitializeComponent();
			// Items go in enum order, so a combo index casts directly to CompareNumberVariants.
			foreach(var cdv in System.Enum.GetValues(typeof(CompareNumberVariants))) {
				comboBoxCompareVariants.Items.Add(CompareVariant.GetName(cdv));
			}
			comboBoxCompareVariants.TabStop = false;
			// The handler is already attached, so this hides the second box and labels;
			// FilterChanged has no subscribers yet, so nothing is raised.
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
			this.comboBoxCompareVariants = new System.Windows.Forms.ComboBox();
			this.txtValue = new System.Windows.Forms.TextBox();
			this.txtValue2 = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// comboBoxCompareVariants
			// 
			this.comboBoxCompareVariants.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxCompareVariants.Location = new System.Drawing.Point(10, 10);
			this.comboBoxCompareVariants.Name = "comboBoxCompareVariants";
			this.comboBoxCompareVariants.Size = new System.Drawing.Size(190, 21);
			this.comboBoxCompareVariants.TabIndex = 1;
			this.comboBoxCompareVariants.SelectedIndexChanged += new System.EventHandler(this.comboBoxCompareVariants_SelectedIndexChanged);
			// 
			// txtValue
			// 
			this.txtValue.Location = new System.Drawing.Point(220, 10);
			this.txtValue.MaxLength = 30;
			this.txtValue.Name = "txtValue";
			this.txtValue.Size = new System.Drawing.Size(90, 21);
			this.txtValue.TabIndex = 2;
			this.txtValue.Text = "";
			this.txtValue.TextChanged += new System.EventHandler(this.txtValue_TextChanged);
			// 
			// txtValue2
			// 
			this.txtValue2.Location = new System.Drawing.Point(340, 10);
			this.txtValue2.MaxLength = 30;
			this.txtValue2.Name = "txtValue2";
			this.txtValue2.Size = new System.Drawing.Size(90, 21);
			this.txtValue2.TabIndex = 3;
			this.txtValue2.Text = "";
			this.txtValue2.TextChanged += new System.EventHandler(this.txtValue2_TextChanged);
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label1.Location = new System.Drawing.Point(204, 9);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(20, 21);
			this.label1.TabIndex = 0;
			this.label1.Text = "с";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// label2
			// 
			this.label2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label2.Location = new System.Drawing.Point(320, 9);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(20, 21);
			this.label2.TabIndex = 10;
			this.label2.Text = "по";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// EditNumberValue
			// 
			this.Controls.Add(this.txtValue2);
			this.Controls.Add(this.txtValue);
			this.Controls.Add(this.comboBoxCompareVariants);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.label2);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "EditNumberValue";
			this.Size = new System.Drawing.Size(470, 40);
			this.ResumeLayout(false);

		}
		#endregion

		private void comboBoxCompareVariants_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Index 5 is CompareNumberVariants.Interval.
			bool interval_value_selected = (comboBoxCompareVariants.SelectedIndex == 5);
			txtValue2.Visible = interval_value_selected; 
			label1.Visible = interval_value_selected;
			label2.Visible = interval_value_selected;
			if(FilterChanged != null) FilterChanged(true);
		}
		private void txtValue_TextChanged(object sender, System.EventArgs e)
		{
			if(FilterChanged != null) FilterChanged(true);
		}
		private void txtValue2_TextChanged(object sender, System.EventArgs e)
		{
			if(FilterChanged != null) FilterChanged(true);
		}

		/// <summary>
		/// Casts the current spec; a null spec throws NullReferenceException and a spec of another
		/// type throws InvalidCastException.
		/// </summary>
		private NFISpec.NFISubFormat SubFormat() {
			return ((NFISpec)m_FilterItemSpec).SubFormat;
		}
		#region IFieldValueEditor Members

		public IFilterItem FilterItem
		{
			get{
				// A fresh filter on every read, so callers never share an instance with this
				// editor.
				NumberFieldFilter nff = new NumberFieldFilter((NFISpec)m_FilterItemSpec, true);
				nff.CompareNumberVariant = (CompareNumberVariants)comboBoxCompareVariants.SelectedIndex;
				// A subformat not listed below leaves both compare values as the new filter set
				// them.
				switch(SubFormat()){
					case NFISpec.NFISubFormat.Integer : 
						nff.ValueToCompareWith = OBVEVO.Common.CS.StringUtil.ParseInt(txtValue.Text);	
						nff.Value2ToCompareWith = OBVEVO.Common.CS.StringUtil.ParseInt(txtValue2.Text.Trim());	
						break;
					case NFISpec.NFISubFormat.Decimal : 
						// decimal.Parse uses the current culture and throws FormatException on
						// empty or non-numeric text in either box.
						nff.ValueToCompareWith = decimal.Parse(txtValue.Text);
						nff.Value2ToCompareWith = decimal.Parse(txtValue2.Text.Trim());	
						break;
					case NFISpec.NFISubFormat.Currency : 
						nff.ValueToCompareWith = OBVEVO.Common.CS.StringUtil.ParseCurrency(txtValue.Text);	
						nff.Value2ToCompareWith = OBVEVO.Common.CS.StringUtil.ParseCurrency(txtValue2.Text.Trim());	
						break;
				}
				
				return nff;
			}
			set{
				// A null value loads the defaults of a new filter built from the current spec.
				NumberFieldFilter nff = (value != null) ? (NumberFieldFilter)value : new NumberFieldFilter((NFISpec)m_FilterItemSpec, true);
				// Runs the selection handler when the index changes, which toggles the second box
				// and raises FilterChanged.
				comboBoxCompareVariants.SelectedIndex = (int)nff.CompareNumberVariant;
				switch(SubFormat()){
					case NFISpec.NFISubFormat.Integer : 
						// Integer and Decimal show plain ToString text, while Currency goes
						// through FormatCurrency so that ParseCurrency can read it back.
						txtValue.Text = nff.ValueToCompareWith.ToString();
						txtValue2.Text = nff.Value2ToCompareWith.ToString();
						break;
					case NFISpec.NFISubFormat.Decimal : 
						txtValue.Text = nff.ValueToCompareWith.ToString();
						txtValue2.Text = nff.Value2ToCompareWith.ToString();
						break;
					case NFISpec.NFISubFormat.Currency : 
						txtValue.Text = OBVEVO.Common.CS.StringUtil.FormatCurrency(nff.ValueToCompareWith);
						txtValue2.Text = OBVEVO.Common.CS.StringUtil.FormatCurrency(nff.Value2ToCompareWith);
						break;
				}
				value = nff;
			}
		}
		/// <summary>
		/// Must be assigned, with an NFISpec, before FilterItem or ValidateControls is used, since
		/// SubFormat reads it.
		/// </summary>
		FilterItemSpec m_FilterItemSpec;
		public FilterItemSpec FilterItemSpec {
			get{return m_FilterItemSpec;}
			set{m_FilterItemSpec = value;}
		}
		public int ControlHeight {
			get{ return 70;}
		}
		
		#endregion
		#region IValidateable Members

		public void InitializeValidation(System.EventHandler handler)
		{
			txtValue.TextChanged += handler;
			txtValue2.TextChanged += handler;
		}

		/// <summary>
		/// Both boxes are always required. Within each subformat, a failing first box gets tab
		/// index 1; if only the second box fails, it gets index 1 instead.
		/// </summary>
		public void ValidateControls(OBVEVO.Common.CS.ValidationContext context)
		{
			context.ValidateRequired(txtValue);
			context.ValidateRequired(txtValue2);
			bool firstInvalid;
			switch(SubFormat()){
				case NFISpec.NFISubFormat.Integer : 
					context.ValidateInteger(txtValue);
					firstInvalid = !context.Validated;
					if(firstInvalid) ChangeTabIndexTextBeginWorkWith(true);
					context.ValidateInteger(txtValue2);
					if(!context.Validated && !firstInvalid) ChangeTabIndexTextBeginWorkWith(false);
					break;
				case NFISpec.NFISubFormat.Decimal : 
					context.ValidateDecimal(txtValue);
					firstInvalid = !context.Validated;
					if(firstInvalid) ChangeTabIndexTextBeginWorkWith(true);
					context.ValidateDecimal(txtValue2);
					if(!context.Validated && !firstInvalid) ChangeTabIndexTextBeginWorkWith(false);
					break;
				case NFISpec.NFISubFormat.Currency : 
					context.ValidateCurrency(txtValue);
					firstInvalid = !context.Validated;
					if(firstInvalid) ChangeTabIndexTextBeginWorkWith(true);
					context.ValidateCurrency(txtValue2);
					if(!context.Validated && !firstInvalid) ChangeTabIndexTextBeginWorkWith(false);
					break;
			}
		}
		
		/// <summary>
		/// true orders txtValue then txtValue2; false reverses them.
		/// </summary>
		private void ChangeTabIndexTextBeginWorkWith(bool begin){
			txtValue.TabIndex = begin ? 1 : 2;
			txtValue2.TabIndex = begin ? 2 : 1;
		}

		#endregion
	}
}
