/*
 * Edits the font settings of a field specification: font family, bold, italic, maximum and minimum
 * font height in mm, justified alignment and expected character count. AttachSpecifiaction stores
 * the spec and subscribes to its OnChange, so every later change to the spec, including a
 * rollback, re-runs FillData. Each user edit opens a History revision before it writes to the
 * spec. The _StopEvents flag keeps the handlers from writing back while FillData loads values into
 * the controls.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	public class FieldProp : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.GroupBox gbName;
		private System.Windows.Forms.Label lNameY;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.NumericUpDown numY;
		private System.Windows.Forms.NumericUpDown numX;
		private System.Windows.Forms.CheckBox chBold;
		private System.Windows.Forms.CheckBox chItalic;
		private System.Windows.Forms.ComboBox cbFont;
		private System.ComponentModel.Container components = null;

		IFieldSpecification _Spec = null;
		private System.Windows.Forms.CheckBox cbJustify;
		private System.Windows.Forms.Label lExpectedChars;
		private System.Windows.Forms.NumericUpDown numExpectedChars;
		/// <summary>
		/// True only while FillData writes into the controls. Handlers that check it then return
		/// without touching the spec or History.
		/// </summary>
		bool _StopEvents = false;

		public FieldProp()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// The font list is filled once from the installed font families; FillData then selects
			// by name through cbFont.Text.
			foreach (System.Drawing.FontFamily family in System.Drawing.FontFamily.Families)
				cbFont.Items.Add(family.Name);
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
			this.gbName = new System.Windows.Forms.GroupBox();
			this.cbFont = new System.Windows.Forms.ComboBox();
			this.chItalic = new System.Windows.Forms.CheckBox();
			this.chBold = new System.Windows.Forms.CheckBox();
			this.label1 = new System.Windows.Forms.Label();
			this.numY = new System.Windows.Forms.NumericUpDown();
			this.numX = new System.Windows.Forms.NumericUpDown();
			this.lNameY = new System.Windows.Forms.Label();
			this.cbJustify = new System.Windows.Forms.CheckBox();
			this.numExpectedChars = new System.Windows.Forms.NumericUpDown();
			this.lExpectedChars = new System.Windows.Forms.Label();
			this.gbName.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numX)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numExpectedChars)).BeginInit();
			this.SuspendLayout();
			// 
			// gbName
			// 
			this.gbName.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.lExpectedChars,
																				 this.numExpectedChars,
																				 this.cbJustify,
																				 this.cbFont,
																				 this.chItalic,
																				 this.chBold,
																				 this.label1,
																				 this.numY,
																				 this.numX,
																				 this.lNameY});
			this.gbName.Dock = System.Windows.Forms.DockStyle.Fill;
			this.gbName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.gbName.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.gbName.Location = new System.Drawing.Point(0, 0);
			this.gbName.Name = "gbName";
			this.gbName.Size = new System.Drawing.Size(256, 178);
			this.gbName.TabIndex = 7;
			this.gbName.TabStop = false;
			this.gbName.Text = "Шрифт";
			// 
			// cbFont
			// 
			this.cbFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbFont.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.cbFont.Location = new System.Drawing.Point(8, 24);
			this.cbFont.Name = "cbFont";
			this.cbFont.Size = new System.Drawing.Size(228, 21);
			this.cbFont.TabIndex = 24;
			this.cbFont.SelectedIndexChanged += new System.EventHandler(this.cbFont_SelectedIndexChanged);
			// 
			// chItalic
			// 
			this.chItalic.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chItalic.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.chItalic.Location = new System.Drawing.Point(84, 52);
			this.chItalic.Name = "chItalic";
			this.chItalic.Size = new System.Drawing.Size(76, 24);
			this.chItalic.TabIndex = 23;
			this.chItalic.Text = "Курсив";
			this.chItalic.CheckedChanged += new System.EventHandler(this.chItalic_CheckedChanged);
			// 
			// chBold
			// 
			this.chBold.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chBold.Location = new System.Drawing.Point(8, 52);
			this.chBold.Name = "chBold";
			this.chBold.Size = new System.Drawing.Size(76, 24);
			this.chBold.TabIndex = 22;
			this.chBold.Text = "Жирный";
			this.chBold.CheckedChanged += new System.EventHandler(this.chBold_CheckedChanged);
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label1.Location = new System.Drawing.Point(4, 104);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(146, 13);
			this.label1.TabIndex = 17;
			this.label1.Text = "Минимальный размер (мм)";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// numY
			// 
			this.numY.DecimalPlaces = 2;
			this.numY.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.numY.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.numY.Increment = new System.Decimal(new int[] {
																   5,
																   0,
																   0,
																   65536});
			this.numY.Location = new System.Drawing.Point(172, 104);
			this.numY.Maximum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 131072});
			this.numY.Minimum = new System.Decimal(new int[] {
																 1,
																 0,
																 0,
																 0});
			this.numY.Name = "numY";
			this.numY.Size = new System.Drawing.Size(64, 21);
			this.numY.TabIndex = 16;
			this.numY.Value = new System.Decimal(new int[] {
															   99999,
															   0,
															   0,
															   131072});
			this.numY.ValueChanged += new System.EventHandler(this.numY_ValueChanged);
			this.numY.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numY_KeyDown);
			this.numY.Leave += new System.EventHandler(this.numY_Leave);
			// 
			// numX
			// 
			this.numX.DecimalPlaces = 2;
			this.numX.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.numX.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.numX.Increment = new System.Decimal(new int[] {
																   5,
																   0,
																   0,
																   65536});
			this.numX.Location = new System.Drawing.Point(172, 76);
			this.numX.Maximum = new System.Decimal(new int[] {
																 99999,
																 0,
																 0,
																 131072});
			this.numX.Minimum = new System.Decimal(new int[] {
																 1,
																 0,
																 0,
																 0});
			this.numX.Name = "numX";
			this.numX.Size = new System.Drawing.Size(64, 21);
			this.numX.TabIndex = 15;
			this.numX.Value = new System.Decimal(new int[] {
															   99999,
															   0,
															   0,
															   131072});
			this.numX.ValueChanged += new System.EventHandler(this.numX_ValueChanged);
			this.numX.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numX_KeyDown);
			this.numX.Leave += new System.EventHandler(this.numX_Leave);
			// 
			// lNameY
			// 
			this.lNameY.AutoSize = true;
			this.lNameY.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lNameY.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lNameY.Location = new System.Drawing.Point(4, 80);
			this.lNameY.Name = "lNameY";
			this.lNameY.Size = new System.Drawing.Size(152, 13);
			this.lNameY.TabIndex = 12;
			this.lNameY.Text = "Максимальный размер (мм)";
			this.lNameY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// cbJustify
			// 
			this.cbJustify.AutoSize = true;
			this.cbJustify.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.cbJustify.Location = new System.Drawing.Point(8, 132);
			this.cbJustify.Name = "cbJustify";
			this.cbJustify.Size = new System.Drawing.Size(150, 17);
			this.cbJustify.TabIndex = 25;
			this.cbJustify.Text = "Выравнивать по ширине";
			this.cbJustify.UseVisualStyleBackColor = true;
			this.cbJustify.CheckedChanged += new System.EventHandler(this.cbJustify_CheckedChanged);
			// 
			// numExpectedChars
			// 
			this.numExpectedChars.Enabled = false;
			this.numExpectedChars.Location = new System.Drawing.Point(172, 153);
			this.numExpectedChars.Name = "numExpectedChars";
			this.numExpectedChars.Size = new System.Drawing.Size(64, 21);
			this.numExpectedChars.TabIndex = 26;
			this.numExpectedChars.Leave += new System.EventHandler(this.numExpectedChars_Leave);
			// 
			// lExpectedChars
			// 
			this.lExpectedChars.AutoSize = true;
			this.lExpectedChars.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lExpectedChars.Location = new System.Drawing.Point(6, 157);
			this.lExpectedChars.Name = "lExpectedChars";
			this.lExpectedChars.Size = new System.Drawing.Size(157, 13);
			this.lExpectedChars.TabIndex = 27;
			this.lExpectedChars.Text = "Ожидаемое кол-во символов:";
			// 
			// FieldProp
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.gbName});
			this.Name = "FieldProp";
			this.Size = new System.Drawing.Size(256, 178);
			this.gbName.ResumeLayout(false);
			this.gbName.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numX)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numExpectedChars)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		public void AttachSpecifiaction(IFieldSpecification spec)
		{
			_Spec = spec;
			// A PostIndexSpecification hides the control, but it is still subscribed and filled.
			if (_Spec is PostIndexSpecification)
			{
				this.Visible = false;
			}
			else
			{
				this.Visible = true;
			}

			// Keeps the controls in sync when the spec changes from elsewhere, for example from a
			// History rollback.
			_Spec.OnChange += new EventHandler(_Spec_OnChange);

			FillData();
		}

		private void FillData()
		{
			_StopEvents = true;
			cbFont.Text = _Spec.FontName;
			chBold.Checked = _Spec.Bold;
			chItalic.Checked = _Spec.Italic;
			// numX holds the maximum height and numY the minimum. Both accept 1 to 999.99, and the
			// NumericUpDown Value setter throws for a spec value outside that range.
			numX.Value = (decimal)_Spec.MaxFontHeight;
			numY.Value = (decimal)_Spec.MinFontHeight;
			// Only Justify counts as checked; any other alignment leaves the box unchecked.
			this.cbJustify.Checked = (_Spec.Align == FieldContentAlignment.Justify);
			this.numExpectedChars.Enabled = cbJustify.Checked;
			_StopEvents = false;

			// Set after _StopEvents is cleared, but numExpectedChars has only a Leave handler, so
			// this does not write back. The designer leaves it at the default 0 to 100 range.
			this.numExpectedChars.Value = (decimal)_Spec.ExpectedCountOfChars;
		}

		private void cbFont_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (_StopEvents)
				return;
			// Every edit handler follows this pattern: open a revision, then change the spec.
			History.Instance.BeginRevision();
			_Spec.FontName = cbFont.Text;
		}

		private void chBold_CheckedChanged(object sender, System.EventArgs e)
		{
			if (_StopEvents)
				return;
			History.Instance.BeginRevision();
			_Spec.Bold = chBold.Checked;
		}

		private void chItalic_CheckedChanged(object sender, System.EventArgs e)
		{
			if (_StopEvents)
				return;
			History.Instance.BeginRevision();
			_Spec.Italic = chItalic.Checked;
		}

		private void numX_ValueChanged(object sender, System.EventArgs e)
		{
			if (_StopEvents)
				return;
			// Keeps the maximum at or above the minimum. With min 5, typing a max of 4 resets max
			// to 5. That assignment re-enters this handler, which writes 5 before the outer call
			// writes it again.
			if (numY.Value > numX.Value)
				numX.Value = numY.Value;
			History.Instance.BeginRevision();
			_Spec.MaxFontHeight = (float)numX.Value;
		}

		private void numY_ValueChanged(object sender, System.EventArgs e)
		{
			if (_StopEvents)
				return;
			// Keeps the minimum at or below the maximum by pulling the minimum down to the current
			// maximum.
			if (numY.Value > numX.Value)
				numY.Value = numX.Value;
			History.Instance.BeginRevision();
			_Spec.MinFontHeight = (float)numY.Value;
		}

		/// <summary>
		/// Enter commits the current value as its own revision, separately from the ValueChanged
		/// path.
		/// </summary>
		private void numX_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				History.Instance.BeginRevision();
				_Spec.MaxFontHeight = (float)numX.Value;
			}
		}

		private void numY_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				History.Instance.BeginRevision();
				_Spec.MinFontHeight = (float)numY.Value;
			}
		}

		/// <summary>
		/// Also fires for this control's own edits; _StopEvents prevents those reloads from writing
		/// back.
		/// </summary>
		private void _Spec_OnChange(object sender, EventArgs e)
		{
			FillData();
		}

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
		/// Leaving the box commits the value again in a fresh revision, even if it is unchanged.
		/// </summary>
		private void numY_Leave(object sender, System.EventArgs e)
		{
			History.Instance.BeginRevision();
			_Spec.MinFontHeight = (float)numY.Value;
		}

		private void numX_Leave(object sender, System.EventArgs e)
		{
			History.Instance.BeginRevision();
			_Spec.MaxFontHeight = (float)numX.Value;
		}

		#region Expected
		/// <summary>
		/// Leave is the only path that writes ExpectedCountOfChars. The decimal is cast to int, and
		/// the box shows no decimal places.
		/// </summary>
		private void numExpectedChars_Leave(object sender, System.EventArgs e)
		{
			History.Instance.BeginRevision();
			_Spec.ExpectedCountOfChars = (int) numExpectedChars.Value;
		}

		private void cbJustify_CheckedChanged(object sender, System.EventArgs e)
		{
			if (_StopEvents)
				return;
			History.Instance.BeginRevision();
			// Unchecking always sets Left, whatever the alignment was before Justify.
			_Spec.Align = (cbJustify.Checked)
				?FieldContentAlignment.Justify
				: FieldContentAlignment.Left;
			// The character count can be edited only while justification is on.
			this.numExpectedChars.Enabled = cbJustify.Checked;
		}
		#endregion
	}
}
