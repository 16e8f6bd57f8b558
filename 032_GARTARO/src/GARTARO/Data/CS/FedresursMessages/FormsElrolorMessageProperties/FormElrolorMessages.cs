/*
 * Shows the stored messages for one procedure's debtor in a grid and can download new ones. On
 * Shown, the procedure details are loaded from the repository by ManprocId and the header fields
 * are filled. Then the message records are read on a delegate thread and passed to the grid
 * through Invoke. The Update button either downloads messages with the access token and reloads
 * the grid, or raises UpdateNotAvailableWarningShow, depending on the flag given to the
 * constructor. Background work runs through BeginInvoke while the UI thread pumps
 * Application.DoEvents until the result completes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using App.Procedures;
using AccountActions;
using Interop.Mimelio;
using OBVEVO.Common;
using OBVEVO.Domain.Efrsb;
using GARTARO.Data.CS.FedresursMessages.LoadFedresursMessages;
using Interop.Mimelio.efrsb;

namespace GARTARO.Data.CS.FedresursMessages.FormsElrolorMessageProperties
{
    public class FormElrolorMessages : Form
    {
        /// <summary>
        /// Replaced on each grid load; the hidden Index cell of every row is an index into this
        /// list, so a row still finds its record after the grid is re-sorted.
        /// </summary>
        private List<FedresursMessageRecord> _messages;
        /// <summary>
        /// Backing delegate for UpdateNotAvailableWarningShow; it is invoked only when updates are
        /// disabled.
        /// </summary>
        private Action _loadDataCallback;
        private readonly string _accessToken;
        private readonly IDbConnection _conn;
        private readonly EfrsbRepository _dao;
        private ProcedureDetails _info;
        /// <summary>
        /// Set from updateEnabled; it chooses between downloading messages and raising the event.
        /// </summary>
        private readonly bool isFounded;
        /// <summary>
        /// Written by DownloadMessages on the background thread before the download starts, and
        /// read afterwards for the status label.
        /// </summary>
        private int revision;
        private IContainer components;

        /// <summary>
        /// The custom accessors keep the handlers in _loadDataCallback.
        /// </summary>
        public event Action UpdateNotAvailableWarningShow
        {
            add { _loadDataCallback += value; }
            remove { _loadDataCallback -= value; }
        }

        /// <summary>
        /// Only ManprocId is known here; DebtorId, ManagerId and the debtor fields are filled when
        /// OnFormShown loads the procedure.
        /// </summary>
        public FormElrolorMessages(IDbConnection conn, Guid manprocId, string token, bool updateEnabled)
        {
            _accessToken = token;
            _conn = conn;
            _dao = new EfrsbRepository(conn);
            _info = new ProcedureDetails {ManprocId = manprocId};
            isFounded = updateEnabled;
            InitializeComponent();
        }

        /// <summary>
        /// MultiSelect is off, so at most one row is selected. For example, a row whose hidden
        /// Index cell holds "3" opens _messages[3] in a modal dialog, whatever the current sort
        /// order.
        /// </summary>
        private void OpenSelectedMessage()
        {
            var view = dataGridView.SelectedRows;
            if (view != null && view.Count > 0)
            {
                var rowIndex = Convert.ToInt32(view[0].Cells[0].Value);
                var info = _messages[rowIndex];
                var form = new FormElrolorMessage();
                form.LoadData(info);
                form.ShowDialog(this);
            }
        }

        /// <summary>
        /// Downloading must finish before the reload, so the grid reflects what the loader just
        /// stored.
        /// </summary>
        private void OnUpdateClick(object sender, EventArgs e)
        {
            if (isFounded)
            {
                Cursor = Cursors.WaitCursor;
                var download = new AsyncCallback(DownloadMessages);
                var downloadResult = download.BeginInvoke(null, null, null);
                while (!downloadResult.IsCompleted)
                {
                    Application.DoEvents();
                }
                try
                {
                    // EndInvoke rethrows here, on the UI thread, any exception thrown by
                    // DownloadMessages; in that case the cursor is reset and the reload is
                    // skipped.
                    download.EndInvoke(downloadResult);
                }
                catch (Exception exDownload)
                {
                    Cursor = Cursors.Arrow;
                    Alert.Error(this, exDownload.Message, exDownload);
                    return;
                }
                // LoadMessages reports its own errors, so this result is only polled for
                // completion and never ended.
                var updateResult = new AsyncCallback(LoadMessages).BeginInvoke(null, null, null);
                while (!updateResult.IsCompleted)
                {
                    Application.DoEvents();
                }
                Cursor = Cursors.Arrow;
                // The label shows the local time and the revision read before the download
                // started.
                labelProgress.Text = string.Format("{0} запросили ревизии >{1}", DateTime.Now.ToLocalTime(), revision);
            }
            else
            {
                // With updates disabled the subscribers are notified instead; with no subscribers
                // nothing happens.
                _loadDataCallback?.Invoke();
            }
        }

        /// <summary>
        /// Runs on a background thread, so it touches only the repository and the loader, not any
        /// control.
        /// </summary>
        private void DownloadMessages(IAsyncResult result)
        {
            revision = _dao.GetLastRevision(_info.DebtorId);
            var loader = new FedresursMessageLoader(_conn);
            loader.LoadMessages(_info.DebtorId, _info.ManagerId, _accessToken);
        }

        private void OnOpenClick(object sender, EventArgs e)
        {
            OpenSelectedMessage();
        }

        /// <summary>
        /// Load fires before Shown, so these boxes are still empty and their captions start hidden;
        /// OnLoadDebtorInfo shows them again for non-empty values.
        /// </summary>
        private void OnFormLoad(object sender, EventArgs e)
        {
            labelProgress.Text = "";
            if (string.IsNullOrEmpty(txtInn.Text))
            {
                lblInnCaption.Visible = false;
            }
            if (string.IsNullOrEmpty(txtOgrn.Text))
            {
                lblOgrnCaption.Visible = false;
            }
            if (string.IsNullOrEmpty(txtSnils.Text))
            {
                lblSnilsCaption.Visible = false;
            }
            if (string.IsNullOrEmpty(txtJudgeName.Text))
            {
                lblJudgeCaption.Visible = false;
            }
        }

        /// <summary>
        /// Column 1 is PublishDate. Its values are parsed back from their text to DateTime, so the
        /// order follows the dates rather than the strings; other columns keep the default
        /// comparison.
        /// </summary>
        private void OnSortCompare(object sender, DataGridViewSortCompareEventArgs e)
        {
            if (e.Column.Index == 1)
            {
                var first = DateTime.Parse(e.CellValue1.ToString());
                var second = DateTime.Parse(e.CellValue2.ToString());
                e.SortResult = first.CompareTo(second);
                e.Handled = true;
            }
        }

        private void OnCellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            OpenSelectedMessage();
        }

        /// <summary>
        /// The order matters: the procedure must be loaded first, because OnLoadDebtorInfo and
        /// LoadMessages read its DebtorInn, DebtorId and other fields.
        /// </summary>
        private void OnFormShown(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;
            try
            {
                _info = _dao.LoadProcedure(_info.ManprocId);
            }
            catch (Exception loadInfoException)
            {
                Alert.Error(this, loadInfoException.Message, loadInfoException);
                Close();
            }
            OnLoadDebtorInfo(_info);
            var loadDataResult = new AsyncCallback(LoadMessages).BeginInvoke(null, null, null);
            while (!loadDataResult.IsCompleted)
            {
                Application.DoEvents();
            }
            Cursor = Cursors.Arrow;
        }

        /// <summary>
        /// Runs on a background thread; rows are added through Invoke because the grid belongs to
        /// the UI thread.
        /// </summary>
        private void LoadMessages(IAsyncResult result)
        {
            try
            {
                var messages = _dao.LoadMessages(_info.DebtorId);
                Invoke(new Action<List<FedresursMessageRecord>>(LoadMessagesToGrid), messages);
            }
            catch (Exception exLoadMessages)
            {
                Alert.Error(this, exLoadMessages.Message, exLoadMessages);
            }
        }

        /// <summary>
        /// Each Index cell stores the record's position in the list before sorting. After the loop
        /// the grid is sorted by date descending, so the newest message comes first while each row
        /// still points to its own record.
        /// </summary>
        private void LoadMessagesToGrid(List<FedresursMessageRecord> messages)
        {
            labelProgress.Text = "";
            _messages = messages;
            dataGridView.Rows.Clear();
            var index = 0;
            foreach (var message in messages)
            {
                var row = dataGridView.Rows.Add();
                var cells = dataGridView.Rows[row].Cells;
                cells["Index"].Value = (index++).ToString();
                cells["PublishDate"].Value = message.PublishDate;
                cells["MessageType"].Value = MessageInfo.ResolveMessageType(message.MessageType);
                cells["efrsb_number"].Value = message.MessageNumber;
            }
            // The format only affects display; the cell still holds the original PublishDate
            // value.
            dataGridView.Columns["PublishDate"].DefaultCellStyle.Format = @"dd.MM.yyyy";
            dataGridView.Sort(dataGridView.Columns["PublishDate"], ListSortDirection.Descending);
        }

        /// <summary>
        /// Each caption and box is shown only when its value is non-empty, so a debtor without
        /// SNILS, for example, shows no SNILS row.
        /// </summary>
        private void OnLoadDebtorInfo(ProcedureDetails info)
        {
            txtInn.Text = info.DebtorInn;
            lblInnCaption.Visible = !string.IsNullOrEmpty(info.DebtorInn);
            txtInn.Visible = !string.IsNullOrEmpty(info.DebtorInn);
            txtOgrn.Text = info.DebtorOgrn;
            lblOgrnCaption.Visible = !string.IsNullOrEmpty(info.DebtorOgrn);
            txtOgrn.Visible = !string.IsNullOrEmpty(info.DebtorOgrn);
            txtSnils.Text = info.DebtorSnils;
            lblSnilsCaption.Visible = !string.IsNullOrEmpty(info.DebtorSnils);
            txtSnils.Visible = !string.IsNullOrEmpty(info.DebtorSnils);
            txtCaseNumber.Text = info.CaseNumber;
            lblCaseNumberCaption.Visible = !string.IsNullOrEmpty(info.CaseNumber);
            txtCaseNumber.Visible = !string.IsNullOrEmpty(info.CaseNumber);
            txtJudgeName.Text = info.JudgeName;
            lblJudgeCaption.Visible = !string.IsNullOrEmpty(info.JudgeName);
            txtJudgeName.Visible = !string.IsNullOrEmpty(info.JudgeName);
        }

        protected override void Dispose(bool disposing)
        {
            // components is disposed only on an explicit Dispose call and only when it was
            // created.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormElrolorMessages));
            this.buttonUpdate = new System.Windows.Forms.Button();
            this.dataGridView = new System.Windows.Forms.DataGridView();
            this.columnIndex = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columnPublishDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columMsgType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columnEfrsbNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.labelProgress = new System.Windows.Forms.Label();
            this.buttonClose = new System.Windows.Forms.Button();
            this.buttonOpen = new System.Windows.Forms.Button();
            this.lblSnilsCaption = new System.Windows.Forms.Label();
            this.lblOgrnCaption = new System.Windows.Forms.Label();
            this.lblInnCaption = new System.Windows.Forms.Label();
            this.textBoxDebtorName = new System.Windows.Forms.TextBox();
            this.labelDebtor = new System.Windows.Forms.Label();
            this.lblJudgeCaption = new System.Windows.Forms.Label();
            this.lblCaseNumberCaption = new System.Windows.Forms.Label();
            this.txtOgrn = new System.Windows.Forms.TextBox();
            this.txtSnils = new System.Windows.Forms.TextBox();
            this.txtInn = new System.Windows.Forms.TextBox();
            this.txtJudgeName = new System.Windows.Forms.TextBox();
            this.txtCaseNumber = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // buttonUpdate
            // 
            this.buttonUpdate.Location = new System.Drawing.Point(93, 109);
            this.buttonUpdate.Name = "buttonUpdate";
            this.buttonUpdate.Size = new System.Drawing.Size(75, 23);
            this.buttonUpdate.TabIndex = 8;
            this.buttonUpdate.Text = "Обновить";
            this.buttonUpdate.UseVisualStyleBackColor = true;
            this.buttonUpdate.Click += new System.EventHandler(this.OnUpdateClick);
            // 
            // dataGridView
            // 
            this.dataGridView.AllowUserToAddRows = false;
            this.dataGridView.AllowUserToDeleteRows = false;
            this.dataGridView.AllowUserToResizeColumns = false;
            this.dataGridView.AllowUserToResizeRows = false;
            this.dataGridView.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.columnIndex,
            this.columnPublishDate,
            this.columMsgType,
            this.columnEfrsbNumber});
            this.dataGridView.Location = new System.Drawing.Point(12, 136);
            this.dataGridView.MultiSelect = false;
            this.dataGridView.Name = "dataGridView";
            this.dataGridView.ReadOnly = true;
            this.dataGridView.RowHeadersVisible = false;
            this.dataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.dataGridView.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.dataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridView.Size = new System.Drawing.Size(760, 413);
            this.dataGridView.TabIndex = 1;
            this.dataGridView.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnCellDoubleClick);
            // 
            // columnIndex
            // 
            this.columnIndex.HeaderText = "Index";
            this.columnIndex.Name = "Index";
            this.columnIndex.ReadOnly = true;
            this.columnIndex.Visible = false;
            // 
            // columnPublishDate
            // 
            this.columnPublishDate.HeaderText = "Дата публикации";
            this.columnPublishDate.Name = "PublishDate";
            this.columnPublishDate.ReadOnly = true;
            this.columnPublishDate.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.columnPublishDate.Width = 120;
            // 
            // columMsgType
            // 
            this.columMsgType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.columMsgType.HeaderText = "Тип сообщения";
            this.columMsgType.Name = "MessageType";
            this.columMsgType.ReadOnly = true;
            // 
            // columnEfrsbNumber
            // 
            this.columnEfrsbNumber.HeaderText = "номер сообщения";
            this.columnEfrsbNumber.Name = "efrsb_number";
            this.columnEfrsbNumber.ReadOnly = true;
            this.columnEfrsbNumber.Width = 130;
            // 
            // labelProgress
            // 
            this.labelProgress.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.labelProgress.ForeColor = System.Drawing.Color.ForestGreen;
            this.labelProgress.Location = new System.Drawing.Point(176, 112);
            this.labelProgress.Name = "labelProgress";
            this.labelProgress.Size = new System.Drawing.Size(596, 21);
            this.labelProgress.TabIndex = 15;
            this.labelProgress.Text = "Обновление";
            // 
            // buttonClose
            // 
            this.buttonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonClose.Location = new System.Drawing.Point(537, 407);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.TabIndex = 14;
            this.buttonClose.Text = "Закрыть";
            this.buttonClose.UseVisualStyleBackColor = true;
            // 
            // buttonOpen
            // 
            this.buttonOpen.Location = new System.Drawing.Point(12, 109);
            this.buttonOpen.Name = "buttonOpen";
            this.buttonOpen.Size = new System.Drawing.Size(75, 23);
            this.buttonOpen.TabIndex = 9;
            this.buttonOpen.Text = "Открыть";
            this.buttonOpen.UseVisualStyleBackColor = true;
            this.buttonOpen.Click += new System.EventHandler(this.OnOpenClick);
            // 
            // lblSnilsCaption
            // 
            this.lblSnilsCaption.AutoSize = true;
            this.lblSnilsCaption.Location = new System.Drawing.Point(260, 40);
            this.lblSnilsCaption.Name = "lblSnilsCaption";
            this.lblSnilsCaption.Size = new System.Drawing.Size(46, 13);
            this.lblSnilsCaption.TabIndex = 23;
            this.lblSnilsCaption.Text = "СНИЛС:";
            // 
            // lblOgrnCaption
            // 
            this.lblOgrnCaption.AutoSize = true;
            this.lblOgrnCaption.Location = new System.Drawing.Point(46, 65);
            this.lblOgrnCaption.Name = "lblOgrnCaption";
            this.lblOgrnCaption.Size = new System.Drawing.Size(38, 13);
            this.lblOgrnCaption.TabIndex = 21;
            this.lblOgrnCaption.Text = "ОГРН:";
            // 
            // lblInnCaption
            // 
            this.lblInnCaption.AutoSize = true;
            this.lblInnCaption.Location = new System.Drawing.Point(52, 40);
            this.lblInnCaption.Name = "lblInnCaption";
            this.lblInnCaption.Size = new System.Drawing.Size(32, 13);
            this.lblInnCaption.TabIndex = 18;
            this.lblInnCaption.Text = "ИНН:";
            // 
            // textBoxDebtorName
            // 
            this.textBoxDebtorName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxDebtorName.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxDebtorName.HideSelection = false;
            this.textBoxDebtorName.Location = new System.Drawing.Point(86, 15);
            this.textBoxDebtorName.Name = "textBoxDebtorName";
            this.textBoxDebtorName.ReadOnly = true;
            this.textBoxDebtorName.Size = new System.Drawing.Size(686, 14);
            this.textBoxDebtorName.TabIndex = 100;
            // 
            // labelDebtor
            // 
            this.labelDebtor.AutoSize = true;
            this.labelDebtor.Location = new System.Drawing.Point(27, 15);
            this.labelDebtor.Name = "labelDebtor";
            this.labelDebtor.Size = new System.Drawing.Size(57, 13);
            this.labelDebtor.TabIndex = 17;
            this.labelDebtor.Text = "Должник:";
            // 
            // lblJudgeCaption
            // 
            this.lblJudgeCaption.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblJudgeCaption.AutoSize = true;
            this.lblJudgeCaption.Location = new System.Drawing.Point(496, 65);
            this.lblJudgeCaption.Name = "lblJudgeCaption";
            this.lblJudgeCaption.Size = new System.Drawing.Size(43, 13);
            this.lblJudgeCaption.TabIndex = 25;
            this.lblJudgeCaption.Text = "Судья:";
            // 
            // lblCaseNumberCaption
            // 
            this.lblCaseNumberCaption.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblCaseNumberCaption.AutoSize = true;
            this.lblCaseNumberCaption.Location = new System.Drawing.Point(469, 40);
            this.lblCaseNumberCaption.Name = "lblCaseNumberCaption";
            this.lblCaseNumberCaption.Size = new System.Drawing.Size(70, 13);
            this.lblCaseNumberCaption.TabIndex = 29;
            this.lblCaseNumberCaption.Text = "Номер дела:";
            // 
            // txtOgrn
            // 
            this.txtOgrn.BackColor = System.Drawing.SystemColors.Control;
            this.txtOgrn.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtOgrn.Location = new System.Drawing.Point(86, 65);
            this.txtOgrn.Name = "txtOgrn";
            this.txtOgrn.Size = new System.Drawing.Size(124, 14);
            this.txtOgrn.TabIndex = 102;
            // 
            // txtSnils
            // 
            this.txtSnils.BackColor = System.Drawing.SystemColors.Control;
            this.txtSnils.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtSnils.Location = new System.Drawing.Point(308, 40);
            this.txtSnils.Name = "txtSnils";
            this.txtSnils.Size = new System.Drawing.Size(124, 14);
            this.txtSnils.TabIndex = 103;
            // 
            // txtInn
            // 
            this.txtInn.BackColor = System.Drawing.SystemColors.Control;
            this.txtInn.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtInn.Location = new System.Drawing.Point(86, 40);
            this.txtInn.Name = "txtInn";
            this.txtInn.Size = new System.Drawing.Size(124, 14);
            this.txtInn.TabIndex = 101;
            // 
            // txtJudgeName
            // 
            this.txtJudgeName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtJudgeName.BackColor = System.Drawing.SystemColors.Control;
            this.txtJudgeName.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtJudgeName.Location = new System.Drawing.Point(541, 65);
            this.txtJudgeName.Name = "txtJudgeName";
            this.txtJudgeName.Size = new System.Drawing.Size(231, 14);
            this.txtJudgeName.TabIndex = 105;
            // 
            // txtCaseNumber
            // 
            this.txtCaseNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtCaseNumber.BackColor = System.Drawing.SystemColors.Control;
            this.txtCaseNumber.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtCaseNumber.Location = new System.Drawing.Point(541, 40);
            this.txtCaseNumber.Name = "txtCaseNumber";
            this.txtCaseNumber.Size = new System.Drawing.Size(231, 14);
            this.txtCaseNumber.TabIndex = 104;
            // 
            // FormElrolorMessages
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 561);
            this.Controls.Add(this.txtCaseNumber);
            this.Controls.Add(this.txtJudgeName);
            this.Controls.Add(this.txtInn);
            this.Controls.Add(this.txtSnils);
            this.Controls.Add(this.txtOgrn);
            this.Controls.Add(this.lblCaseNumberCaption);
            this.Controls.Add(this.lblJudgeCaption);
            this.Controls.Add(this.lblSnilsCaption);
            this.Controls.Add(this.lblOgrnCaption);
            this.Controls.Add(this.lblInnCaption);
            this.Controls.Add(this.textBoxDebtorName);
            this.Controls.Add(this.labelDebtor);
            this.Controls.Add(this.buttonUpdate);
            this.Controls.Add(this.dataGridView);
            this.Controls.Add(this.labelProgress);
            this.Controls.Add(this.buttonClose);
            this.Controls.Add(this.buttonOpen);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(640, 480);
            this.Name = "FormElrolorMessages";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Объявления в ЕФРСБ";
            this.Load += new System.EventHandler(this.OnFormLoad);
            this.Shown += new System.EventHandler(this.OnFormShown);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private Button buttonUpdate;
        private DataGridView dataGridView;
        private Label labelProgress;
        private Button buttonClose;
        private Button buttonOpen;
        private Label lblSnilsCaption;
        private Label lblOgrnCaption;
        private Label lblInnCaption;
        public TextBox textBoxDebtorName;
        private Label labelDebtor;
        private DataGridViewTextBoxColumn columnIndex;
        private DataGridViewTextBoxColumn columnPublishDate;
        private DataGridViewTextBoxColumn columMsgType;
        private DataGridViewTextBoxColumn columnEfrsbNumber;
        private Label lblJudgeCaption;
        private Label lblCaseNumberCaption;
        public TextBox txtOgrn;
        public TextBox txtSnils;
        public TextBox txtInn;
        public TextBox txtJudgeName;
        public TextBox txtCaseNumber;
    }
}
