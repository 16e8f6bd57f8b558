/*
 * A progress window used through the IProgress2 interface: Create builds it, ShowForm shows it,
 * and each later call reaches the UI thread through InvokeFormAction. Each public method first
 * checks that the window handle exists and the form is not disposed. SetTitle and SetCancellable
 * throw if the handle is missing, while the others quietly do nothing. When the user closes the
 * window, handlers added to Cancelled run.
 */
using log4net;
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using Xceed.SmartUI;
using Xceed.SmartUI.UIStyle;

namespace OBVEVO.Common.CS
{
    public class Progress2 : Form, IProgress2
    {
        protected static ILog _log = LogManager.GetLogger(typeof(Progress2));

        /// <summary>
        /// Backing delegate of Cancelled, invoked from Progress_FormClosed.
        /// </summary>
        private Action ca;

        private System.ComponentModel.IContainer components = null;
        private TextBox txtLog;
        private Button btnClose;

        public event Action Cancelled
        {
            // Adds without a lock: it combines the new handler with the current list and publishes
            // the result with CompareExchange. If another thread changed ca in between, the
            // returned value differs and the loop retries with the newer list, so no handler is
            // lost.
            add
            {
                var handler = ca;
                Action oldHandler;
                do
                {
                    oldHandler = handler;
                    Action value2 = (Action)Delegate.Combine(oldHandler, value);
                    handler = Interlocked.CompareExchange(ref ca, value2, oldHandler);
                }
                while (handler != oldHandler);
            }
            // Same retry loop as add, using Delegate.Remove.
            remove
            {
                var handler = ca;
                Action oldHandler;
                do
                {
                    oldHandler = handler;
                    Action value2 = (Action)Delegate.Remove(oldHandler, value);
                    handler = Interlocked.CompareExchange(ref ca, value2, oldHandler);
                }
                while (handler != oldHandler);
            }
        }

        /// <summary>
        /// Private, so instances come only from Create, which returns the interface.
        /// </summary>
        private Progress2()
        {
            InitializeComponent();
        }

        public static IProgress2 Create()
        {
            return new Progress2();
        }

        public void SetTitle(string title)
        {
            if (!validateIHandle())
            {
                return;
            }

            Action<string> action = this.SetTitleCore;
            InvokeFormAction(action, title);
        }

        private void SetTitleCore(string text)
        {
            Text = text;
        }

        /// <summary>
        /// Show(owner) creates the handle first, which SetTitle and SetCancellable require. A
        /// disposed form is left alone.
        /// </summary>
        public void ShowForm(string title, bool cancellable = true, IWin32Window owner = null)
        {
            if (Disposing || IsDisposed)
            {
                return;
            }

            Show(owner);

            SetTitle(title);
            SetCancellable(cancellable);
            ActivateForm();
        }

        public void SetCancellable(bool cancellable)
        {
            if (!validateIHandle())
            {
                return;
            }

            Action<bool> action = this.SetCancellableCore;
            InvokeFormAction(action, cancellable);
        }

        private void SetCancellableCore(bool cancellable)
        {
            btnClose.Enabled = cancellable;
            ControlBox = cancellable;
        }

        /// <summary>
        /// Ignored silently before the form is shown or after it is disposed.
        /// </summary>
        public void AddMessageToLog(string message)
        {
            if (!validateFormThreshold())
            {
                return;
            }

            Action<string> action = this.AddMessageToLogCore;
            InvokeFormAction(action, message);
        }

        /// <summary>
        /// Each entry is time, four spaces, the message and a newline, for example "14:03:07
        /// Done".
        /// </summary>
        private void AddMessageToLogCore(string message)
        {
            txtLog.AppendText(DateTime.Now.ToLongTimeString());
            txtLog.AppendText("    ");
            txtLog.AppendText(message);
            txtLog.AppendText(Environment.NewLine);
            txtLog.ScrollToCaret();
        }

        public void CloseForm()
        {
            if (!validateFormThreshold())
            {
                return;
            }

            Action action = this.CloseFormCore;
            InvokeFormAction(action);
        }

        private void CloseFormCore()
        {
            Close();
        }

        public void HideForm()
        {
            if (!validateFormThreshold())
            {
                return;
            }

            Action action = this.HideFormCore;
            InvokeFormAction(action);
        }

        private void HideFormCore()
        {
            Hide();
        }

        private void ActivateForm()
        {
            if (!validateFormThreshold())
            {
                return;
            }

            Action action = this.ActivateFormCore;
            InvokeFormAction(action);
        }

        private void ActivateFormCore()
        {
            Activate();
        }

        /// <summary>
        /// Runs method on the UI thread and waits for it. A form disposed in the meantime yields
        /// null silently. Any other failure is logged under the method's name and also yields null,
        /// so callers never see the exception.
        /// </summary>
        private object InvokeFormAction(Delegate method, params object[] args)
        {
            if (!validateFormThreshold())
            {
                return null;
            }

            try
            {
                return Invoke(method, args);
            }
            catch (ObjectDisposedException)
            {
                return null;
            }
            catch (Exception e)
            {
                _log.Error($"IProgress2 - Произошла ошибка при вызове метода {method.Method.Name}.", e);
                return null;
            }
        }

        /// <exception cref="InvalidOperationException">Была сделана попытка взаимодействия с недоступной ручкой формы <c>Handle</c>. Вызывайте метод <c>IProgress2</c> только после того как форма отобразится на экране.</exception>
        private bool validateIHandle()
        {
            // Throws instead of returning false, unlike validateFormThreshold.
            if (!IsHandleCreated)
            {
                throw new InvalidOperationException("Данное действие доступно только после того как форма отобразится на экране.");
            }

            return !Disposing && !IsDisposed;
        }

        /// <summary>
        /// The check that does not throw: it is true only once the handle exists and the form is
        /// neither disposing nor disposed.
        /// </summary>
        private bool validateFormThreshold()
        {
            return IsHandleCreated && !Disposing && !IsDisposed;
        }

        private void CloseButton_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void Progress_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Cancelled runs only for CloseReason.UserClosing; closes for other reasons do not
            // notify handlers.
            if (e.CloseReason == CloseReason.UserClosing)
            {
                ca?.Invoke();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Places the log box above the close button. The button's DialogResult is OK, but its
        /// click handler closes the form directly.
        /// </summary>
        private void InitializeComponent()
        {
            txtLog = new TextBox();
            btnClose = new Button();
            SuspendLayout();
            // 
            // txtLog
            // 
            txtLog.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            txtLog.BorderStyle = BorderStyle.None;
            txtLog.Font = new Font("Tahoma", 11.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            txtLog.Location = new Point(12, 12);
            txtLog.Multiline = true;
            txtLog.Name = "txtLog";
            txtLog.ReadOnly = true;
            txtLog.ScrollBars = ScrollBars.Vertical;
            txtLog.Size = new Size(683, 247);
            txtLog.TabIndex = 0;
            // 
            // btnClose
            // 
            btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnClose.DialogResult = DialogResult.OK;
            btnClose.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            btnClose.Location = new Point(500, 268);
            btnClose.Name = "btnClose";
            btnClose.Size = new Size(195, 23);
            btnClose.TabIndex = 1;
            btnClose.Text = "Закрыть";
            btnClose.UseVisualStyleBackColor = true;
            btnClose.Click += new EventHandler(CloseButton_Click);
            // 
            // Progress2
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(707, 303);
            Controls.Add(btnClose);
            Controls.Add(txtLog);
            Cursor = Cursors.Arrow;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "Progress2";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Progress";
            FormClosed += new FormClosedEventHandler(Progress_FormClosed);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
