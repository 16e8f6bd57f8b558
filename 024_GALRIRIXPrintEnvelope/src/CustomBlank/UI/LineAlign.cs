/*
 * Edits one text line location as a row: an active checkbox labelled with the row number, plus X,
 * Y and length boxes. The constructor fills the row from the location and subscribes to its
 * OnChange; Dispose removes that subscription. ValueChanged writes each box straight into the
 * location, and Enter and Leave commit it again in a new History revision. For a
 * PostIndexSpecification the row is forced active, its checkbox is hidden and the length box stays
 * disabled.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	/// <summary>
	/// Summary description for LineAlign.
	/// </summary>
	public class LineAlign : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.CheckBox cbActive;
		private System.Windows.Forms.NumericUpDown numY;
		private System.Windows.Forms.NumericUpDown numX;
		private System.Windows.Forms.NumericUpDown numZ;
		private System.ComponentModel.IContainer components;

		IFieldSpecification _Field;
		ITextLineLocation _Location;

		public LineAlign(int num, IFieldSpecification field, ITextLineLocation location)
		{
			InitializeComponent();
			_Field = field;
			_Location = location;

			// Setting Checked here fires cbActive_CheckedChanged, which writes Enabled = true into
			// the location before FillData runs. FillData then reads true back, so post index
			// lines are always enabled.
			if (_Field is PostIndexSpecification)
			{
				cbActive.Checked = true;
				cbActive.Visible = false;
			}
			// The label is the number FieldLines passes in, for example -2, -1, 1, 2.
			cbActive.Text = num.ToString();
			FillData();
			// Subscribed after the first fill, so the initial load does not react to its own
			// writes through OnChange.
			_Location.OnChange += new EventHandler(_Location_OnChange);
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// A new delegate for the same method and target compares equal, so this removes
				// the handler added in the constructor.
				_Location.OnChange -= new EventHandler(_Location_OnChange);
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
			this.cbActive = new System.Windows.Forms.CheckBox();
			this.numY = new System.Windows.Forms.NumericUpDown();
			this.numX = new System.Windows.Forms.NumericUpDown();
			this.numZ = new System.Windows.Forms.NumericUpDown();
			((System.ComponentModel.ISupportInitialize)(this.numY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numX)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numZ)).BeginInit();
			this.SuspendLayout();
			// 
			// cbActive
			// 
			this.cbActive.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cbActive.Location = new System.Drawing.Point(0, 0);
			this.cbActive.Name = "cbActive";
			this.cbActive.Size = new System.Drawing.Size(32, 20);
			this.cbActive.TabIndex = 0;
			this.cbActive.Text = "9";
			this.cbActive.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.cbActive.CheckedChanged += new System.EventHandler(this.cbActive_CheckedChanged);
			// 
			// numY
			// 
			this.numY.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.numY.DecimalPlaces = 2;
			this.numY.Enabled = false;
			this.numY.Increment = new System.Decimal(new int[] {
																   5,
																   0,
																   0,
																   65536});
			this.numY.Location = new System.Drawing.Point(107, 0);
			this.numY.Maximum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 131072});
			this.numY.Minimum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 -2147352576});
			this.numY.Name = "numY";
			this.numY.Size = new System.Drawing.Size(56, 20);
			this.numY.TabIndex = 2;
			this.numY.Value = new System.Decimal(new int[] {
															   99999,
															   0,
															   0,
															   131072});
			this.numY.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numY_KeyDown);
			this.numY.ValueChanged += new System.EventHandler(this.numY_ValueChanged);
			this.numY.Leave += new System.EventHandler(this.numY_Leave);
			// 
			// numX
			// 
			this.numX.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.numX.DecimalPlaces = 2;
			this.numX.Enabled = false;
			this.numX.Increment = new System.Decimal(new int[] {
																   5,
																   0,
																   0,
																   65536});
			this.numX.Location = new System.Drawing.Point(40, 0);
			this.numX.Maximum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 131072});
			this.numX.Minimum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 -2147352576});
			this.numX.Name = "numX";
			this.numX.Size = new System.Drawing.Size(56, 20);
			this.numX.TabIndex = 1;
			this.numX.Value = new System.Decimal(new int[] {
															   99999,
															   0,
															   0,
															   131072});
			this.numX.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numX_KeyDown);
			this.numX.ValueChanged += new System.EventHandler(this.numX_ValueChanged);
			this.numX.Leave += new System.EventHandler(this.numX_Leave);
			// 
			// numZ
			// 
			this.numZ.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.numZ.DecimalPlaces = 2;
			this.numZ.Enabled = false;
			this.numZ.Increment = new System.Decimal(new int[] {
																   5,
																   0,
																   0,
																   65536});
			this.numZ.Location = new System.Drawing.Point(174, 0);
			this.numZ.Maximum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 131072});
			this.numZ.Minimum = new System.Decimal(new int[] {
																 2,
																 0,
																 0,
																 0});
			this.numZ.Name = "numZ";
			this.numZ.Size = new System.Drawing.Size(56, 20);
			this.numZ.TabIndex = 3;
			this.numZ.Value = new System.Decimal(new int[] {
															   99999,
															   0,
															   0,
															   131072});
			this.numZ.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numZ_KeyDown);
			this.numZ.ValueChanged += new System.EventHandler(this.numZ_ValueChanged);
			this.numZ.Leave += new System.EventHandler(this.numZ_Leave);
			// 
			// LineAlign
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.numZ,
																		  this.numX,
																		  this.numY,
																		  this.cbActive});
			this.Name = "LineAlign";
			this.Size = new System.Drawing.Size(230, 20);
			((System.ComponentModel.ISupportInitialize)(this.numY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numX)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numZ)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Clamps into the box's own Minimum..Maximum, because the NumericUpDown Value setter
		/// throws outside that range. For example, a length of 1 shows as 2, numZ's minimum.
		/// </summary>
		private void SetNumericUpDownValue(NumericUpDown numCtrl, decimal nvalue)
		{
			numCtrl.Value = (nvalue > numCtrl.Maximum) ? numCtrl.Maximum : ((nvalue < numCtrl.Minimum) ? numCtrl.Minimum : nvalue);
		}

		private void FillData()
		{
			// Each assignment fires the box's ValueChanged, which writes the clamped value back
			// into the location without a new revision unless that box has focus.
			SetNumericUpDownValue(numX, (decimal)_Location.X);
			SetNumericUpDownValue(numY, (decimal)_Location.Y);
			SetNumericUpDownValue(numZ, (decimal)_Location.Length);
			// Changing Checked runs cbActive_CheckedChanged, which enables or disables the three
			// boxes to match.
			cbActive.Checked = _Location.Enabled;
		}

		private void cbActive_CheckedChanged(object sender, System.EventArgs e)
		{
			// Writes the checkbox state to the location, then mirrors it onto the boxes. Length
			// stays disabled for a post index field.
			_Location.Enabled = cbActive.Checked;
			numX.Enabled = _Location.Enabled;
			numY.Enabled = _Location.Enabled;
			numZ.Enabled = _Location.Enabled && (!(_Field is PostIndexSpecification));
		}

		private void _Location_OnChange(object sender, EventArgs e)
		{
			FillData();
		}

		private void numX_ValueChanged(object sender, System.EventArgs e)
		{
			// Only a change made while the box has focus opens a revision. Programmatic changes
			// from FillData write through without one.
			if (numX.Focused)
			{
				History.Instance.BeginRevision();
			}
			_Location.X = (float)numX.Value;
		}

		private void numY_ValueChanged(object sender, System.EventArgs e)
		{
			if (numY.Focused)
			{
				History.Instance.BeginRevision();
			}
			_Location.Y = (float)numY.Value;
		}

		private void numZ_ValueChanged(object sender, System.EventArgs e)
		{
			if (numZ.Focused)
			{
				History.Instance.BeginRevision();
			}
			_Location.Length = (float)numZ.Value;
		}

		/// <summary>
		/// Enter commits the current value as its own revision.
		/// </summary>
		private void numX_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				History.Instance.BeginRevision();
				_Location.X = (float)numX.Value;
			}
		}

		private void numY_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				History.Instance.BeginRevision();
				_Location.Y = (float)numY.Value;
			}
		}

		private void numZ_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				History.Instance.BeginRevision();
				_Location.Length = (float)numZ.Value;
			}
		}

		/// <summary>
		/// Treats a negative GetKeyState result for both Ctrl and Z as the undo chord.
		/// </summary>
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress (e);
			if ((CommonUtils.GetKeyState((int)Keys.ControlKey) < 0)
				&& CommonUtils.GetKeyState((int)Keys.Z) < 0)
			{
				History.Instance.Rollback();
			}
		}

		/// <summary>
		/// Leaving the box always commits the value in a fresh revision, even if it is unchanged.
		/// </summary>
		private void numX_Leave(object sender, System.EventArgs e)
		{
			History.Instance.BeginRevision();
			_Location.X = (float)numX.Value;
		}

		private void numY_Leave(object sender, System.EventArgs e)
		{
			History.Instance.BeginRevision();
			_Location.Y = (float)numY.Value;
		}

		private void numZ_Leave(object sender, System.EventArgs e)
		{
			History.Instance.BeginRevision();
			_Location.Length = (float)numZ.Value;
		}
	}
}
