namespace App.Mail.Tracking
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows.Forms;
    using App.Resources;

    /// <summary>
    /// Отображает сведения о ходе работы.
    /// </summary>
    internal sealed class LogForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Backing delegate for the closing event; it is only replaced as a whole by
        /// compare-and-swap in the add and remove methods, so readers never see a half-built list.
        /// </summary>
        private System.EventHandler<System.ComponentModel.CancelEventArgs> closingHandlers;

        /// <summary>
        /// Добавляет обработчик события закрытия формы.
        /// </summary>
        /// <param name="value">
        /// Добавляемый обработчик.
        /// </param>
        public void AddClosingHandler(System.EventHandler<System.ComponentModel.CancelEventArgs> value)
        {
            EventHandler<CancelEventArgs> preValue;
            EventHandler<CancelEventArgs> comparandValue;
            // Lock-free add: combine onto the snapshot and publish it only if no other thread
            // changed the field meanwhile; otherwise retry with the fresh value.
            do
            {
                preValue = this.closingHandlers;
                comparandValue = preValue;
                EventHandler<CancelEventArgs> newValue = (EventHandler<CancelEventArgs>)Delegate.Combine(comparandValue, value);
                preValue = System.Threading.Interlocked.CompareExchange(ref this.closingHandlers, newValue, comparandValue);
            }
            while (preValue != comparandValue);
        }

        /// <summary>
        /// Удаляет обработчик события закрытия формы.
        /// </summary>
        /// <param name="value">
        /// Удаляемый обработчик.
        /// </param>
        public void RemoveClosingHandler(System.EventHandler<System.ComponentModel.CancelEventArgs> value)
        {
            EventHandler<CancelEventArgs> preValue;
            EventHandler<CancelEventArgs> comparandValue;
            // Same retry loop as for adding; removing a handler that is not in the list leaves the
            // delegate unchanged and the swap still succeeds.
            do
            {
                preValue = this.closingHandlers;
                comparandValue = preValue;
                EventHandler<CancelEventArgs> newValue = (EventHandler<CancelEventArgs>)Delegate.Remove(comparandValue, value);
                preValue = System.Threading.Interlocked.CompareExchange(ref this.closingHandlers, newValue, comparandValue);
            }
            while (preValue != comparandValue);
        }

        /// <summary>
        /// Переменная, необходимая для конструктора. Не используйте.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Кнопка для закрытия окна.
        /// </summary>
        private System.Windows.Forms.Button closeButton;

        private System.Windows.Forms.RichTextBox logTextBox;

        /// <summary>
        /// Инициализирует экземпляр <see cref="LogForm"/>.
        /// </summary>
        /// <param name="header">
        /// Заголовок окна.
        /// </param>
        /// <param name="isCloseButtonEnabled">
        /// `true`, если кнопка "Закрыть" разрешена; иначе - `false`.
        /// </param>
        public LogForm(string header, bool isCloseButtonEnabled)
            : base()
        {
            // Controls must exist before the caption and button state are set below.
            this.InitializeComponent();
            this.Text = header;
            this.ApplyButtonsEnabled(isCloseButtonEnabled);
        }

        /// <summary>
        /// Добавляет строку в протокол из любого потока.
        /// </summary>
        /// <param name="line">
        /// Добавляемая строка.
        /// </param>
        public void WriteLog(string line)
        {
            // Если контрол уже уничтожен, то возвращаемся
            if (this.CanAccessControl() == false)
            {
                // Nothing is logged before the handle exists or after disposal; such lines are
                // dropped silently rather than throwing.
                return;
            }

            // Calls from worker threads are marshalled to the UI thread; Invoke blocks the caller
            // until the line is appended, so lines keep their order.
            if (this.InvokeRequired)
            {
                _ = this.Invoke(new Action<string>(this.AppendLine), new object[] { line });
                return;
            }

            this.AppendLine(line);
        }

        /// <summary>
        /// Добавляет строку в протокол.
        /// </summary>
        /// <param name="line">
        /// Добавляемая строка.
        /// </param>
        private void AppendLine(string line)
        {
            // Добавляем строку в конец эл. управления
            if (this.logTextBox.Text.Length > 0)
            {
                // A separator goes before every line except the first, so the box never starts
                // with an empty line.
                this.logTextBox.AppendText(StringTable.CachedString745());
            }

            // Each line is stamped with the local time at the moment it is appended on the UI
            // thread, not when WriteLog was called.
            this.logTextBox.AppendText(DateTime.Now.ToLongTimeString());
            this.logTextBox.AppendText(StringTable.CachedString927());
            // A null line still produces a timestamped entry with empty text.
            this.logTextBox.AppendText(line ?? string.Empty);

            // Прокручиваем содержимое эл. управления к концу
            this.logTextBox.ScrollToCaret();
        }

        /// <summary>
        /// Разрешает или запрещает закрытие окна из любого потока.
        /// </summary>
        /// <param name="value">
        /// `true`, если кнопка "Закрыть" разрешена; иначе - `false`.
        /// </param>
        public void SetButtonsEnabled(bool value)
        {
            // Если контрол уже уничтожен, то возвращаемся
            if (this.CanAccessControl() == false)
            {
                return;
            }

            // Same thread marshalling as WriteLog; Invoke waits for the UI thread to apply the
            // state.
            if (this.InvokeRequired)
            {
                _ = this.Invoke(new Action<bool>(this.ApplyButtonsEnabled), new object[] { value });
                return;
            }

            this.ApplyButtonsEnabled(value);
        }

        /// <summary>
        /// Производит установку значений элементам окна.
        /// </summary>
        /// <param name="isCloseButtonEnabled">
        /// `true`, если кнопка "Закрыть" разрешена; иначе - `false`.
        /// </param>
        private void ApplyButtonsEnabled(bool isCloseButtonEnabled)
        {
            // Hiding the control box removes the title-bar close button as well, so both ways of
            // closing follow the same flag.
            this.ControlBox = isCloseButtonEnabled;
            this.closeButton.Enabled = isCloseButtonEnabled;
        }

        /// <summary>
        /// Возвращает признак, можно ли обращаться к контролу.
        /// </summary>
        /// <returns>
        /// `true`, если с контролом можно работать; иначе - `false`.
        /// </returns>
        private bool CanAccessControl()
        {
            // All three checks are needed: Invoke on a disposed form or one without a handle
            // throws.
            return (this.Disposing == false)
                && (this.IsDisposed == false)
                && this.IsHandleCreated;
        }

        /// <summary>
        /// Обработчик события <see cref="System.Windows.Forms.Control.Click"/>.
        /// </summary>
        /// <param name="sender">
        /// Источник события.
        /// </param>
        /// <param name="e">
        /// Данные события.
        /// </param>
        private void CloseButton_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Обработчик события <see cref="System.Windows.Forms.Form.FormClosing"/>.
        /// </summary>
        /// <param name="sender">
        /// Источник события.
        /// </param>
        /// <param name="e">
        /// Данные события.
        /// </param>
        private void LogForm_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            // Subscribers get a plain CancelEventArgs; any of them setting Cancel keeps the window
            // open, since the result is copied back below.
            CancelEventArgs closeEventArgs = new CancelEventArgs();

            // Событие закрытия окна.
            this.closingHandlers?.Invoke(sender, closeEventArgs);

            e.Cancel = closeEventArgs.Cancel;
        }

        /// <summary>
        /// Обработчик события <see cref="System.Windows.Forms.Control.KeyDown"/>.
        /// </summary>
        /// <param name="sender">
        /// Источник события.
        /// </param>
        /// <param name="e">
        /// Данные события.
        /// </param>
        private void LogForm_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Escape closes through Close, so it also passes through FormClosing and can be
            // cancelled by subscribers.
            if (e.KeyCode == Keys.Escape)
            {
                this.Close();
            }
        }

        /// <summary>
        /// Освобождает ресурсы, занятые данным экземпляром.
        /// </summary>
        /// <param name="disposing">
        /// `true`, если необходимо освободить управляемые ресурсы; иначе - `false`.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Выполняет инициализацию элементов окна.
        /// </summary>
        private void InitializeComponent()
        {
            this.closeButton = new System.Windows.Forms.Button();
            this.logTextBox = new System.Windows.Forms.RichTextBox();
            this.SuspendLayout();
            // 
            // closeButton
            // 
            this.closeButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.closeButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.closeButton.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.closeButton.Location = new System.Drawing.Point(500, 337);
            this.closeButton.Name = StringTable.CachedString793();
            this.closeButton.Size = new System.Drawing.Size(195, 23);
            this.closeButton.TabIndex = 8;
            this.closeButton.Text = StringTable.bv();
            this.closeButton.UseVisualStyleBackColor = true;
            this.closeButton.Click += new System.EventHandler(this.CloseButton_Click);
            // 
            // logTextBox
            // 
            this.logTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.logTextBox.BackColor = System.Drawing.SystemColors.Control;
            this.logTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.logTextBox.Font = new System.Drawing.Font(StringTable.bs(), 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.logTextBox.Location = new System.Drawing.Point(13, 13);
            this.logTextBox.Name = StringTable.bx();
            this.logTextBox.ReadOnly = true;
            this.logTextBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical;
            this.logTextBox.Size = new System.Drawing.Size(682, 318);
            this.logTextBox.TabIndex = 9;
            this.logTextBox.Text = StringTable.ao();
            // 
            // LogForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(707, 370);
            this.Controls.Add(this.logTextBox);
            this.Controls.Add(this.closeButton);
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.Cqs();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = StringTable.Cpw();
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.LogForm_FormClosing);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.LogForm_KeyDown);
            this.ResumeLayout(false);
        }
    }
}
