/*
 * Edits one true/false filter value with a pair of radio buttons, "Да" and "Нет". The
 * FilterItemSpec property must be set first, because the spec stored in boolfs is the factory for
 * the BooleanFieldFilter that FilterItem returns or falls back to. Changing either button raises
 * FilterChanged(true).
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using OBVEVO.Common.CS;

namespace GARTARO.Filters.Core.Controls
{
	/// <summary>
	/// Редактор логического значения фильтра.
	/// </summary>
	public class EditBooleanValue : UserControl, IFieldValueEditor, IValidateable
	{
		/// <summary>
		/// The FilterItem getter always calls CreateField on this, and its setter does too when
		/// given null, so it must be assigned before either is used.
		/// </summary>
		private FilterItemSpec boolfs;
		internal RadioButton _No;
		internal RadioButton _Yes;
		private OnModify _FilterChanged;
		/// <summary>
		/// Возникает при изменении фильтра
		/// </summary>
		public event OnModify FilterChanged
		{
			add
			{
				_FilterChanged += value;
			}
			remove
			{
				_FilterChanged -= value;
			}
		}

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		#region constructor
		public EditBooleanValue()
		{
			InitializeComponent();
		}
		#endregion
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this._Yes = new System.Windows.Forms.RadioButton();
			this._No = new System.Windows.Forms.RadioButton();
			this.SuspendLayout();
			// 
			// _Yes
			// 
			this._Yes.Checked = true;
			this._Yes.Dock = System.Windows.Forms.DockStyle.Top;
			this._Yes.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this._Yes.Location = new System.Drawing.Point(0, 0);
			this._Yes.Name = "rbtYes";
			this._Yes.Size = new System.Drawing.Size(376, 24);
			this._Yes.TabIndex = 0;
			this._Yes.TabStop = true;
			this._Yes.Text = "Да";
			this._Yes.CheckedChanged += new System.EventHandler(_Yes_CheckedChanged);
			// 
			// _No
			// 
			this._No.Dock = System.Windows.Forms.DockStyle.Top;
			this._No.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this._No.Location = new System.Drawing.Point(0, 24);
			this._No.Name = "rbtNo";
			this._No.Size = new System.Drawing.Size(376, 24);
			this._No.TabIndex = 1;
			this._No.Text = "Нет";
			this._No.CheckedChanged += new System.EventHandler(_No_CheckedChanged);
			// 
			// EditBooleanValue
			// 
			this.Controls.Add(this._No);
			this.Controls.Add(this._Yes);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "EditBooleanValue";
			this.Size = new System.Drawing.Size(376, 88);
			this.ResumeLayout(false);
		}

		#endregion

		/// <summary>
		/// A switch between the buttons changes Checked on both of them, so one click raises
		/// FilterChanged twice: once from this handler and once from _No_CheckedChanged.
		/// </summary>
		private void _Yes_CheckedChanged(object sender, EventArgs e)
		{
			if (_FilterChanged != null) _FilterChanged(true);
		}

		private void _No_CheckedChanged(object sender, EventArgs e)
		{
			if (_FilterChanged != null) _FilterChanged(true);
		}

		/// <summary>
		/// ориентированная логическая фильтрация. Автоматическое принятие ValueToCompareWith
		/// из контрола.
		/// </summary>
		public IFilterItem FilterItem
		{
			get
			{
				// Each read builds a new filter, and only _Yes.Checked feeds it: with "Нет"
				// selected, ValueToCompareWith is false.
				BooleanFieldFilter o = (BooleanFieldFilter) boolfs.CreateField();
				o.ValueToCompareWith = _Yes.Checked;
				return o;
			}
			set
			{
				BooleanFieldFilter o =
					(value != null) ? (BooleanFieldFilter) value : (BooleanFieldFilter) boolfs.CreateField();
				_Yes.Checked = o.ValueToCompareWith;
				_No.Checked = !_Yes.Checked;
				value = o;
			}
		}

		/// <summary>
		/// спецификация.
		/// </summary>
		public FilterItemSpec FilterItemSpec
		{
			get
			{
				return boolfs;
			}
			set
			{
				boolfs = value;
			}
		}
		/// <summary>
		/// высота
		/// </summary>
		public int ControlHeight
		{
			get
			{
				return 75;
			}
		}

		public void InitializeValidation(EventHandler handler)
		{
		}

		public void ValidateControls(ValidationContext context)
		{
		}
	}
}
