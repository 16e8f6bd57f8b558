/*
 * A fixed-size dialog that edits one value belonging to a grid row. The full constructor stores
 * the ids, the row index and the starting value, and appends the row's c_2 cell to the title. On
 * Load, InitializeValue picks text mode or date mode depending on whether the trimmed value is a
 * valid long date. It sets ResultValue to a key derived from cells c_1 and c_3, lays out the
 * controls and sets the height. OK copies the text into contractorFullName and closes, while
 * Cancel only closes; in date mode every edit revalidates the text and enables or disables OK.
 */
using AmaCore;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.Grid.Collections;
namespace Reports
{
	[ComVisible(true)]
	public class ValueForm : Form
	{
		private IContainer components;
		[AccessedThroughProperty("OkButton")]
		private Button _OkButton;
		[AccessedThroughProperty("CancelButton")]
		private Button _CancelButton;
		[AccessedThroughProperty("ValueTextBox")]
		private TextBox _ValueTextBox;
		[AccessedThroughProperty("MainPanel")]
		private Panel _MainPanel;
		[AccessedThroughProperty("ValidationTip")]
		private ToolTip _ValidationTip;
		[AccessedThroughProperty("DatePicker")]
		private DatePickerControl _DatePicker;
		/// <summary>
		/// Index into grd.DataRows, read by the constructor and both _ChangeValue helpers. It must
		/// point at an existing row before the constructor runs.
		/// </summary>
		protected int RowIndex;
		protected string valueInternal;
		protected GridControl grd;
		protected ReportBase contractor;
		protected ArrayList lastContractorList;
		protected Guid ItemId;
		protected Guid ParentId;
		protected Guid OwnerId;
		protected Guid ExcludeParticipantAgentId;
		/// <summary>
		/// Set only by InitializeValue, to "client_person_inn" or "client_org_inn".
		/// </summary>
		public string ResultValue;
		/// <summary>
		/// Assigned only by the OK click handler, so it stays unset when the dialog is cancelled.
		/// </summary>
		public string contractorFullName;
		/// <summary>
		/// A single '.' separator, so Split(...)[0] takes the text before the first dot; for
		/// example "ИНН.12" gives "ИНН".
		/// </summary>
		protected char[] separators;
		public bool SuppressMessages;
		private SelectionState opInternal;
		protected static ILog Log = LogManager.GetLogger(typeof(SelectionDialog));
		public ValueForm()
		{
			base.Load += new EventHandler(this.ValueForm_Load);
			this.lastContractorList = new ArrayList();
			this.separators = new char[]
			{
				'.'
			};
			this.SuppressMessages = false;
			this.InitializeComponent();
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}
		/// <summary>
		/// The setter moves the Click handler from the old button to the new one, so the assignment
		/// in InitializeComponent is what wires OK to its handler.
		/// </summary>
		internal virtual Button OkButton
		{
			get
			{
				return this._OkButton;
			}
			set
			{
				EventHandler handler = new EventHandler(this.cb_type_persons_SelectedIndexChanged);
				Button button = this._OkButton;
				if (button != null)
				{
					button.Click -= handler;
				}
				this._OkButton = value;
				button = this._OkButton;
				if (button != null)
				{
					button.Click += handler;
				}
			}
		}
		/// <summary>
		/// This property hides Form.CancelButton, so InitializeComponent assigns base.CancelButton
		/// separately for Esc to trigger the button.
		/// </summary>
		internal new virtual Button CancelButton
		{
			get
			{
				return this._CancelButton;
			}
			set
			{
				EventHandler handler = new EventHandler(this.dial_add_people_btn_can_Click);
				Button button = this._CancelButton;
				if (button != null)
				{
					button.Click -= handler;
				}
				this._CancelButton = value;
				button = this._CancelButton;
				if (button != null)
				{
					button.Click += handler;
				}
			}
		}
		/// <summary>
		/// As with OkButton, the setter rebinds TextChanged to txtValue_TextChanged.
		/// </summary>
		internal virtual TextBox ValueTextBox
		{
			get
			{
				return this._ValueTextBox;
			}
			set
			{
				EventHandler handler = new EventHandler(this.txtValue_TextChanged);
				TextBox textBox = this._ValueTextBox;
				if (textBox != null)
				{
					textBox.TextChanged -= handler;
				}
				this._ValueTextBox = value;
				textBox = this._ValueTextBox;
				if (textBox != null)
				{
					textBox.TextChanged += handler;
				}
			}
		}
		internal virtual Panel MainPanel
		{
			get
			{
				return this._MainPanel;
			}
			set
			{
				this._MainPanel = value;
			}
		}
		internal virtual ToolTip ValidationTip
		{
			get
			{
				return this._ValidationTip;
			}
			set
			{
				this._ValidationTip = value;
			}
		}
		internal virtual DatePickerControl DatePicker
		{
			get
			{
				return this._DatePicker;
			}
			set
			{
				this._DatePicker = value;
			}
		}
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new Container();
			this.ValueTextBox = new TextBox();
			this.OkButton = new Button();
			this.CancelButton = new Button();
			this.DatePicker = new DatePickerControl();
			this.MainPanel = new Panel();
			this.ValidationTip = new ToolTip(this.components);
			this.MainPanel.SuspendLayout();
			this.SuspendLayout();
			this.ValueTextBox.Location = new Point(14, 8);
			this.ValueTextBox.Name = "txtValue";
			this.ValueTextBox.Size = new Size(388, 21);
			this.ValueTextBox.TabIndex = 0;
			this.OkButton.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.OkButton.DialogResult = DialogResult.OK;
			this.OkButton.FlatStyle = FlatStyle.System;
			this.OkButton.Location = new Point(405, 7);
			this.OkButton.Name = "btnOk";
			this.OkButton.Size = new Size(96, 24);
			this.OkButton.TabIndex = 1;
			this.OkButton.Text = "ОК";
			this.CancelButton.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.CancelButton.DialogResult = DialogResult.Cancel;
			this.CancelButton.FlatStyle = FlatStyle.System;
			this.CancelButton.Location = new Point(405, 35);
			this.CancelButton.Name = "btnCancel";
			this.CancelButton.Size = new Size(96, 24);
			this.CancelButton.TabIndex = 2;
			this.CancelButton.Text = "Отмена";
			this.DatePicker.DateFormat = CommonHelpers.DateMode.Short;
			this.DatePicker.Location = new Point(250, 8);
			this.DatePicker.Name = "dtPicker";
			this.DatePicker.Size = new Size(16, 16);
			this.DatePicker.TabIndex = 26;
			this.DatePicker.Visible = false;
			this.MainPanel.Controls.Add(this.DatePicker);
			this.MainPanel.Controls.Add(this.CancelButton);
			this.MainPanel.Controls.Add(this.ValueTextBox);
			this.MainPanel.Controls.Add(this.OkButton);
			this.MainPanel.Dock = DockStyle.Fill;
			this.MainPanel.Location = new Point(0, 0);
			this.MainPanel.Name = "Panel1";
			this.MainPanel.Size = new Size(509, 216);
			this.MainPanel.TabIndex = 27;
			this.AcceptButton = this.OkButton;
			this.AutoScaleBaseSize = new Size(5, 14);
			base.CancelButton = this.CancelButton;
			this.ClientSize = new Size(509, 216);
			this.Controls.Add(this.MainPanel);
			this.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DialogAddPeople";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Данные";
			this.MainPanel.ResumeLayout(false);
			this.MainPanel.PerformLayout();
			this.ResumeLayout(false);
		}
		/// <summary>
		/// this() runs first so the controls exist. Reading the row for the title then throws if
		/// grd is null or RowIndex is out of range.
		/// </summary>
		public ValueForm(SelectionState opInternal, ReportBase contractor, Guid itemId, Guid parentId, Guid ownerId, Guid excludeParticipantAgentId, int rnum, string value, GridControl grd) : this()
		{
			this.ItemId = itemId;
			this.ParentId = parentId;
			this.OwnerId = ownerId;
			this.ExcludeParticipantAgentId = excludeParticipantAgentId;
			this.opInternal = opInternal;
			this.contractor = contractor;
			this.RowIndex = rnum;
			this.valueInternal = value;
			this.grd = grd;
			this.Text = Conversions.ToString(Operators.AddObject(this.Text, Operators.ConcatenateObject(" контрагента ", ((CellRow)((ReadOnlyDataRowList)this.grd.DataRows)[this.RowIndex]).Cells["c_2"].Value)));
		}
		private string _ChangeValue()
		{
			return Conversions.ToString(((CellRow)((ReadOnlyDataRowList)this.grd.DataRows)[this.RowIndex]).Cells["c_1"].Value).ToUpper();
		}
		private string _ChangeValue2()
		{
			return Conversions.ToString(((CellRow)((ReadOnlyDataRowList)this.grd.DataRows)[this.RowIndex]).Cells["c_3"].Value).ToUpper();
		}
		private void ValueForm_Load(object sender, EventArgs e)
		{
			this.InitializeValue();
		}
		private void InitializeValue()
		{
			// Text mode is used when the trimmed value is not a valid long date.
			if (!CommonHelpers.IsValidDate(this.valueInternal.Trim(), CommonHelpers.DateMode.Long))
			{
				// Both cells are upper-cased, so these string comparisons ignore case. c_1 must
				// equal "ФИЗ. ЛИЦО" and c_3 must start with "ИНН" before a dot or equal "ИНН ФЛ"
				// exactly.
				if (Operators.CompareString(this._ChangeValue(), "ФИЗ. ЛИЦО", false) == 0 && (Operators.CompareString(this._ChangeValue2().Split(this.separators)[0], "ИНН", false) == 0 || Operators.CompareString(this._ChangeValue2(), "ИНН ФЛ", false) == 0))
				{
					this.ResultValue = "client_person_inn";
				}
				else if (Operators.CompareString(this._ChangeValue(), "ФИЗ. ЛИЦО", false) == 0 && (Operators.CompareString(this._ChangeValue2().Split(this.separators)[0], "ОГРН", false) == 0 || Operators.CompareString(this._ChangeValue2().Split(this.separators)[0], "ОГРНИП", false) == 0 || Operators.CompareString(this._ChangeValue2().Split(this.separators)[0], "ОГРН ИП", false) == 0 || Operators.CompareString(this._ChangeValue2().Split(this.separators)[0], "ЕГРЮЛ", false) == 0))
				{
					this.ResultValue = "client_org_inn";
				}
				else
				{
					// Any other combination falls back to the person key with the date picker
					// hidden.
					this.DatePicker.Visible = false;
					this.ResultValue = "client_person_inn";
				}
				// The untrimmed original value is shown in text mode.
				this.ValueTextBox.Text = this.valueInternal;
			}
			else
			{
				// In date mode the text box shrinks to 234 and the picker sits 2 px to its right:
				// 14 + 2 + 234 = 250. The form also becomes 136 px narrower.
				this.DatePicker.Visible = true;
				this.DatePicker.DateFormat = CommonHelpers.DateMode.Short;
				this.ValueTextBox.Width = 234;
				checked
				{
					this.Width -= 136;
					this.valueInternal = this.valueInternal.Trim();
					this.ResultValue = "client_org_inn";
					this.DatePicker.Location = new Point(this.ValueTextBox.Location.X + 2 + this.ValueTextBox.Width, this.ValueTextBox.Location.Y);
					this.ValueTextBox.Text = CommonHelpers.NormalizeDateString(this.valueInternal);
				}
			}
			checked
			{
				// With the designer values this gives 24 + 7 + 24 + 35 + 10 = 100. The checked
				// block makes an overflow throw instead of wrapping.
				this.Height = this.OkButton.Height + this.OkButton.Location.Y + this.CancelButton.Height + this.CancelButton.Location.Y + 10;
				this.ValueTextBox.Select();
			}
		}
		private void cb_type_persons_SelectedIndexChanged(object sender, EventArgs e)
		{
			this.contractorFullName = this.ValueTextBox.Text;
			base.Close();
		}
		private void dial_add_people_btn_can_Click(object sender, EventArgs e)
		{
			base.Close();
		}
		private void txtValue_TextChanged(object sender, EventArgs e)
		{
			// Validation runs only in date mode, so in text mode OK stays enabled whatever is
			// typed.
			if (this.DatePicker.Visible)
			{
				this.OkButton.Enabled = this.ValidateControls();
			}
		}
		private bool ValidateControls()
		{
			// The validator reports through ValidationTip. OK is enabled only when IsEmpty()
			// returns true after the date check.
			FormValidation.ControlValidator validator = new FormValidation.ControlValidator(this.ValidationTip);
			validator.ValidateDateText(this.ValueTextBox, false);
			return validator.IsEmpty();
		}
	}
}
