/*
 * Edits an IDateTimeFilter through a combo box of date comparison choices, two date text boxes
 * with picker buttons, and a "current" check box for each date. The FilterItem setter keeps the
 * given filter and copies its fields into the controls; the getter writes the controls back into
 * that same object and returns it. Edits to the comparison choice, date text or "current" boxes
 * raise FilterChanged(true). The second-date row is shown only for the interval choice, and
 * ValidateControls moves a failing date box to the front of the tab order.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using GARTARO.Filters.GUI;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core.Controls
{
	public class EditDateValue : System.Windows.Forms.UserControl, IFieldValueEditor, OBVEVO.Common.CS.IValidateable
	{
		private FilterItemSpec m_currFilterItemSpec;
		public FilterItemSpec FilterItemSpec {
			get{return m_currFilterItemSpec;}
			set{m_currFilterItemSpec = value;}
		}

		public event OnModify FilterChanged;

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.CheckBox checkBoxDate1Current;
		private System.Windows.Forms.CheckBox checkBoxDate2Current;
		private System.Windows.Forms.ComboBox comboBoxCompareVariants;
		
		public EditDateValue()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			comboBoxCompareVariants.Items.Clear();
			// Items are added in enum order, so a combo index equals the CompareDateVariants value
			// it stands for.
			foreach(var cdv in System.Enum.GetValues(typeof(CompareDateVariants))) {
				comboBoxCompareVariants.Items.Add(CompareVariant.GetName(cdv));
			}
			comboBoxCompareVariants.TabStop = false;
			comboBoxCompareVariants.SelectedItem = 0;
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
			this.pkrDate1 = new OBVEVO.Common.CS.UI.Controls.DatePickerWF();
			this.txtDate1 = new System.Windows.Forms.TextBox();
			this.pkrDate2 = new OBVEVO.Common.CS.UI.Controls.DatePickerWF();
			this.txtDate2 = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.checkBoxDate1Current = new System.Windows.Forms.CheckBox();
			this.checkBoxDate2Current = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// comboBoxCompareVariants
			// 
			this.comboBoxCompareVariants.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxCompareVariants.Location = new System.Drawing.Point(10, 10);
			this.comboBoxCompareVariants.Name = "comboBoxCompareVariants";
			this.comboBoxCompareVariants.Size = new System.Drawing.Size(226, 21);
			this.comboBoxCompareVariants.TabIndex = 1;
			this.comboBoxCompareVariants.SelectedIndexChanged += new System.EventHandler(this.comboBoxCompareVariants_TabIndexChanged);
			this.comboBoxCompareVariants.SelectedIndexChanged += new System.EventHandler(this.comboBoxCompareVariants_SelectedIndexChanged);
			// 
			// pkrDate1
			// 
			this.pkrDate1.Location = new System.Drawing.Point(344, 12);
			this.pkrDate1.Name = "pkrDate1";
			this.pkrDate1.Size = new System.Drawing.Size(16, 16);
			this.pkrDate1.TabIndex = 9;
			this.pkrDate1.TabStop = false;
			// 
			// txtDate1
			// 
			this.txtDate1.Location = new System.Drawing.Point(256, 10);
			this.txtDate1.MaxLength = 15;
			this.txtDate1.Name = "txtDate1";
			this.txtDate1.Size = new System.Drawing.Size(84, 21);
			this.txtDate1.TabIndex = 1;
			this.txtDate1.Text = "";
			this.txtDate1.TextChanged += new System.EventHandler(this.txtDate1_TextChanged);
			// 
			// pkrDate2
			// 
			this.pkrDate2.Location = new System.Drawing.Point(344, 38);
			this.pkrDate2.Name = "pkrDate2";
			this.pkrDate2.Size = new System.Drawing.Size(16, 16);
			this.pkrDate2.TabIndex = 11;
			this.pkrDate2.TabStop = false;
			// 
			// txtDate2
			// 
			this.txtDate2.Location = new System.Drawing.Point(256, 36);
			this.txtDate2.MaxLength = 15;
			this.txtDate2.Name = "txtDate2";
			this.txtDate2.Size = new System.Drawing.Size(84, 21);
			this.txtDate2.TabIndex = 2;
			this.txtDate2.Text = "";
			this.txtDate2.TextChanged += new System.EventHandler(this.txtDate2_TextChanged);
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label1.Location = new System.Drawing.Point(244, 12);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(16, 23);
			this.label1.TabIndex = 12;
			this.label1.Text = "с";
			// 
			// label2
			// 
			this.label2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label2.Location = new System.Drawing.Point(236, 38);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(28, 21);
			this.label2.TabIndex = 13;
			this.label2.Text = "по";
			// 
			// checkBoxDate1Current
			// 
			this.checkBoxDate1Current.Location = new System.Drawing.Point(368, 11);
			this.checkBoxDate1Current.Name = "checkBoxDate1Current";
			this.checkBoxDate1Current.Size = new System.Drawing.Size(80, 21);
			this.checkBoxDate1Current.TabIndex = 3;
			this.checkBoxDate1Current.Text = "текущая";
			this.checkBoxDate1Current.CheckedChanged += new System.EventHandler(this.checkBoxDate1Current_CheckedChanged);
			// 
			// checkBoxDate2Current
			// 
			this.checkBoxDate2Current.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.checkBoxDate2Current.Location = new System.Drawing.Point(368, 37);
			this.checkBoxDate2Current.Name = "checkBoxDate2Current";
			this.checkBoxDate2Current.Size = new System.Drawing.Size(80, 20);
			this.checkBoxDate2Current.TabIndex = 4;
			this.checkBoxDate2Current.Text = "текущая";
			this.checkBoxDate2Current.CheckedChanged += new System.EventHandler(this.checkBoxDate2Current_CheckedChanged);
			// 
			// EditDateValue
			// 
			this.Controls.Add(this.checkBoxDate2Current);
			this.Controls.Add(this.checkBoxDate1Current);
			this.Controls.Add(this.pkrDate2);
			this.Controls.Add(this.txtDate2);
			this.Controls.Add(this.pkrDate1);
			this.Controls.Add(this.txtDate1);
			this.Controls.Add(this.comboBoxCompareVariants);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.label2);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "EditDateValue";
			this.Size = new System.Drawing.Size(480, 68);
			this.ResumeLayout(false);

		}
		#endregion

		internal OBVEVO.Common.CS.UI.Controls.DatePickerWF pkrDate1;
		internal OBVEVO.Common.CS.UI.Controls.DatePickerWF pkrDate2;
		internal TextBox txtDate1;
		internal TextBox txtDate2;
		
		
		/// <summary>
		/// Despite its name this handler is wired to SelectedIndexChanged, so it is what raises
		/// FilterChanged when the comparison choice changes; the other SelectedIndexChanged handler
		/// only toggles visibility.
		/// </summary>
		private void comboBoxCompareVariants_TabIndexChanged(object sender, EventArgs e)
		{
			if(FilterChanged != null) FilterChanged(true);
		}
		private void comboBoxCompareVariants_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Index 3 is CompareDateVariants.Interval, the only choice that needs a second date,
			// so the second box, its picker, its "current" box and both labels appear only then.
			bool TwoDateVarianIsCurrentChecked = (comboBoxCompareVariants.SelectedIndex == 3);
			pkrDate2.Visible = TwoDateVarianIsCurrentChecked;
			txtDate2.Visible = TwoDateVarianIsCurrentChecked;
			label1.Visible = TwoDateVarianIsCurrentChecked;
			label2.Visible = TwoDateVarianIsCurrentChecked;
			checkBoxDate2Current.Visible = TwoDateVarianIsCurrentChecked;
			
		}

		#region IFieldValueEditor Members
		private void txtDate1_TextChanged(object sender, EventArgs e){
			if(FilterChanged != null) FilterChanged(true);
		}
		private void txtDate2_TextChanged(object sender, EventArgs e){
			if(FilterChanged != null) FilterChanged(true);
		}

		/// <summary>
		/// Filter supplied through the FilterItem setter; the getter mutates and returns this same
		/// object, so the caller's instance is updated in place.
		/// </summary>
		IDateTimeFilter EditFilterItem;
		public IFilterItem FilterItem
		{
			get{
				// With no filter set, the getter reads no controls and returns null.
				if(EditFilterItem != null){
					EditFilterItem.CompareDateVariant = (CompareDateVariants)comboBoxCompareVariants.SelectedIndex;
					// Both dates and both "current" flags are stored whatever the choice, even
					// when the second row is hidden.
					EditFilterItem.Date1 = OBVEVO.Common.CS.StringUtil.ParseDate(txtDate1.Text, true);
					EditFilterItem.Date2 = OBVEVO.Common.CS.StringUtil.ParseDate(txtDate2.Text, true);
					EditFilterItem.Date1IsCurrent = checkBoxDate1Current.Checked;
					EditFilterItem.Date2IsCurrent = checkBoxDate2Current.Checked;
				}
				return (IFilterItem)EditFilterItem;
			}
			set{
				// The cast throws InvalidCastException for an item that is not an IDateTimeFilter;
				// null is kept and leaves the controls unchanged.
				EditFilterItem = (IDateTimeFilter)value;
				if(EditFilterItem != null)	{
					// Setting SelectedIndex and the texts fires the change handlers, so loading a
					// filter also raises FilterChanged(true).
					comboBoxCompareVariants.SelectedIndex = (int)EditFilterItem.CompareDateVariant;
					// DateTime.MinValue stands for "no date" and is shown as an empty box.
					txtDate1.Text = (EditFilterItem.Date1 == DateTime.MinValue) ? "" : OBVEVO.Common.CS.StringUtil.FormatDate(EditFilterItem.Date1);
					txtDate2.Text = (EditFilterItem.Date2 == DateTime.MinValue) ? "" : OBVEVO.Common.CS.StringUtil.FormatDate(EditFilterItem.Date2);
					// Repeated here because assigning an unchanged SelectedIndex raises no
					// SelectedIndexChanged, so the handler's visibility update would not run.
					bool TwoDateVarianIsCurrentChecked = (EditFilterItem.CompareDateVariant == CompareDateVariants.Interval);
					txtDate2.Visible = TwoDateVarianIsCurrentChecked;
					pkrDate2.Visible = TwoDateVarianIsCurrentChecked;
					checkBoxDate2Current.Visible = TwoDateVarianIsCurrentChecked;
					// A change of CheckState runs CheckedChanged, which enables or disables the
					// matching text box.
					checkBoxDate1Current.CheckState = EditFilterItem.Date1IsCurrent ? CheckState.Checked : CheckState.Unchecked;
					checkBoxDate2Current.CheckState = EditFilterItem.Date2IsCurrent ? CheckState.Checked : CheckState.Unchecked;
				}
			}
		}
		/// <summary>
		/// Fixed height this editor reports; its designer size is 68 pixels high.
		/// </summary>
		public int ControlHeight {
			get{ return 90;}
		}

		#endregion
		#region IValidateable Members



		/// <summary>
		/// Hooks the caller's handler onto both date boxes so it runs on every keystroke.
		/// </summary>
		public void InitializeValidation(System.EventHandler handler)
		{
			txtDate1.TextChanged += handler;
			txtDate2.TextChanged += handler;
		}

		
		/// <summary>
		/// Both boxes are checked as required whatever the choice. Validated is read after the
		/// first date check: if txtDate1 fails it gets tab index 1; only if txtDate1 passed and
		/// txtDate2 fails does txtDate2 get index 1.
		/// </summary>
		public void ValidateControls(OBVEVO.Common.CS.ValidationContext context)
		{
			context.ValidateRequired(txtDate1);
			context.ValidateRequired(txtDate2);
			context.ValidateDate(txtDate1);
			bool date1Invalid = !context.Validated;
			if(date1Invalid) ChangeTabIndexTextBeginWorkWith(true);
			context.ValidateDate(txtDate2);
			if(!context.Validated && !date1Invalid) ChangeTabIndexTextBeginWorkWith(false);
		}
		
		/// <summary>
		/// true puts txtDate1 first (1) and txtDate2 second (2); false swaps them.
		/// </summary>
		private void ChangeTabIndexTextBeginWorkWith(bool begin){
			txtDate1.TabIndex = begin ? 1 : 2;
			txtDate2.TabIndex = begin ? 2 : 1;
		}

		/// <summary>
		/// A checked "current" box disables manual entry, but the typed text stays and is still
		/// parsed into Date1 by the getter.
		/// </summary>
		private void checkBoxDate1Current_CheckedChanged(object sender, EventArgs e)
		{
			txtDate1.Enabled = !checkBoxDate1Current.Checked;
			if(FilterChanged != null) FilterChanged(true);
		}

		private void checkBoxDate2Current_CheckedChanged(object sender, EventArgs e)
		{
			txtDate2.Enabled = !checkBoxDate2Current.Checked;
			if(FilterChanged != null) FilterChanged(true);
		}

		#endregion
	}
}
