/*
 * A single shared progress window that long operations drive through static methods. CreateDialog
 * replaces any open window, shows the new one modelessly over an owner and can start a one-second
 * elapsed-time display. LogMessage and UpdateProgress may be called from worker threads and
 * marshal their updates onto the window's thread. ShowError turns the window into a modal error
 * report, and CloseCurrent or the close button tears it down. All state sits in static fields, so
 * only one window is current at a time, and ShowError, HideCurrent and ShowCurrent require a
 * current window.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;

using log4net;
using App.Resources;
using System.ComponentModel;
using System.Drawing;

namespace App.CreditorDemands;

public class ProgressDialog : Form
{
    #region Переменные

    // Глобально единственный экземпляр класса для отображения ожидания выполнения операции
    protected static ILog Logger = LogManager.GetLogger(typeof(ProgressDialog));
    /// <summary>
    /// The window every static method acts on. CreateDialog sets it; CloseCurrent and the
    /// FormClosed handler clear it.
    /// </summary>
    private static ProgressDialog current = null;
    /// <summary>
    /// Owner given to CreateDialog; it is activated again whenever the window closes.
    /// </summary>
    private static IWin32Window ownerWindow;

    /// <summary>
    /// Delegate types matching AppendLine and SetProgress, so those methods can be passed to
    /// Control.Invoke.
    /// </summary>
    private delegate void LogLineWriter(ProgressDialog vОкно, string vСтрока);
    private delegate void ProgressUpdater(ProgressDialog vОкно, string vПрофайл, string vОбъект, int vПроцент);

    #endregion

    #region Свойства

    /// <summary>
    /// Used only while the progress panel is shown. StartTimer creates them and CloseCurrent stops
    /// them.
    /// </summary>
    private static Stopwatch stopwatch;
    private static System.Timers.Timer timer;

    #endregion

    #region Поля

    /// <summary>
    /// Exception handed to ShowError and shown when linkLabel1 is clicked.
    /// </summary>
    private System.Exception exception;

    #endregion

    #region Конструкторы

    public ProgressDialog()
    {
        InitializeComponent();
    }

    #endregion

    #region Методы

    #region Внешние методы

    #region Добавление записи в лог

    /// <param name="vСтрока">Содержимое строки</param>
    public static void LogMessage(string vСтрока)
    {
        // Every message is written to the debug log first, so it is recorded even when no window
        // is open.
        ProgressDialog.Logger.Debug(StringTable.CachedString925() + vСтрока);

        if (ProgressDialog.current != null && !ProgressDialog.current.IsDisposed)
        {
            // A call from another thread is marshalled with Invoke, which waits until the line is
            // appended. If the window is disposed between the check and the call, the
            // ObjectDisposedException is only logged.
            if (ProgressDialog.current.InvokeRequired)
                try
                {
                    ProgressDialog.current?.Invoke(new LogLineWriter(AppendLine), new object[] { ProgressDialog.current, vСтрока });
                }
                catch (ObjectDisposedException exc)
                {
                    ProgressDialog.Logger.DebugFormat(StringTable.CachedString926(), exc);
                }
            else
                AppendLine(ProgressDialog.current, vСтрока);
        }
    }

    private static void AppendLine(ProgressDialog vОкно, string vСтрока)
    {
        if (vОкно == null || vОкно.IsDisposed)
            return;

        // A separator precedes every line except the first. Then come the local long time, the
        // CachedString927 text and the message. ScrollToCaret keeps the newest line in view.
        if (vОкно.textBox1.TextLength > 0)
            vОкно.textBox1.AppendText(StringTable.CachedString745());
        vОкно.textBox1.AppendText(System.DateTime.Now.ToLongTimeString());
        vОкно.textBox1.AppendText(StringTable.CachedString927());
        vОкно.textBox1.AppendText(vСтрока);
        vОкно.textBox1.ScrollToCaret();
    }

    /// <summary>
    /// The window is hidden before ShowDialog, because ShowDialog throws InvalidOperationException
    /// on a form that is already visible. It then reveals the error link and close button, stores
    /// the exception, and blocks until the user closes the modal window.
    /// </summary>
    public static void ShowError(IWin32Window vВладелец, string vТекст, System.Exception vИсключение)
    {
        ProgressDialog.current.textBox1.AppendText(StringTable.CachedString745());

        LogMessage(vТекст);
        HideCurrent();
        ProgressDialog.current.linkLabel1.Visible = true;
        ProgressDialog.current.button1.Visible = true;
        ProgressDialog.current.exception = vИсключение;
        ProgressDialog.current.ShowDialog(vВладелец);
    }

    public static void UpdateProgress(string vПрофайл, string vОбъект, int vПроцент)
    {
        if (ProgressDialog.current != null && !ProgressDialog.current.IsDisposed)
        {
            if (ProgressDialog.current.InvokeRequired)
                try
                {
                    ProgressDialog.current?.Invoke(new ProgressUpdater(SetProgress), new object[] { ProgressDialog.current, vПрофайл, vОбъект, vПроцент });
                }
                catch (ObjectDisposedException exc)
                {
                    ProgressDialog.Logger.DebugFormat(StringTable.CachedString928(), exc);
                }
            else
                SetProgress(ProgressDialog.current, vПрофайл, vОбъект, vПроцент);
        }
    }

    private static void SetProgress(ProgressDialog vОкно, string vПрофайл, string vОбъект, int vПроцент)
    {
        if (vОкно == null || vОкно.IsDisposed)
            return;

        vОкно.label4.Text = vПрофайл;
        vОкно.label6.Text = vОбъект;
        // The bar keeps its default 0 to 100 range, so a percentage outside it makes ProgressBar
        // throw ArgumentOutOfRangeException.
        vОкно.progressBar1.Value = vПроцент;
    }

    #endregion Добавление записи в лог

    #region Public методы - доступ к переменным

    public static ProgressDialog GetCurrent()
    {
        return ProgressDialog.current;
    }
    #endregion

    #region Показ формы ожидания

    /// <summary>
    /// The window is shown before the first message is logged, so LogMessage finds it. vЗакр
    /// enables the close button and title-bar box; vПрогресс chooses between the progress panel
    /// with a running timer and a taller text box.
    /// </summary>
    public static ProgressDialog CreateDialog(IWin32Window vВладелец, string vЗаг, string vПредупр, bool vЗакр = true, bool vПрогресс = false)
    {
        CloseCurrent(); //Закрытие, если уже вызвана формы, в противном случае вылетит ошибка

        ProgressDialog.current = new ProgressDialog();
        ProgressDialog.current.textBox1.Clear();
        ProgressDialog.current.Text = vЗаг;

        ShowCurrent(vВладелец);
        LogMessage(vПредупр);

        ProgressDialog.current.button1.Enabled = vЗакр;
        ProgressDialog.current.ControlBox = vЗакр;

        ProgressDialog.ownerWindow = vВладелец;

        SetProgressVisible(vПрогресс);
        return ProgressDialog.current;
    }

    private static void SetProgressVisible(bool vПоказать)
    {
        if (ProgressDialog.current == null)
            return;
        ProgressDialog.current.progressBar1.Visible = vПоказать;
        ProgressDialog.current.panel1.Visible = vПоказать;
        // When the bar and panel are hidden, the text box grows by 35 pixels to fill their space;
        // only a visible panel starts the timer.
        if (vПоказать == true)
            StartTimer();
        else
            ProgressDialog.current.textBox1.Height += 35;
    }

    private static void StartTimer()
    {
        ProgressDialog.stopwatch = new Stopwatch();
        // System.Timers.Timer raises Elapsed on a thread-pool thread, which is why OnTimerElapsed
        // has to hop to the UI thread.
        ProgressDialog.timer = new System.Timers.Timer(1000);
        ProgressDialog.timer.Elapsed += new System.Timers.ElapsedEventHandler(OnTimerElapsed);
        ProgressDialog.stopwatch.Start();
        ProgressDialog.timer.Start();
    }

    /// <summary>
    /// Shows the stopwatch time in label3; it works on a copy of current, skips the tick once the
    /// dialog is gone and routes the label update onto the UI thread.
    /// </summary>
    private static void OnTimerElapsed(object sender, System.EventArgs e)
    {
        ProgressDialog vОкно = ProgressDialog.current;
        if (vОкно == null || vОкно.IsDisposed)
            return;
        // The text is built on the timer thread. BeginInvoke does not wait, so a busy UI thread
        // never holds up the timer.
        string vВремя = ProgressDialog.stopwatch.Elapsed.ToString(StringTable.CachedString929());
        try
        {
            vОкно.BeginInvoke(new MethodInvoker(() =>
            {
                if (!vОкно.IsDisposed)
                    vОкно.label3.Text = vВремя;
            }));
        }
        catch (ObjectDisposedException exc)
        {
            ProgressDialog.Logger.Debug(exc);
        }
        catch (InvalidOperationException exc)
        {
            ProgressDialog.Logger.Debug(exc);
        }
    }

    /// <summary>
    /// Tolerates a missing window and returns current, which may be null.
    /// </summary>
    public static ProgressDialog SetOkEnabled(bool vЗакр = true)
    {
        if (ProgressDialog.current != null)
        {
            ProgressDialog.current.button1.Enabled = vЗакр;
        }
        return ProgressDialog.current;
    }
    /// <summary>
    /// Закрытие выполнения операции
    /// </summary>
    public static void CloseCurrent()
    {
        // Both fields exist only after a dialog with a progress panel, hence the null checks.
        // Disposing the timer stops further ticks.
        ProgressDialog.timer?.Dispose();
        ProgressDialog.stopwatch?.Stop();

        if (ProgressDialog.current != null)
        {
            ProgressDialog.current.Close();
        }
        // Close raises FormClosed, whose handler clears current, so this second check can find
        // current already null.
        if (ProgressDialog.current != null)
        {
            ProgressDialog.current.Dispose();
        }
        ProgressDialog.current = null;
        if (ProgressDialog.ownerWindow != null)
        {
            Form vФорма = ProgressDialog.ownerWindow as Form;
            if (vФорма != null)
            {
                vФорма.Activate();
            }
        }
    }

    /// <summary>
    /// Скрытие выполнения операции
    /// </summary>
    public static void HideCurrent()
    {
        // Requires a current window; with none, current.Hide throws NullReferenceException.
        ProgressDialog.current.Hide();
    }

    /// <summary>
    /// Сделать видимым
    /// </summary>
    public static void ShowCurrent(IWin32Window vВладелец)
    {
        ProgressDialog.current.Show(vВладелец);
    }
    #endregion Public методы - доступ к переменным

    #endregion Внешние методы

    #region Внутренние (private) методы

    /// <summary>
    /// Показ возникшей ошибки
    /// </summary>
    private void linkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
        // The stored exception is null unless ShowError ran.
        App.Grid.MessageDialogs.ShowExceptionDialogOwned(this, exception);
    }

    /// <summary>
    /// Вызываемые действия при закрытии формы
    /// </summary>
    private void ProgressDialog_FormClosed(object sender, FormClosedEventArgs e)
    {
        OnFormClosed();
    }

    /// <summary>
    /// Нажатие кнопки "Закрыть"
    /// </summary>
    private void button1_Click(object sender, System.EventArgs e)
    {
        // button1 also carries DialogResult OK, which ends the modal loop started by ShowError;
        // CloseCurrent additionally releases the timer and the window.
        ProgressDialog.CloseCurrent();
    }

    /// <summary>
    /// Runs on every close, including one from the title-bar box, so current is cleared and the
    /// owner is activated even when CloseCurrent was not called.
    /// </summary>
    private void OnFormClosed()
    {
        if (ProgressDialog.current != null)
        {
            ProgressDialog.current = null;
        }
        if (ProgressDialog.ownerWindow != null)
        {
            Form vФорма = ProgressDialog.ownerWindow as Form;
            if (vФорма != null)
            {
                vФорма.Activate();
            }
        }
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && (components != null))
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    #endregion Внутренние (private) методы

    #endregion Методы

    #region Components Designer generated code

    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;
    /// <summary>
    /// Read-only multi-line log that AppendLine writes to.
    /// </summary>
    private System.Windows.Forms.TextBox textBox1;
    private System.Windows.Forms.Button button1;
    private System.Windows.Forms.LinkLabel linkLabel1;
    private System.Windows.Forms.Panel panel1;
    private System.Windows.Forms.Label label1;
    private System.Windows.Forms.Label label2;
    /// <summary>
    /// SetProgress writes vПрофайл to label4 and vОбъект to label6; OnTimerElapsed writes the
    /// elapsed time to label3.
    /// </summary>
    private System.Windows.Forms.Label label4;
    private System.Windows.Forms.Label label3;
    private System.Windows.Forms.Label label5;
    private System.Windows.Forms.Label label6;
    /// <summary>
    /// Visible only when CreateDialog gets vПрогресс true; SetProgress sets its Value.
    /// </summary>
    private System.Windows.Forms.ProgressBar progressBar1;

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        this.textBox1 = new System.Windows.Forms.TextBox();
        this.button1 = new System.Windows.Forms.Button();
        this.linkLabel1 = new System.Windows.Forms.LinkLabel();
        this.panel1 = new System.Windows.Forms.Panel();
        this.label6 = new System.Windows.Forms.Label();
        this.label5 = new System.Windows.Forms.Label();
        this.label4 = new System.Windows.Forms.Label();
        this.label3 = new System.Windows.Forms.Label();
        this.label2 = new System.Windows.Forms.Label();
        this.label1 = new System.Windows.Forms.Label();
        this.progressBar1 = new System.Windows.Forms.ProgressBar();
        this.panel1.SuspendLayout();
        this.SuspendLayout();
        // 
        // textBox1
        // 
        this.textBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top
            | System.Windows.Forms.AnchorStyles.Bottom)
                    | System.Windows.Forms.AnchorStyles.Left)
                    | System.Windows.Forms.AnchorStyles.Right));
        this.textBox1.BorderStyle = System.Windows.Forms.BorderStyle.None;
        this.textBox1.Font = new System.Drawing.Font(StringTable.bs(), 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
        this.textBox1.Location = new System.Drawing.Point(12, 12);
        this.textBox1.Multiline = true;
        this.textBox1.Name = StringTable.bx();
        this.textBox1.ReadOnly = true;
        this.textBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
        this.textBox1.Size = new System.Drawing.Size(683, 276);
        this.textBox1.TabIndex = 0;
        // 
        // button1
        // 
        this.button1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
        this.button1.DialogResult = System.Windows.Forms.DialogResult.OK;
        this.button1.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
        this.button1.Location = new System.Drawing.Point(500, 335);
        this.button1.Name = StringTable.CachedString793();
        this.button1.Size = new System.Drawing.Size(195, 23);
        this.button1.TabIndex = 1;
        this.button1.Text = StringTable.bv();
        this.button1.UseVisualStyleBackColor = true;
        this.button1.Click += new System.EventHandler(this.button1_Click);
        // 
        // linkLabel1
        // 
        this.linkLabel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
        this.linkLabel1.AutoSize = true;
        this.linkLabel1.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
        this.linkLabel1.Location = new System.Drawing.Point(12, 345);
        this.linkLabel1.Name = StringTable.CachedString930();
        this.linkLabel1.Size = new System.Drawing.Size(174, 13);
        this.linkLabel1.TabIndex = 2;
        this.linkLabel1.TabStop = true;
        this.linkLabel1.Text = StringTable.CachedString931();
        this.linkLabel1.Visible = false;
        this.linkLabel1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabel1_LinkClicked);
        // 
        // panel1
        // 
        this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
        this.panel1.Controls.Add(this.label6);
        this.panel1.Controls.Add(this.label5);
        this.panel1.Controls.Add(this.label4);
        this.panel1.Controls.Add(this.label3);
        this.panel1.Controls.Add(this.label2);
        this.panel1.Controls.Add(this.label1);
        this.panel1.Location = new System.Drawing.Point(12, 294);
        this.panel1.Name = StringTable.CachedString932();
        this.panel1.Size = new System.Drawing.Size(683, 19);
        this.panel1.TabIndex = 5;
        // 
        // label6
        // 
        this.label6.AutoSize = true;
        this.label6.Location = new System.Drawing.Point(600, 0);
        this.label6.Name = StringTable.CachedString933();
        this.label6.Size = new System.Drawing.Size(75, 13);
        this.label6.TabIndex = 5;
        this.label6.Text = StringTable.CachedString934();
        // 
        // label5
        // 
        this.label5.AutoSize = true;
        this.label5.Location = new System.Drawing.Point(485, 0);
        this.label5.Name = StringTable.CachedString935();
        this.label5.Size = new System.Drawing.Size(108, 13);
        this.label5.TabIndex = 4;
        this.label5.Text = StringTable.CachedString936();
        // 
        // label4
        // 
        this.label4.AutoSize = true;
        this.label4.Location = new System.Drawing.Point(355, 0);
        this.label4.Name = StringTable.CachedString805();
        this.label4.Size = new System.Drawing.Size(75, 13);
        this.label4.TabIndex = 3;
        this.label4.Text = StringTable.CachedString934();
        // 
        // label3
        // 
        this.label3.AutoSize = true;
        this.label3.Location = new System.Drawing.Point(106, 0);
        this.label3.Name = StringTable.CachedString937();
        this.label3.Size = new System.Drawing.Size(75, 13);
        this.label3.TabIndex = 2;
        this.label3.Text = StringTable.CachedString934();
        // 
        // label2
        // 
        this.label2.AutoSize = true;
        this.label2.Location = new System.Drawing.Point(243, 0);
        this.label2.Name = StringTable.CachedString938();
        this.label2.Size = new System.Drawing.Size(106, 13);
        this.label2.TabIndex = 1;
        this.label2.Text = StringTable.CachedString939();
        // 
        // label1
        // 
        this.label1.AutoSize = true;
        this.label1.Location = new System.Drawing.Point(3, 0);
        this.label1.Name = StringTable.bT();
        this.label1.Size = new System.Drawing.Size(97, 13);
        this.label1.TabIndex = 0;
        this.label1.Text = StringTable.CachedString940();
        // 
        // progressBar1
        // 
        this.progressBar1.Location = new System.Drawing.Point(12, 314);
        this.progressBar1.Name = StringTable.CachedString941();
        this.progressBar1.Size = new System.Drawing.Size(683, 15);
        this.progressBar1.TabIndex = 6;
        // 
        // Form1
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.ClientSize = new System.Drawing.Size(707, 370);
        this.Controls.Add(this.progressBar1);
        this.Controls.Add(this.panel1);
        this.Controls.Add(this.linkLabel1);
        this.Controls.Add(this.button1);
        this.Controls.Add(this.textBox1);
        this.Cursor = System.Windows.Forms.Cursors.Arrow;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = StringTable.CachedString942();
        this.ShowIcon = false;
        this.ShowInTaskbar = false;
        this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
        this.Text = StringTable.CachedString942();
        this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.ProgressDialog_FormClosed);
        this.panel1.ResumeLayout(false);
        this.panel1.PerformLayout();
        this.ResumeLayout(false);
        this.PerformLayout();

    }
    #endregion
}
