/*
 * Shows one LineAlign row per text line location of an attached field specification and stacks the
 * rows vertically inside the group box. Rows for the spec's extra lines come first, then its
 * normal lines. The control resizes to fit the rows and hides itself when there are none. Nothing
 * is built until AttachSpecifiaction supplies a spec. A Ctrl+Z key press rolls back the shared
 * History.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	/// <summary>
	/// Summary description for FieldLines.
	/// </summary>
	public class FieldLines : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.GroupBox gbName;
		private System.Windows.Forms.Label lNameOther;
		private System.Windows.Forms.Label lNameX;
		private System.Windows.Forms.Label lNameY;
		private System.Windows.Forms.Panel PColor;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Null until AttachSpecifiaction runs. FillData reads it without a check, so attaching
		/// null throws at the first property access.
		/// </summary>
		IFieldSpecification _Spec = null;

		public FieldLines()
		{
			//
			// Required for Windows Form Designer support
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
			this.lNameOther = new System.Windows.Forms.Label();
			this.lNameX = new System.Windows.Forms.Label();
			this.lNameY = new System.Windows.Forms.Label();
			this.PColor = new System.Windows.Forms.Panel();
			this.gbName.SuspendLayout();
			this.SuspendLayout();
			// 
			// gbName
			// 
			this.gbName.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.lNameOther,
																				 this.lNameX,
																				 this.lNameY,
																				 this.PColor});
			this.gbName.Dock = System.Windows.Forms.DockStyle.Fill;
			this.gbName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.gbName.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.gbName.Location = new System.Drawing.Point(0, 0);
			this.gbName.Name = "gbName";
			this.gbName.Size = new System.Drawing.Size(242, 138);
			this.gbName.TabIndex = 7;
			this.gbName.TabStop = false;
			this.gbName.Text = "  Строки \"От кого\"";
			// 
			// lNameOther
			// 
			this.lNameOther.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lNameOther.Location = new System.Drawing.Point(172, 14);
			this.lNameOther.Name = "lNameOther";
			this.lNameOther.Size = new System.Drawing.Size(64, 14);
			this.lNameOther.TabIndex = 14;
			this.lNameOther.Text = "длина (мм)";
			this.lNameOther.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lNameX
			// 
			this.lNameX.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lNameX.Location = new System.Drawing.Point(40, 14);
			this.lNameX.Name = "lNameX";
			this.lNameX.Size = new System.Drawing.Size(62, 14);
			this.lNameX.TabIndex = 13;
			this.lNameX.Text = "слева (мм)";
			this.lNameX.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lNameY
			// 
			this.lNameY.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lNameY.Location = new System.Drawing.Point(104, 14);
			this.lNameY.Name = "lNameY";
			this.lNameY.Size = new System.Drawing.Size(68, 14);
			this.lNameY.TabIndex = 12;
			this.lNameY.Text = "сверху (мм)";
			this.lNameY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// PColor
			// 
			this.PColor.Location = new System.Drawing.Point(8, 4);
			this.PColor.Name = "PColor";
			this.PColor.Size = new System.Drawing.Size(6, 6);
			this.PColor.TabIndex = 11;
			// 
			// FieldLines
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.gbName});
			this.Name = "FieldLines";
			this.Size = new System.Drawing.Size(242, 138);
			this.gbName.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		public void AttachSpecifiaction(IFieldSpecification spec)
		{
			_Spec = spec;
			FillData();
		}

		private void FillData()
		{
			PColor.BackColor = _Spec.Color;
			gbName.Text = "   Строки";
			// Vertical offset of the first row below the header labels. It is also the starting
			// Height.
			int top = 30;
			this.Height = top;

			// The controls are copied into an ArrayList first, because removing from
			// gbName.Controls while enumerating it would break the enumeration. Only LineAlign
			// rows are removed; the header labels and colour panel stay. Disposing a row
			// unsubscribes it from its location's OnChange.
			foreach (Control ctrl in new ArrayList(gbName.Controls))
				if (ctrl as LineAlign != null)
				{
					gbName.Controls.Remove(ctrl);
					ctrl.Dispose();
				}

			LineAlign align = null;
			foreach (ITextLineLocation lineLoc in _Spec.ExtraLocation.Lines)
			{
				// Extra lines get negative numbers counting up to -1. With 2 extra lines, i=0 is
				// labelled -2 and i=1 is labelled -1. Normal lines are numbered from 1 below.
				int i = _Spec.ExtraLocation.Lines.IndexOf(lineLoc);
				align = new LineAlign(i - _Spec.ExtraLocation.Lines.Count, _Spec, lineLoc);
				align.Left = 8;
				// Row i sits at i*rowHeight + 30, so with a row height of 20 the second row's Top
				// is 50.
				align.Top = i * align.Height + top;
				gbName.Controls.Add(align);
				// The Font is set explicitly so the row does not inherit the group box's bold
				// font.
				align.Font = new Font(align.Font.Name, align.Font.Size, FontStyle.Regular);
			}
			foreach (ITextLineLocation lineLoc in _Spec.NormalLocation.Lines)
			{
				int i = _Spec.NormalLocation.Lines.IndexOf(lineLoc);
				align = new LineAlign(i + 1, _Spec, lineLoc);
				align.Left = 8;
				align.Top = (_Spec.ExtraLocation.Lines.Count + i) * align.Height + top;
				gbName.Controls.Add(align);
				align.Font = new Font(align.Font.Name, align.Font.Size, FontStyle.Regular);
				// Interim height only; it is overwritten once the loops finish.
				Height = align.Top + align.Height + top;
			}
			// align stays null only when both line lists are empty.
			if (align == null)
			{
				this.Visible = false;
				return;
			}
			// The final height is the last row's bottom plus a 5-pixel margin. In the example
			// above, 70+20+5 = 95.
			Height = align.Top + align.Height+5;
			this.Visible = true;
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
	}
}
