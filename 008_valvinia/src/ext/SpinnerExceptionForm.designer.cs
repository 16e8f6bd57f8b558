using System;

using System.Drawing;
using System.Windows.Forms;

namespace valvinia.ext
{
	public class SpinnerExceptionForm:Form
	{
		private Label labelPrefix;
		private Label label1;
		private Label labelURL;
		private Label labelStart;
		private Label labelExceptionTime;
		private Label labelExceptionMessage;
		private Button buttonClose;
		internal Label labelDescription;
		internal TextBox textBoxURL;
		internal TextBox textBoxStart;
		internal TextBox textBoxExceptoinTime;
		internal TextBox textBoxExceptionMessage;
		internal Label labelInnerExceptionMessage;
		internal TextBox textBoxInternalExceptionMessage;

        /// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public SpinnerExceptionForm()
		{
			//
			// The InitializeComponent() call is required for Windows Forms designer support.
			//
			InitializeComponent();
		}
		

        private void SpinnerExceptionForm_Load(object sender, EventArgs e)
        {
			textBoxExceptionMessage.Select(textBoxExceptionMessage.Text.Length, 0);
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
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.labelPrefix = new System.Windows.Forms.Label();
            this.labelDescription = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.labelURL = new System.Windows.Forms.Label();
            this.textBoxURL = new System.Windows.Forms.TextBox();
            this.labelStart = new System.Windows.Forms.Label();
            this.textBoxStart = new System.Windows.Forms.TextBox();
            this.labelExceptionTime = new System.Windows.Forms.Label();
            this.textBoxExceptoinTime = new System.Windows.Forms.TextBox();
            this.labelExceptionMessage = new System.Windows.Forms.Label();
            this.textBoxExceptionMessage = new System.Windows.Forms.TextBox();
            this.labelInnerExceptionMessage = new System.Windows.Forms.Label();
            this.textBoxInternalExceptionMessage = new System.Windows.Forms.TextBox();
            this.buttonClose = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // labelPrefix
            // 
            this.labelPrefix.AutoSize = true;
            this.labelPrefix.Location = new System.Drawing.Point(12, 9);
            this.labelPrefix.Name = "labelPrefix";
            this.labelPrefix.Size = new System.Drawing.Size(146, 13);
            this.labelPrefix.TabIndex = 0;
            this.labelPrefix.Text = "При выполнении  операции";
            // 
            // labelDescription
            // 
            this.labelDescription.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelDescription.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.labelDescription.ForeColor = System.Drawing.Color.ForestGreen;
            this.labelDescription.Location = new System.Drawing.Point(35, 36);
            this.labelDescription.Name = "labelDescription";
            this.labelDescription.Size = new System.Drawing.Size(540, 70);
            this.labelDescription.TabIndex = 1;
            this.labelDescription.Text = "Обращение к внешнему сервису";
            this.labelDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label1.AutoSize = true;
            this.label1.ForeColor = System.Drawing.Color.Red;
            this.label1.Location = new System.Drawing.Point(384, 106);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(191, 13);
            this.label1.TabIndex = 2;
            this.label1.Text = "возникла исключительная ситуация";
            // 
            // labelURL
            // 
            this.labelURL.AutoSize = true;
            this.labelURL.Location = new System.Drawing.Point(12, 138);
            this.labelURL.Name = "labelURL";
            this.labelURL.Size = new System.Drawing.Size(32, 13);
            this.labelURL.TabIndex = 3;
            this.labelURL.Text = "URL:";
            // 
            // textBoxURL
            // 
            this.textBoxURL.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxURL.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.textBoxURL.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxURL.ForeColor = System.Drawing.Color.Gray;
            this.textBoxURL.Location = new System.Drawing.Point(26, 159);
            this.textBoxURL.Margin = new System.Windows.Forms.Padding(10);
            this.textBoxURL.Name = "textBoxURL";
            this.textBoxURL.ReadOnly = true;
            this.textBoxURL.Size = new System.Drawing.Size(549, 13);
            this.textBoxURL.TabIndex = 2;
            this.textBoxURL.Text = "произошла ошибка";
            // 
            // labelStart
            // 
            this.labelStart.AutoSize = true;
            this.labelStart.Location = new System.Drawing.Point(12, 203);
            this.labelStart.Name = "labelStart";
            this.labelStart.Size = new System.Drawing.Size(103, 13);
            this.labelStart.TabIndex = 5;
            this.labelStart.Text = "Запрос отправлен:";
            // 
            // textBoxStart
            // 
            this.textBoxStart.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.textBoxStart.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxStart.ForeColor = System.Drawing.Color.Gray;
            this.textBoxStart.Location = new System.Drawing.Point(26, 223);
            this.textBoxStart.Name = "textBoxStart";
            this.textBoxStart.ReadOnly = true;
            this.textBoxStart.Size = new System.Drawing.Size(150, 13);
            this.textBoxStart.TabIndex = 3;
            this.textBoxStart.Text = "произошла ошибка";
            // 
            // labelExceptionTime
            // 
            this.labelExceptionTime.AutoSize = true;
            this.labelExceptionTime.Location = new System.Drawing.Point(201, 203);
            this.labelExceptionTime.Name = "labelExceptionTime";
            this.labelExceptionTime.Size = new System.Drawing.Size(196, 13);
            this.labelExceptionTime.TabIndex = 7;
            this.labelExceptionTime.Text = "Исключительная ситуация возникла:";
            // 
            // textBoxExceptoinTime
            // 
            this.textBoxExceptoinTime.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.textBoxExceptoinTime.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxExceptoinTime.ForeColor = System.Drawing.Color.Gray;
            this.textBoxExceptoinTime.Location = new System.Drawing.Point(216, 223);
            this.textBoxExceptoinTime.Name = "textBoxExceptoinTime";
            this.textBoxExceptoinTime.ReadOnly = true;
            this.textBoxExceptoinTime.Size = new System.Drawing.Size(150, 13);
            this.textBoxExceptoinTime.TabIndex = 4;
            this.textBoxExceptoinTime.Text = "произошла ошибка";
            // 
            // labelExceptionMessage
            // 
            this.labelExceptionMessage.AutoSize = true;
            this.labelExceptionMessage.Location = new System.Drawing.Point(12, 262);
            this.labelExceptionMessage.Name = "labelExceptionMessage";
            this.labelExceptionMessage.Size = new System.Drawing.Size(196, 13);
            this.labelExceptionMessage.TabIndex = 9;
            this.labelExceptionMessage.Text = "Описание исключительной ситуации:";
            // 
            // textBoxExceptionMessage
            // 
            this.textBoxExceptionMessage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxExceptionMessage.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.textBoxExceptionMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxExceptionMessage.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.textBoxExceptionMessage.ForeColor = System.Drawing.Color.Red;
            this.textBoxExceptionMessage.Location = new System.Drawing.Point(26, 286);
            this.textBoxExceptionMessage.Multiline = true;
            this.textBoxExceptionMessage.Name = "textBoxExceptionMessage";
            this.textBoxExceptionMessage.ReadOnly = true;
            this.textBoxExceptionMessage.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.textBoxExceptionMessage.Size = new System.Drawing.Size(549, 58);
            this.textBoxExceptionMessage.TabIndex = 0;
            this.textBoxExceptionMessage.Text = "произошла ошибка";
            this.textBoxExceptionMessage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // labelInnerExceptionMessage
            // 
            this.labelInnerExceptionMessage.AutoSize = true;
            this.labelInnerExceptionMessage.Location = new System.Drawing.Point(12, 371);
            this.labelInnerExceptionMessage.Name = "labelInnerExceptionMessage";
            this.labelInnerExceptionMessage.Size = new System.Drawing.Size(255, 13);
            this.labelInnerExceptionMessage.TabIndex = 11;
            this.labelInnerExceptionMessage.Text = "Описание вложенной исключительной ситуации:";
            // 
            // textBoxInternalExceptionMessage
            // 
            this.textBoxInternalExceptionMessage.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxInternalExceptionMessage.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.textBoxInternalExceptionMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxInternalExceptionMessage.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.textBoxInternalExceptionMessage.ForeColor = System.Drawing.Color.Red;
            this.textBoxInternalExceptionMessage.Location = new System.Drawing.Point(26, 391);
            this.textBoxInternalExceptionMessage.Multiline = true;
            this.textBoxInternalExceptionMessage.Name = "textBoxInternalExceptionMessage";
            this.textBoxInternalExceptionMessage.ReadOnly = true;
            this.textBoxInternalExceptionMessage.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.textBoxInternalExceptionMessage.Size = new System.Drawing.Size(549, 58);
            this.textBoxInternalExceptionMessage.TabIndex = 1;
            this.textBoxInternalExceptionMessage.Text = "произошла ошибка";
            this.textBoxInternalExceptionMessage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // buttonClose
            // 
            this.buttonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonClose.BackColor = System.Drawing.SystemColors.Control;
            this.buttonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonClose.Location = new System.Drawing.Point(500, 464);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.TabIndex = 6;
            this.buttonClose.Text = "Закрыть";
            this.buttonClose.UseVisualStyleBackColor = false;
            // 
            // SpinnerExceptionForm
            // 
            this.AcceptButton = this.buttonClose;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.CancelButton = this.buttonClose;
            this.ClientSize = new System.Drawing.Size(587, 499);
            this.Controls.Add(this.buttonClose);
            this.Controls.Add(this.textBoxInternalExceptionMessage);
            this.Controls.Add(this.labelInnerExceptionMessage);
            this.Controls.Add(this.textBoxExceptionMessage);
            this.Controls.Add(this.labelExceptionMessage);
            this.Controls.Add(this.textBoxExceptoinTime);
            this.Controls.Add(this.labelExceptionTime);
            this.Controls.Add(this.textBoxStart);
            this.Controls.Add(this.labelStart);
            this.Controls.Add(this.textBoxURL);
            this.Controls.Add(this.labelURL);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.labelDescription);
            this.Controls.Add(this.labelPrefix);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MinimumSize = new System.Drawing.Size(603, 538);
            this.Name = "SpinnerExceptionForm";
            this.ShowIcon = false;
            this.Text = "Исключительная ситуация при обращении к внешнему сервису";
            this.Load += new System.EventHandler(this.SpinnerExceptionForm_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
	}
}
