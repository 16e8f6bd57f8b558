/*
 * Provides a log window behind IDocumentSession: callers on any thread can open it, set its title,
 * log timestamped lines, and hide, activate or close it. Each public call goes through invoke,
 * which runs the work on the UI thread with Control.Invoke and swallows failures, logging all
 * except ObjectDisposedException. ensureInvoked throws when no window handle exists, while
 * ensureInvokedv only returns false. Both guards refuse once the form is disposing or disposed.
 * Finished is raised when the form closes with reason UserClosing.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using App.CreditorDemands;
using App.Resources;

namespace App.Views3
{
    public  class LogForm:Form,IDocumentSession, IDisposable
    {
        public event Action Finished;

        protected static log4net.ILog Logger = log4net.LogManager.GetLogger(typeof(LogForm));

        /// <summary>
        /// Private so instances come only from Create, typed as IDocumentSession.
        /// </summary>
        private LogForm()
        {
            InitializeAuto();
        }
        public static IDocumentSession Create()
        {
            return new LogForm();
        }
        /// <summary>
        /// A call to Open(title) binds to this overload, because C# prefers an exact match over one
        /// with optional parameters; it throws if the form has no handle yet.
        /// </summary>
        public void Open(string title)
        {
            if (!ensureInvoked()) return;
            Action<string> handler = new Action<string>(setTitleInternal);
            invoke(handler, title);
        }

        /// <summary>
        /// Show creates the window handle, so it has to come before the other calls, whose
        /// ensureInvoked check would otherwise throw; a null owner shows the form unowned.
        /// </summary>
        public void Open(string title, bool canCancelWizard = true, IWin32Window means = null)
        {
            if (Disposing || IsDisposed)
            {
                return;
            }
            Show(means);
            Open(title);
            // canCancelWizard goes to SetDirty, which enables or disables the close button and the
            // title bar's control box together.
            SetDirty(canCancelWizard);
            doRestore();
        }

        public void SetDirty(bool enable)
        {
            if (!ensureInvoked()) return;
            Action<bool> handler = new Action<bool>(setCancellabilityInternal);
            invoke(handler, enable);
        }

        /// <summary>
        /// Unlike Open and SetDirty, this method, Close2, Flush and doRestore use the non-throwing
        /// guard, so calls made before the handle exists or after disposal are dropped silently.
        /// </summary>
        public void Save(string msg)
        {
            if (!ensureInvokedv()) return;
            Action<string> al = new Action<string>(logMessageInternal);
            invoke(al, msg);
        }

        public void Close2()
        {
            if (!ensureInvokedv()) return;
            Action handler = new Action(doClose);
            invoke(handler);
        }

        public void Flush()
        {
            if (!ensureInvokedv()) return;
            Action handler = new Action(hideInternal);
            invoke(handler);
        }

        void doRestore()
        {
            if (!ensureInvokedv()) return;
            Action handler = new Action(activateInternal);
            invoke(handler);
        }

        /// <summary>
        /// Rechecks the guard because the form may close between a caller's check and this point.
        /// Invoke runs the handler directly on the UI thread, and otherwise blocks until it has run
        /// there. Disposal races return null quietly; other errors are logged with the handler's
        /// method name and also return null.
        /// </summary>
        object invoke(Delegate handler, params object[] args)
        {
            if (!ensureInvokedv()) return null;
            try
            {
                return Invoke(handler, args);
            }
            catch (ObjectDisposedException)
            {
                return null;
            }
            catch (System.Exception ex)
            {
                Logger.Error( StringTable.InvokeErrorPrefix() + handler.Method.Name + StringTable.InvokeErrorSuffix() , ex );
                return null;
            }
        }

        /// <summary>
        /// Throws InvalidOperationException when no window handle exists, and returns false once
        /// the form is disposing or disposed.
        /// </summary>
        bool ensureInvoked()
        {
            if (IsHandleCreated == false)
            {
                throw new InvalidOperationException( StringTable.HandleRequiredMessage() );
            }

            return (Disposing == false && IsDisposed == false);
        }
        bool ensureInvokedv()
        {
            return (IsHandleCreated == true && Disposing == false && IsDisposed == false);
        }
        private void cancelButton_Click(object sender, System.EventArgs e)
        {
            Close();
        }
 
        /// <summary>
        /// Finished fires only for CloseReason.UserClosing; closing for other reasons, such as
        /// application exit or Windows shutdown, does not raise it.
        /// </summary>
        void LogForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {                
                    Finished?.Invoke();
            }            
        }
        
        /// <summary>
        /// Disposes the designer container when managed resources are being released, then defers
        /// to the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }        

        private void setTitleInternal(string title)
        {
            this.Text = title;
        }

        /// <summary>
        /// Disabling also removes the control box, so the window cannot be closed from the title
        /// bar either.
        /// </summary>
        private void setCancellabilityInternal(bool enable)
        {
            cancelButton.Enabled = enable;
            this.ControlBox = enable;
        }

        /// <summary>
        /// Each line is the local time of day, a string-table separator, the message and a newline,
        /// after which the box scrolls to its caret.
        /// </summary>
        private void logMessageInternal(string message)
        {
            log.AppendText(System.DateTime.Now.ToLongTimeString());
            log.AppendText(StringTable.CachedString927());
            log.AppendText(message);
            log.AppendText(Environment.NewLine);
            log.ScrollToCaret();
        }

        void hideInternal()
        {
            Hide();
        }

        void activateInternal()
        {
            Activate();
        }

        private void doClose()
        {
            this.Close();
            
        }
        
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private TextBox log;
        private Button cancelButton;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeAuto()
        {
            // Lays out a read-only multiline log that fills the window, plus a close button
            // anchored bottom-right whose click closes the form; FormClosed is wired here to raise
            // Finished.
            this.log = new System.Windows.Forms.TextBox();
            this.cancelButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // log
            // 
            this.log.Anchor =
                ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.log.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.log.Font = new System.Drawing.Font(StringTable.FontName(), 11.25F, System.Drawing.FontStyle.Regular,
                                                    System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.log.Location = new System.Drawing.Point(12, 12);
            this.log.Multiline = true;
            this.log.Name = StringTable.LogControlName();
            this.log.ReadOnly = true;
            this.log.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.log.Size = new System.Drawing.Size(683, 247);
            this.log.TabIndex = 0;
            // 
            // cancelButton
            // 
            this.cancelButton.Anchor =
                ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.cancelButton.Font = new System.Drawing.Font(StringTable.FontName(), 8.25F, System.Drawing.FontStyle.Regular,
                                                              System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.cancelButton.Location = new System.Drawing.Point(500, 268);
            this.cancelButton.Name = StringTable.CachedString793();
            this.cancelButton.Size = new System.Drawing.Size(195, 23);
            this.cancelButton.TabIndex = 1;
            this.cancelButton.Text = StringTable.CloseButtonText();
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
            // 
            // LogForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(707, 303);            
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.log);
            this.Cursor = System.Windows.Forms.Cursors.Arrow;            
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.FormName();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = StringTable.CachedString942();
            this.FormClosed +=new FormClosedEventHandler(this.LogForm_FormClosed);            
            
            this.ResumeLayout(false);
            this.PerformLayout();
        }
	}
}
