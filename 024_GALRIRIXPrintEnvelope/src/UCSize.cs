/*
 * Edits a width and height pair in two numeric up-down boxes under a title label, exposing them
 * through IUCSize as the floats X and Y. Setting X or Y clamps the value into the box's range
 * instead of throwing. A value change or key press in either box raises ChangeEvent. Title, TitleX
 * and TitleY replace the texts of the three labels.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Description of UCSize.
	/// </summary>
	public class UCSize : System.Windows.Forms.UserControl, GALRIRIX.PrintEnvelope.IUCSize
	{
		private System.Windows.Forms.Label lSize;
		private System.Windows.Forms.NumericUpDown txtHeight;
		private System.Windows.Forms.NumericUpDown txtWidth;
		private System.Windows.Forms.Label lHeight;
		private System.Windows.Forms.Label lWidth;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
		public UCSize()
		{
			InitializeComponent();
		}
		
		public String Title{set{lSize.Text = value;}}
		public String TitleX{set{lWidth.Text = value;}}
		public String TitleY{set{lHeight.Text = value;}}
		/// <summary>
		/// NumericUpDown.Value throws ArgumentOutOfRangeException outside Minimum..Maximum, so the
		/// value is clamped first; for example, a value above Maximum is stored as Maximum.
		/// </summary>
		private void SafeSetValue(NumericUpDown nud, decimal v)
		{
			if(v < nud.Minimum)
			{
				nud.Value = nud.Minimum;
			}else 
				if(v > nud.Maximum)
			{
				nud.Value = nud.Maximum;
			}else
			{
				nud.Value = v;
			}			
		}
		/// <summary>
		/// Backed by the width box. Setting a value that differs from the current one fires
		/// ValueChanged and so ChangeEvent, which means programmatic sets also notify listeners.
		/// </summary>
		public float X
		{
			get{
				return (float) txtWidth.Value;
			} set {
				SafeSetValue(txtWidth,(decimal) value); // Преобразуем в decimal иначе плохо работает неявное приведение
			} 
		}
		public float Y
		{
			get{ 
				return (float) txtHeight.Value;
			} set {
				SafeSetValue(txtHeight,(decimal) value); // Преобразуем в decimal иначе плохо работает неявное приведение
			} 
		}
		/// <summary>
		/// True only when both boxes are enabled; the labels are left untouched.
		/// </summary>
		public bool Enabled
		{
			get{
				return txtHeight.Enabled && txtWidth.Enabled;
			} set {
				txtHeight.Enabled = value;
				txtWidth.Enabled = value;
			} 
		}
		public bool EnableX {get{return txtWidth.Enabled;} set{txtWidth.Enabled = value;}}
		public bool EnableY {get{return txtHeight.Enabled;} set{txtHeight.Enabled = value;}}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null)) 
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		
		#region add-remowe handler
		public delegate void ChangeHandler();
		private ChangeHandler changeEvent;
		/// <summary>
		/// The accessors are marked Synchronized, so adding and removing handlers both lock on the
		/// control instance.
		/// </summary>
		public event ChangeHandler ChangeEvent
		{ 
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { changeEvent += value;} 
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { changeEvent -= value;} 
		} 
		
		/// <summary>
		/// The null check makes raising the event with no subscribers do nothing.
		/// </summary>
		private void OnChange ()
		{
			if	(changeEvent != null)
			{
				changeEvent ();
			}
		}
		#endregion
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lSize = new System.Windows.Forms.Label();
			this.txtHeight = new System.Windows.Forms.NumericUpDown();
			this.txtWidth = new System.Windows.Forms.NumericUpDown();
			this.lHeight = new System.Windows.Forms.Label();
			this.lWidth = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.txtHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtWidth)).BeginInit();
			this.SuspendLayout();
			// 
			// lSize
			// 
			this.lSize.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
									| System.Windows.Forms.AnchorStyles.Right)));
			this.lSize.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lSize.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lSize.Location = new System.Drawing.Point(4, 4);
			this.lSize.Name = "lSize";
			this.lSize.Size = new System.Drawing.Size(124, 23);
			this.lSize.TabIndex = 9;
			this.lSize.Text = "Размер (мм) :";
			this.lSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtHeight
			// 
			this.txtHeight.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.txtHeight.DecimalPlaces = 2;
			this.txtHeight.Location = new System.Drawing.Point(68, 60);
			this.txtHeight.Maximum = new decimal(new int[] {
			99999,
			0,
			0,
			131072});
			this.txtHeight.Minimum = new decimal(new int[] {
			99999,
			0,
			0,
			-2147352576});
			this.txtHeight.Name = "txtHeight";
			this.txtHeight.Size = new System.Drawing.Size(56, 20);
			this.txtHeight.TabIndex = 8;
			this.txtHeight.Value = new decimal(new int[] {
			99999,
			0,
			0,
			131072});
			this.txtHeight.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtHeight_KeyDown);
			this.txtHeight.ValueChanged += new System.EventHandler(this.txtHeight_ValueChanged);
			// 
			// txtWidth
			// 
			this.txtWidth.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.txtWidth.DecimalPlaces = 2;
			this.txtWidth.Location = new System.Drawing.Point(68, 32);
			this.txtWidth.Maximum = new decimal(new int[] {
			99999,
			0,
			0,
			131072});
			this.txtWidth.Minimum = new decimal(new int[] {
			99999,
			0,
			0,
			-2147352576});
			this.txtWidth.Name = "txtWidth";
			this.txtWidth.Size = new System.Drawing.Size(56, 20);
			this.txtWidth.TabIndex = 7;
			this.txtWidth.Value = new decimal(new int[] {
			99999,
			0,
			0,
			131072});
			this.txtWidth.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtWidth_KeyDown);
			this.txtWidth.ValueChanged += new System.EventHandler(this.txtWidth_ValueChanged);
			// 
			// lHeight
			// 
			this.lHeight.Location = new System.Drawing.Point(12, 60);
			this.lHeight.Name = "lHeight";
			this.lHeight.Size = new System.Drawing.Size(52, 20);
			this.lHeight.TabIndex = 6;
			this.lHeight.Text = "Высота:";
			this.lHeight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lWidth
			// 
			this.lWidth.Location = new System.Drawing.Point(12, 32);
			this.lWidth.Name = "lWidth";
			this.lWidth.Size = new System.Drawing.Size(52, 20);
			this.lWidth.TabIndex = 5;
			this.lWidth.Text = "Ширина:";
			this.lWidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// UCSize
			// 
			this.Controls.Add(this.lSize);
			this.Controls.Add(this.txtHeight);
			this.Controls.Add(this.txtWidth);
			this.Controls.Add(this.lHeight);
			this.Controls.Add(this.lWidth);
			this.Name = "UCSize";
			this.Size = new System.Drawing.Size(128, 88);
			((System.ComponentModel.ISupportInitialize)(this.txtHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtWidth)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		void txtWidth_ValueChanged(object sender, System.EventArgs e)
		{
			OnChange();
		}
		void txtHeight_ValueChanged(object sender, System.EventArgs e)
		{
			OnChange();
		}
		
		
		/// <summary>
		/// Raised on key down, before the box has handled the key, so handlers can still see the
		/// previous Value.
		/// </summary>
		void txtHeight_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			OnChange();
		}
		
		void txtWidth_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			OnChange();
		}
		

	}
}
