namespace valvinia
{
  partial class SpinnerForm
  {
    #region Windows Form Designer generated code

    protected override void Dispose( bool disposing )
    {
      if ( disposing && ( components != null ) )
      {
        components.Dispose();
      }
      base.Dispose( disposing );
    }

    private void InitializeComponent()
    {
      components = new global::System.ComponentModel.Container();
      labelPrompt = new global::System.Windows.Forms.Label();
      labelStart = new global::System.Windows.Forms.Label();
      labelStartTime = new global::System.Windows.Forms.Label();
      pictureBox = new global::System.Windows.Forms.PictureBox();
      labelDescription = new global::System.Windows.Forms.Label();
      label1 = new global::System.Windows.Forms.Label();
      label2 = new global::System.Windows.Forms.Label();
      label3 = new global::System.Windows.Forms.Label();
      labelCurrentTime = new global::System.Windows.Forms.Label();
      labelCurrent = new global::System.Windows.Forms.Label();
      labelSpan = new global::System.Windows.Forms.Label();
      timer = new global::System.Windows.Forms.Timer(this.components);
      ((global::System.ComponentModel.ISupportInitialize)(this.pictureBox)).BeginInit();
      SuspendLayout();
      // 
      // labelPrompt
      // 
      labelPrompt.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Right;
      labelPrompt.AutoSize = true;
      labelPrompt.ForeColor = global::System.Drawing.SystemColors.ControlDarkDark;
      labelPrompt.Location = new global::System.Drawing.Point(452, 9);
      labelPrompt.Name = "labelPrompt";
      labelPrompt.Size = new global::System.Drawing.Size(123, 13);
      labelPrompt.TabIndex = 0;
      labelPrompt.Text = "(обращение к серверу)";
      // 
      // labelStart
      // 
      labelStart.AutoSize = true;
      labelStart.Font = new global::System.Drawing.Font("Microsoft Sans Serif", 9.75F, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, ((byte)( 204)));
      labelStart.Location = new global::System.Drawing.Point(138, 32);
      labelStart.Name = "labelStart";
      labelStart.Size = new global::System.Drawing.Size(193, 16);
      labelStart.TabIndex = 1;
      labelStart.Text = "— начали отправку запроса.";
      // 
      // labelStartTime
      // 
      labelStartTime.AutoSize = true;
      labelStartTime.Font = new global::System.Drawing.Font("Microsoft Sans Serif", 9.75F, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, ((byte)( 204)));
      labelStartTime.Location = new global::System.Drawing.Point(12, 32);
      labelStartTime.Name = "labelStartTime";
      labelStartTime.Size = new global::System.Drawing.Size(120, 16);
      labelStartTime.TabIndex = 2;
      labelStartTime.Text = "31.12.2024 10:00:00";
      // 
      // pictureBox
      // 
      pictureBox.Image = global::valvinia.Properties.Resources.loading_spinner;
      pictureBox.InitialImage = global::valvinia.Properties.Resources.loading_spinner;
      pictureBox.Location = new global::System.Drawing.Point(15, 54);
      pictureBox.Name = "pictureBox";
      pictureBox.Size = new global::System.Drawing.Size(80, 80);
      pictureBox.SizeMode = global::System.Windows.Forms.PictureBoxSizeMode.Zoom;
      pictureBox.TabIndex = 3;
      pictureBox.TabStop = false;
      pictureBox.UseWaitCursor = true;
      pictureBox.Visible = false;
      // 
      // labelDescription
      // 
      labelDescription.Anchor = ((global::System.Windows.Forms.AnchorStyles)((((global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Bottom) 
            | global::System.Windows.Forms.AnchorStyles.Left) 
            | global::System.Windows.Forms.AnchorStyles.Right)));
      labelDescription.Font = new global::System.Drawing.Font("Microsoft Sans Serif", 11.25F, global::System.Drawing.FontStyle.Bold, global::System.Drawing.GraphicsUnit.Point, ((byte)( 204)));
      labelDescription.ForeColor = global::System.Drawing.Color.ForestGreen;
      labelDescription.Location = new global::System.Drawing.Point(101, 54);
      labelDescription.Name = "labelDescription";
      labelDescription.Size = new global::System.Drawing.Size(388, 358);
      labelDescription.TabIndex = 4;
      labelDescription.Text = "Обращение к внешнему сервису";
      labelDescription.TextAlign = global::System.Drawing.ContentAlignment.MiddleCenter;
      // 
      // label1
      // 
      label1.Anchor = ((global::System.Windows.Forms.AnchorStyles)((global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left)));
      label1.AutoSize = true;
      label1.ForeColor = global::System.Drawing.SystemColors.ControlDarkDark;
      label1.Location = new global::System.Drawing.Point(101, 412);
      label1.Name = "label1";
      label1.Size = new global::System.Drawing.Size(243, 13);
      label1.TabIndex = 5;
      label1.Text = "Пожалуйста, подождите завершения запроса.";
      // 
      // label2
      // 
      label2.Anchor = ((global::System.Windows.Forms.AnchorStyles)((global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left)));
      label2.AutoSize = true;
      label2.ForeColor = global::System.Drawing.SystemColors.ControlDarkDark;
      label2.Location = new global::System.Drawing.Point(101, 425);
      label2.Name = "label2";
      label2.Size = new global::System.Drawing.Size(360, 13);
      label2.TabIndex = 6;
      label2.Text = "Форма закроется сама, когда станет ясно, чем завершился запрос.";
      // 
      // label3
      // 
      label3.Anchor = ((global::System.Windows.Forms.AnchorStyles)((global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left)));
      label3.AutoSize = true;
      label3.ForeColor = global::System.Drawing.SystemColors.ControlDarkDark;
      label3.Location = new global::System.Drawing.Point(101, 439);
      label3.Name = "label3";
      label3.Size = new global::System.Drawing.Size(368, 13);
      label3.TabIndex = 7;
      label3.Text = "Закрытие формы до завершения запроса может привести к ошибкам.";
      // 
      // labelCurrentTime
      // 
      labelCurrentTime.Anchor = ((global::System.Windows.Forms.AnchorStyles)((global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left)));
      labelCurrentTime.AutoSize = true;
      labelCurrentTime.Font = new global::System.Drawing.Font("Microsoft Sans Serif", 9.75F, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, ((byte)( 204)));
      labelCurrentTime.Location = new global::System.Drawing.Point(12, 474);
      labelCurrentTime.Name = "labelCurrentTime";
      labelCurrentTime.Size = new global::System.Drawing.Size(120, 16);
      labelCurrentTime.TabIndex = 9;
      labelCurrentTime.Text = "31.12.2024 10:00:00";
      // 
      // labelCurrent
      // 
      labelCurrent.Anchor = ((global::System.Windows.Forms.AnchorStyles)((global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left)));
      labelCurrent.AutoSize = true;
      labelCurrent.Font = new global::System.Drawing.Font("Microsoft Sans Serif", 9.75F, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, ((byte)( 204)));
      labelCurrent.Location = new global::System.Drawing.Point(138, 474);
      labelCurrent.Name = "labelCurrent";
      labelCurrent.Size = new global::System.Drawing.Size(181, 16);
      labelCurrent.TabIndex = 8;
      labelCurrent.Text = "— запрос ещё не завершён";
      // 
      // labelSpan
      // 
      labelSpan.Anchor = ((global::System.Windows.Forms.AnchorStyles)((global::System.Windows.Forms.AnchorStyles.Bottom | global::System.Windows.Forms.AnchorStyles.Left)));
      labelSpan.AutoSize = true;
      labelSpan.Font = new global::System.Drawing.Font("Microsoft Sans Serif", 9.75F, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, ((byte)( 204)));
      labelSpan.Location = new global::System.Drawing.Point(324, 474);
      labelSpan.Name = "labelSpan";
      labelSpan.Size = new global::System.Drawing.Size(123, 16);
      labelSpan.TabIndex = 10;
      labelSpan.Text = "(прошло 100 дней)";
      // 
      // timer
      // 
      timer.Tick += new global::System.EventHandler(this.timer_Tick);
      // 
      // SpinnerForm
      // 
      AutoScaleDimensions = new global::System.Drawing.SizeF(6F, 13F);
      AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
      BackColor = global::System.Drawing.SystemColors.ControlLightLight;
      ClientSize = new global::System.Drawing.Size(587, 499);
      Controls.Add(labelSpan);
      Controls.Add(labelCurrentTime);
      Controls.Add(labelCurrent);
      Controls.Add(label3);
      Controls.Add(label2);
      Controls.Add(label1);
      Controls.Add(labelDescription);
      Controls.Add(pictureBox);
      Controls.Add(labelStartTime);
      Controls.Add(labelStart);
      Controls.Add(labelPrompt);
      MinimumSize = new global::System.Drawing.Size(603, 538);
      Name = "SpinnerForm";
      ShowIcon = false;
      SizeGripStyle = global::System.Windows.Forms.SizeGripStyle.Hide;
      StartPosition = global::System.Windows.Forms.FormStartPosition.CenterParent;
      Text = "Выполнение запроса к внешнему сервису";
      UseWaitCursor = true;
      FormClosing += new global::System.Windows.Forms.FormClosingEventHandler(SpinnerForm_FormClosing);
      Load += new global::System.EventHandler(SpinnerForm_Load);
      ((global::System.ComponentModel.ISupportInitialize)(this.pictureBox)).EndInit();
      ResumeLayout(false);
      PerformLayout();
    }

    #endregion

    private global::System.Windows.Forms.Label labelPrompt;
    private global::System.Windows.Forms.Label labelStart;
    private global::System.Windows.Forms.Label labelStartTime;
    private global::System.Windows.Forms.PictureBox pictureBox;
    private global::System.Windows.Forms.Label label1;
    private global::System.Windows.Forms.Label label2;
    private global::System.Windows.Forms.Label label3;
    internal global::System.Windows.Forms.Label labelDescription;
    private global::System.Windows.Forms.Label labelCurrentTime;
    private global::System.Windows.Forms.Label labelCurrent;
    private global::System.Windows.Forms.Label labelSpan;
    private global::System.Windows.Forms.Timer timer;
    private global::System.ComponentModel.IContainer components = null;
  }
}
