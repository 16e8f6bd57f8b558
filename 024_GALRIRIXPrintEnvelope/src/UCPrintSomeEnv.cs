/*
 * A user control that edits whether blank borders are printed and the four page margins in
 * millimetres. DataLoad and DataSave copy these values between the controls and the Settings
 * singleton. Any checkbox change, margin value change or key press inside a margin box raises
 * ChangeEvent so the host can recompute the printable area.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Summary description for UCPrintSomeEnv.
	/// </summary>
	public class UCPrintSomeEnv : UserControl
	{
		private System.ComponentModel.IContainer components;

		// Событие-изменениe 
		public event ChangeHandler ChangeEvent;
		// делегат для события-изменения видимых данных
		public delegate void ChangeHandler();

		private System.Windows.Forms.Label lblBottom;
		private System.Windows.Forms.Label lblLeft;
		private System.Windows.Forms.Label lblRight;
		private System.Windows.Forms.Label lblTop;

		private System.Windows.Forms.Label lblMargin;

		private CheckBox checkPrintBorder;
		private NumericUpDown nMarginLeft;
		private NumericUpDown nMarginRight;
		private NumericUpDown nMagrinTop;
		private NumericUpDown nMarginBottom;

		public UCPrintSomeEnv() {
			InitializeComponent();
		}
		
		public void DataLoad() {
			Settings aSettings = Settings.GetInstance();
			// Управление полями
			checkPrintBorder.Checked = aSettings.APrintBorder;
			// NumericUpDown throws if the stored margin lies outside its Minimum/Maximum, so saved
			// values must stay within that range.
			nMarginLeft.Value		 = (decimal)aSettings.AMarginLeft;
			nMagrinTop.Value		 = (decimal)aSettings.AMarginTop;
			nMarginRight.Value		 = (decimal)aSettings.AMarginRight;
			nMarginBottom.Value		 = (decimal)aSettings.AMarginBottom;
		}

		public void DataSave() {
			Settings aSettings = Settings.GetInstance();
			aSettings.APrintBorder	= checkPrintBorder.Checked;
			aSettings.AMarginLeft	= (float)nMarginLeft.Value;
			aSettings.AMarginTop	= (float)nMagrinTop.Value;
			aSettings.AMarginRight	= (float)nMarginRight.Value;
			aSettings.AMarginBottom	= (float)nMarginBottom.Value;
		}

		private void OnChange() {
			if(ChangeEvent != null) ChangeEvent();
		}

		private void checkPrintBorder_CheckedChanged(object sender, EventArgs e) {
			// При включении/выключении печати границ - влияет на размер печатаемой области
			OnChange();			
		}

		private void nMargin_ValueChanged(object sender, EventArgs e) {
			// При изменении значений - пересчитываем печатаемую область в зависимости от выбранного конверта
			OnChange();
		}

		/// <summary>
		/// KeyDown fires for every key, including ones that change nothing, so listeners may be
		/// notified more often than the values change.
		/// </summary>
		private void nMargin_KeyDown(object sender, KeyEventArgs e) {
			// При изменении значений - пересчитываем печатаемую область в зависимости от выбранного конверта
			OnChange();
		}

		#region Component Designer generated code
        /// <summary>
		/// Clean up any resources being used.
        /// </summary>
		protected override void Dispose(bool disposing) {
			if(disposing) {
				if(components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.lblBottom = new System.Windows.Forms.Label();
			this.lblTop = new System.Windows.Forms.Label();
			this.lblRight = new System.Windows.Forms.Label();
			this.lblLeft = new System.Windows.Forms.Label();
			this.lblMargin = new System.Windows.Forms.Label();
			this.checkPrintBorder = new CheckBox();
			this.nMarginLeft = new NumericUpDown();
			this.nMarginRight = new NumericUpDown();
			this.nMagrinTop = new NumericUpDown();
			this.nMarginBottom = new NumericUpDown();
			((System.ComponentModel.ISupportInitialize)(this.nMarginLeft)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nMarginRight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nMagrinTop)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nMarginBottom)).BeginInit();
			this.SuspendLayout();
			// 
			// lblBottom
			// 
			this.lblBottom.AutoSize = true;
			this.lblBottom.Location = new System.Drawing.Point(166, 84);
			this.lblBottom.Name = "lblBottom";
			this.lblBottom.Size = new System.Drawing.Size(41, 13);
			this.lblBottom.TabIndex = 11;
			this.lblBottom.Text = "Снизу:";
			// 
			// lblTop
			// 
			this.lblTop.AutoSize = true;
			this.lblTop.Location = new System.Drawing.Point(166, 57);
			this.lblTop.Name = "lblTop";
			this.lblTop.Size = new System.Drawing.Size(48, 13);
			this.lblTop.TabIndex = 10;
			this.lblTop.Text = "Сверху:";
			// 
			// lblRight
			// 
			this.lblRight.AutoSize = true;
			this.lblRight.Location = new System.Drawing.Point(23, 84);
			this.lblRight.Name = "lblRight";
			this.lblRight.Size = new System.Drawing.Size(48, 13);
			this.lblRight.TabIndex = 9;
			this.lblRight.Text = "Справа:";
			// 
			// lblLeft
			// 
			this.lblLeft.AutoSize = true;
			this.lblLeft.Location = new System.Drawing.Point(23, 57);
			this.lblLeft.Name = "lblLeft";
			this.lblLeft.Size = new System.Drawing.Size(42, 13);
			this.lblLeft.TabIndex = 8;
			this.lblLeft.Text = "Слева:";
			// 
			// lblMargin
			// 
			this.lblMargin.AutoSize = true;
			this.lblMargin.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lblMargin.Location = new System.Drawing.Point(4, 32);
			this.lblMargin.Name = "lblMargin";
			this.lblMargin.Size = new System.Drawing.Size(68, 13);
			this.lblMargin.TabIndex = 7;
			this.lblMargin.Text = "Поля (мм):";
			this.lblMargin.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// checkPrintBorder
			// 
			this.checkPrintBorder.AutoSize = true;
			this.checkPrintBorder.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.checkPrintBorder.Location = new System.Drawing.Point(3, 5);
			this.checkPrintBorder.Name = "checkPrintBorder";
			this.checkPrintBorder.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.checkPrintBorder.Size = new System.Drawing.Size(189, 17);
			this.checkPrintBorder.TabIndex = 6;
			this.checkPrintBorder.Text = "Печатать границы бланков";
			this.checkPrintBorder.UseVisualStyleBackColor = true;
			this.checkPrintBorder.CheckedChanged += new System.EventHandler(this.checkPrintBorder_CheckedChanged);
			// 
			// nMarginLeft
			// 
			this.nMarginLeft.DecimalPlaces = 2;
			this.nMarginLeft.Location = new System.Drawing.Point(78, 55);
			this.nMarginLeft.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
			this.nMarginLeft.Minimum = new decimal(new int[] {
            99999,
            0,
            0,
            -2147352576});
			this.nMarginLeft.Name = "nMarginLeft";
			this.nMarginLeft.Size = new System.Drawing.Size(56, 21);
			this.nMarginLeft.TabIndex = 12;
			this.nMarginLeft.ValueChanged += new System.EventHandler(this.nMargin_ValueChanged);
			this.nMarginLeft.KeyDown += new System.Windows.Forms.KeyEventHandler(this.nMargin_KeyDown);
			// 
			// nMarginRight
			// 
			this.nMarginRight.DecimalPlaces = 2;
			this.nMarginRight.Location = new System.Drawing.Point(78, 82);
			this.nMarginRight.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
			this.nMarginRight.Minimum = new decimal(new int[] {
            99999,
            0,
            0,
            -2147352576});
			this.nMarginRight.Name = "nMarginRight";
			this.nMarginRight.Size = new System.Drawing.Size(56, 21);
			this.nMarginRight.TabIndex = 13;
			this.nMarginRight.ValueChanged += new System.EventHandler(this.nMargin_ValueChanged);
			this.nMarginRight.KeyDown += new System.Windows.Forms.KeyEventHandler(this.nMargin_KeyDown);
			// 
			// nMagrinTop
			// 
			this.nMagrinTop.DecimalPlaces = 2;
			this.nMagrinTop.Location = new System.Drawing.Point(221, 55);
			this.nMagrinTop.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
			this.nMagrinTop.Minimum = new decimal(new int[] {
            99999,
            0,
            0,
            -2147352576});
			this.nMagrinTop.Name = "nMagrinTop";
			this.nMagrinTop.Size = new System.Drawing.Size(56, 21);
			this.nMagrinTop.TabIndex = 14;
			this.nMagrinTop.ValueChanged += new System.EventHandler(this.nMargin_ValueChanged);
			this.nMagrinTop.KeyDown += new System.Windows.Forms.KeyEventHandler(this.nMargin_KeyDown);
			// 
			// nMarginBottom
			// 
			this.nMarginBottom.DecimalPlaces = 2;
			this.nMarginBottom.Location = new System.Drawing.Point(221, 82);
			this.nMarginBottom.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            131072});
			this.nMarginBottom.Minimum = new decimal(new int[] {
            99999,
            0,
            0,
            -2147352576});
			this.nMarginBottom.Name = "nMarginBottom";
			this.nMarginBottom.Size = new System.Drawing.Size(56, 21);
			this.nMarginBottom.TabIndex = 15;
			this.nMarginBottom.ValueChanged += new System.EventHandler(this.nMargin_ValueChanged);
			this.nMarginBottom.KeyDown += new System.Windows.Forms.KeyEventHandler(this.nMargin_KeyDown);
			// 
			// UCPrintSomeEnv
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.Controls.Add(this.nMarginBottom);
			this.Controls.Add(this.nMagrinTop);
			this.Controls.Add(this.nMarginRight);
			this.Controls.Add(this.nMarginLeft);
			this.Controls.Add(this.lblBottom);
			this.Controls.Add(this.lblTop);
			this.Controls.Add(this.lblRight);
			this.Controls.Add(this.lblLeft);
			this.Controls.Add(this.lblMargin);
			this.Controls.Add(this.checkPrintBorder);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "UCPrintSomeEnv";
			this.Size = new System.Drawing.Size(285, 109);
			((System.ComponentModel.ISupportInitialize)(this.nMarginLeft)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nMarginRight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nMagrinTop)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nMarginBottom)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion
	}
}
