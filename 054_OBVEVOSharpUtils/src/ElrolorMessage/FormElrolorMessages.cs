/*
 * A Windows Forms dialog that lists stored announcement records in a grid, fetches newer ones
 * through a remote client, and hands additions and deletions to its host through events. The host
 * passes the token to the constructor, sets ManagerInn and the public text boxes, and calls
 * DataLoad with the records it already has. DataLoad fills the grid and keeps the list in
 * _dataLoaded. The update button asks the client for revisions newer than the highest one held,
 * keeps only records whose publisher INN equals ManagerInn, raises OnNewMessages and appends them.
 * Opening or deleting a row maps it back to _dataLoaded through the hidden Index column.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using System;
using System.Text;
using System.Configuration;
using System.ComponentModel;
using System.Drawing;
using Interop.Mimelio.efrsb;
using OBVEVO.Common.CS;

namespace OBVEVO.SharpUtils.ElrolorMessage
{
    /// <summary>
    /// Просмотр объявлении с сайта Федресурс и Приватных объявлений
    /// </summary>
    public class FormElrolorMessages : Form
    {
        /// <summary>
        /// Records behind the grid, in the order the hidden Index column refers to; fetched records
        /// are appended at the end.
        /// </summary>
        private List<ElrolorMessageRecord> _dataLoaded;

        public delegate void DelegateElrolorAddnewMessage(List<ElrolorMessageRecord> messages);
        /// <summary>
        /// Raised by _getNewMessages with the filtered new records, before they are appended to
        /// _dataLoaded.
        /// </summary>
        public event DelegateElrolorAddnewMessage OnNewMessages;
        public delegate void DelegateElrolorDeletenewMessage(ElrolorMessageRecord messages);
        /// <summary>
        /// Raised only after the user confirms deletion; the form itself removes nothing from
        /// _dataLoaded or the grid.
        /// </summary>
        public event DelegateElrolorDeletenewMessage OnDeleteMessage;

        private string managerInn;
        /// <summary>
        /// Compared with the publisher INN of each fetched record; only records that match are
        /// kept.
        /// </summary>
        public string ManagerInn
        {
            get { return managerInn; } set { managerInn = value; }
        }

        private string _token;

        /// <summary>
        /// The token is stored and later set as the client's license_token on each update.
        /// </summary>
        public FormElrolorMessages(string token)
        {
            _token = token;
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The list reference itself is stored, not a copy, so later appends in _getNewMessages
        /// also change the caller's list.
        /// </summary>
        public void DataLoad(List<ElrolorMessageRecord> messages)
        {
            labelProgress.Text = "";
            _dataLoaded = messages;

            dataGridView.Rows.Clear();

            int index = 0;

            foreach (var m in messages)
            {
                int rowIndex = dataGridView.Rows.Add();

                var row = dataGridView.Rows[rowIndex];
                var cells = row.Cells;
                // Stores the record's position in the list before sorting, so after the grid is
                // re-sorted a row still maps back to the right record.
                cells["Index"].Value = index++.ToString(); // Номер строки
                cells["PublishDate"].Value = m.PublishDate;
                cells["MessageType"].Value = MessageInfo.ReadableMessageType(m.MessageType);
                cells["efrsb_number"].Value = m.MessageNumber;
            }

            // Форматирование даты
            dataGridView.Columns["PublishDate"].DefaultCellStyle.Format = "dd.MM.yyyy";

            // Сортировка по дате публикации
            dataGridView.Sort(dataGridView.Columns["PublishDate"], ListSortDirection.Descending);
        }

        /// <summary>
        /// Opens the first selected row in a modal FormElrolorMessage; does nothing when no row is
        /// selected.
        /// </summary>
        private void _openRow()
        {
            DataGridViewSelectedRowCollection rows = dataGridView.SelectedRows;
            if (rows != null && rows.Count > 0)
            {
                // Cells[0] is the hidden Index column, the first one added to the grid.
                var index = Convert.ToInt32(rows[0].Cells[0].Value);
                var m = _dataLoaded[index];

                FormElrolorMessage frmMessage = new FormElrolorMessage();
                frmMessage.LoadData(m);
                frmMessage.ShowDialog();
            }
        }

        #region Events
        /// <summary>
        /// Получение новых объявлений 
        /// </summary>
        void _getNewMessages(object sender, EventArgs e)
        {
            // Without an INN no request is made and the grid is only redrawn from _dataLoaded.
            if (!string.IsNullOrEmpty(this.txtInn.Text))
            {
                var inn = txtInn.Text;
                var ogrn = txtOgrn.Text;
                var snils = txtSnils.Text;

                Client client = new Client();

                client.license_token = _token;
                // An empty or missing FedresursUrl setting falls back to the built-in address.
                var url = ConfigurationManager.AppSettings["FedresursUrl"];
                if (string.IsNullOrEmpty(url))
                    url = @"https://mimelio.ru/efrsb";
                // base_url is set on the Client type rather than on this instance.
                Client.base_url = url;

                int revisionFrom = 0;

                List<ElrolorMessageRecord> newRows = null;

                try
                {
                    // ищем индекс последней ревизии уже загруженных объявлений
                    if (_dataLoaded != null)
                    {
                        // Finds the highest revision held, so only newer ones are requested; with
                        // revisions 3, 9 and 5 loaded, revisionFrom is 9, and with nothing loaded
                        // it stays 0.
                        foreach (var message in _dataLoaded)
                        {
                            if (message.Revision > revisionFrom)
                                revisionFrom = message.Revision;
                        }
                    }

                    labelProgress.Text = DateTime.Now.ToLocalTime().ToString() + " запросили ревизии >" + revisionFrom;
                    // Repaints and pumps pending messages so the status text shows before the
                    // blocking GetNewMessages call.
                    Update();
                    Application.DoEvents();
                    var messages = client.GetNewMessages(inn, ogrn, snils, revisionFrom, 100);


                    // Получаем ID Последнего сообщения
                    // На сайте они идут по порядку
                    int indexMessageId = _dataLoaded != null && _dataLoaded.Count > 0 ? _dataLoaded[_dataLoaded.Count - 1].MessageId : 0;

                    // Проверяем на соответствие ИНН управляющего и ИНН публикатора объявления
                    newRows = new List<ElrolorMessageRecord>();
                    // New ids continue from the MessageId of the last list element; if it is 7 and
                    // two records match, they get 8 and 9.
                    foreach (var m in messages)
                    {
                        var item = new ElrolorMessageRecord();

                        var map = MessageData.ReadFromXmlText(m.Body);

                        // A record is kept if either the arbitration manager in PublisherInfo or
                        // ManagerPublisher has an INN equal to ManagerInn.
                        var isPublish = map.PublisherInfo != null && map.PublisherInfo.ArbitrManager != null && map.PublisherInfo.ArbitrManager.INN == this.ManagerInn;
                        var isManager = map.ManagerPublisher != null && map.ManagerPublisher.Inn == this.ManagerInn;

                        if (isPublish || isManager)
                        {
                            item.MessageId = ++indexMessageId; // Присваиваем новый id
                            item.Revision = m.Revision;
                            item.Body = m.Body;
                            item.PublishDate = map.PublishDate;

                            item.MessageType = map.MessageInfo.MessageType;
                            item.MessageNumber = map.Number;

                            newRows.Add(item);
                        }
                    }

                    // The host is notified before _dataLoaded is extended, so a handler sees the
                    // list without the new records.
                    if (newRows != null)
                        OnNewMessages(newRows);

                    // When nothing was loaded yet, the new list becomes _dataLoaded itself.
                    if (_dataLoaded == null)
                        _dataLoaded = newRows;
                    else
                        _dataLoaded.AddRange(newRows);
                }
                catch (Exception exp)
                {
                    StringBuilder sb = new StringBuilder();
                    sb.Append("Во время добавления новых сообщений с сайта ЕФРСБ возникла ошибка! \r\n");
                    // The count is whatever newRows held when the exception occurred, or 0 if it
                    // had not been created; since the append follows the event, none of them reach
                    // _dataLoaded.
                    sb.AppendFormat("Не добавлено {0} сообщений \r\n {1}", newRows != null ? newRows.Count : 0, exp.Message);
                    GARTARO.Common.CS.AlertCS.Error(this, sb.ToString(), exp);
                }
            }

            // Runs in every case, with no INN, after success or after an error, rebuilding the
            // grid from _dataLoaded or from an empty list.
            DataLoad(_dataLoaded ?? new List<ElrolorMessageRecord>());
        }

        /// <summary>
        /// Кнопка просмотра текста объявления на сайте федресурс
        /// </summary>
        void _onButton_Link_EFRSB_Click(object sender, EventArgs e)
        {
            _openRow();
        }

        // открытие окна с информацией об объявлении при дабл клике по строке
        void _onDblClick_Row_DataGridView(object sender, DataGridViewCellEventArgs e)
        {
            _openRow();
        }

        /// <summary>
        /// Удаление записи объявления с диска пользователя
        /// </summary>
        void _onButton_Delete_Click(object sender, EventArgs e)
        {
            DataGridViewSelectedRowCollection rows = dataGridView.SelectedRows;
            if (rows == null || rows.Count == 0)
                return;


            // The hidden Index value gives the record's position in _dataLoaded, whatever the
            // current sort order.
            var index = Convert.ToInt32(rows[0].Cells[0].Value);
            var m = _dataLoaded[index];

            string message = "Вы действительно хотите удалить выделенное объявление со своего диска?";
            string caption = "Подтверждение удаления";
            if (DialogResult.Yes == MessageBox.Show(this, message, caption, MessageBoxButtons.YesNo))
            {
                // Deletion is left to the OnDeleteMessage subscriber.
                OnDeleteMessage(m);
            }
        }

        // сортировка таблицы по типу DateTime
        void _onSort_DataGridView(object sender, DataGridViewSortCompareEventArgs e)
        {
            // Сортировка даты
            if (e.Column.Index == 1)
            {
                // Column 1 is PublishDate; its values are parsed back to DateTime, so dates are
                // compared chronologically instead of as text.
                DateTime dateCell1 = DateTime.Parse(e.CellValue1.ToString());
                DateTime dateCell2 = DateTime.Parse(e.CellValue2.ToString());
                e.SortResult = dateCell1.CompareTo(dateCell2);
                e.Handled = true;
            }
        }

        /// <summary>
        /// Captions are hidden for the INN, OGRN, SNILS and judge boxes that are still empty when
        /// the form loads, so the caller fills them before showing the form.
        /// </summary>
        private void FormElrolorMessages_Load(object sender, EventArgs e)
        {
            labelProgress.Text = "";

            // скрываем подписи пустых полей
            if (string.IsNullOrEmpty(txtInn.Text))
                lblInnCaption.Visible = false;

            if (string.IsNullOrEmpty(txtOgrn.Text))
                lblOgrnCaption.Visible = false;

            if (string.IsNullOrEmpty(txtSnils.Text))
                lblSnilsCaption.Visible = false;

            if (string.IsNullOrEmpty(txtJudgeName.Text))
                lblJudgeCaption.Visible = false;
        }
        #endregion

        public TextBox textBoxDebtorName;

        #region Component Designer generated code

        /// <summary>
        /// Its Click runs _getNewMessages.
        /// </summary>
        private System.Windows.Forms.Button buttonUpdate;

        private System.Windows.Forms.DataGridView dataGridView;
        private System.Windows.Forms.Label labelDebtor;
        private System.Windows.Forms.DataGridViewTextBoxColumn PublishDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn MessageType;
        private System.Windows.Forms.Label labelProgress;
        private System.Windows.Forms.Button buttonOpen;
        private System.Windows.Forms.Button buttonClose;
        private System.Windows.Forms.Label lblInnCaption;
        private System.Windows.Forms.Label lblSnilsCaption;
        private System.Windows.Forms.Label lblOgrnCaption;
        /// <summary>
        /// A hidden column that holds each row's position in _dataLoaded.
        /// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn Index;
        private System.ComponentModel.IContainer components;

        private DataGridViewTextBoxColumn efrsb_number;
        private Label lblJudgeCaption;
        private Label lblCaseNumberCaption;
        /// <summary>
        /// The caller fills these boxes; txtInn, txtOgrn and txtSnils supply the query values for
        /// an update.
        /// </summary>
        public TextBox txtInn;
        public TextBox txtSnils;
        public TextBox txtOgrn;
        public TextBox txtJudgeName;
        public TextBox txtCaseNumber;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(OBVEVO.SharpUtils.ElrolorMessage.FormElrolorMessages));
            this.buttonUpdate = new Button();
            this.dataGridView = new DataGridView();
            Index = new DataGridViewTextBoxColumn();
            PublishDate = new DataGridViewTextBoxColumn();
            MessageType = new DataGridViewTextBoxColumn();
            efrsb_number = new DataGridViewTextBoxColumn();
            this.labelProgress = new Label();
            this.buttonClose = new Button();
            this.buttonOpen = new Button();
            lblSnilsCaption = new Label();
            lblOgrnCaption = new Label();
            lblInnCaption = new Label();
            textBoxDebtorName = new TextBox();
            labelDebtor = new Label();
            lblJudgeCaption = new Label();
            lblCaseNumberCaption = new Label();
            txtOgrn = new TextBox();
            txtSnils = new TextBox();
            txtInn = new TextBox();
            txtJudgeName = new TextBox();
            txtCaseNumber = new TextBox();
            ((ISupportInitialize)(this.dataGridView)).BeginInit();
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
            this.buttonUpdate.Click += new System.EventHandler(this._getNewMessages);
            // 
            // dataGridView
            // 
            this.dataGridView.AllowUserToAddRows = false;
            this.dataGridView.AllowUserToDeleteRows = false;
            this.dataGridView.AllowUserToResizeColumns = false;
            this.dataGridView.AllowUserToResizeRows = false;
            this.dataGridView.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
            | AnchorStyles.Left)
            | AnchorStyles.Right)));
            this.dataGridView.BorderStyle = BorderStyle.None;
            this.dataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView.Columns.AddRange(new DataGridViewColumn[] {
            Index,
            PublishDate,
            MessageType,
            efrsb_number});
            this.dataGridView.Location = new System.Drawing.Point(12, 136);
            this.dataGridView.MultiSelect = false;
            this.dataGridView.Name = "dataGridView";
            this.dataGridView.ReadOnly = true;
            this.dataGridView.RowHeadersVisible = false;
            this.dataGridView.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.dataGridView.ScrollBars = ScrollBars.Vertical;
            this.dataGridView.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.dataGridView.Size = new System.Drawing.Size(760, 413);
            this.dataGridView.TabIndex = 1;
            this.dataGridView.CellDoubleClick += new DataGridViewCellEventHandler(this._onDblClick_Row_DataGridView);
            // 
            // Index
            // 
            this.Index.HeaderText = "Index";
            this.Index.Name = "Index";
            this.Index.ReadOnly = true;
            this.Index.Visible = false;
            // 
            // PublishDate
            // 
            this.PublishDate.HeaderText = "Дата публикации";
            this.PublishDate.Name = "PublishDate";
            this.PublishDate.ReadOnly = true;
            this.PublishDate.Resizable = DataGridViewTriState.False;
            this.PublishDate.Width = 120;
            // 
            // MessageType
            // 
            this.MessageType.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.MessageType.HeaderText = "Тип сообщения";
            this.MessageType.Name = "MessageType";
            this.MessageType.ReadOnly = true;
            // 
            // efrsb_number
            // 
            this.efrsb_number.HeaderText = "номер сообщения";
            this.efrsb_number.Name = "efrsb_number";
            this.efrsb_number.ReadOnly = true;
            this.efrsb_number.Width = 130;
            // 
            // labelProgress
            // 
            this.labelProgress.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(204)));
            this.labelProgress.ForeColor = Color.ForestGreen;
            this.labelProgress.Location = new System.Drawing.Point(176, 112);
            this.labelProgress.Name = "labelProgress";
            this.labelProgress.Size = new System.Drawing.Size(596, 21);
            this.labelProgress.TabIndex = 15;
            this.labelProgress.Text = "Обновление";
            // 
            // buttonClose
            // 
            this.buttonClose.DialogResult = DialogResult.Cancel;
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
            this.buttonOpen.Click += new System.EventHandler(this._onButton_Link_EFRSB_Click);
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
            this.textBoxDebtorName.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
            | AnchorStyles.Right)));
            this.textBoxDebtorName.BorderStyle = BorderStyle.None;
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
            this.lblJudgeCaption.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            this.lblJudgeCaption.AutoSize = true;
            this.lblJudgeCaption.Location = new System.Drawing.Point(496, 65);
            this.lblJudgeCaption.Name = "lblJudgeCaption";
            this.lblJudgeCaption.Size = new System.Drawing.Size(43, 13);
            this.lblJudgeCaption.TabIndex = 25;
            this.lblJudgeCaption.Text = "Судья:";
            // 
            // lblCaseNumberCaption
            // 
            this.lblCaseNumberCaption.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            this.lblCaseNumberCaption.AutoSize = true;
            this.lblCaseNumberCaption.Location = new System.Drawing.Point(469, 40);
            this.lblCaseNumberCaption.Name = "lblCaseNumberCaption";
            this.lblCaseNumberCaption.Size = new System.Drawing.Size(70, 13);
            this.lblCaseNumberCaption.TabIndex = 29;
            this.lblCaseNumberCaption.Text = "Номер дела:";
            // 
            // txtOgrn
            // 
            this.txtOgrn.BackColor = SystemColors.Control;
            this.txtOgrn.BorderStyle = BorderStyle.None;
            this.txtOgrn.Location = new System.Drawing.Point(86, 65);
            this.txtOgrn.Name = "txtOgrn";
            this.txtOgrn.Size = new System.Drawing.Size(124, 14);
            this.txtOgrn.TabIndex = 102;
            // 
            // txtSnils
            // 
            this.txtSnils.BackColor = SystemColors.Control;
            this.txtSnils.BorderStyle = BorderStyle.None;
            this.txtSnils.Location = new System.Drawing.Point(308, 40);
            this.txtSnils.Name = "txtSnils";
            this.txtSnils.Size = new System.Drawing.Size(124, 14);
            this.txtSnils.TabIndex = 103;
            // 
            // txtInn
            // 
            this.txtInn.BackColor = SystemColors.Control;
            this.txtInn.BorderStyle = BorderStyle.None;
            this.txtInn.Location = new System.Drawing.Point(86, 40);
            this.txtInn.Name = "txtInn";
            this.txtInn.Size = new System.Drawing.Size(124, 14);
            this.txtInn.TabIndex = 101;
            // 
            // txtJudgeName
            // 
            this.txtJudgeName.BackColor = SystemColors.Control;
            this.txtJudgeName.BorderStyle = BorderStyle.None;
            this.txtJudgeName.Location = new System.Drawing.Point(541, 65);
            this.txtJudgeName.Name = "txtJudgeName";
            this.txtJudgeName.Size = new System.Drawing.Size(231, 14);
            this.txtJudgeName.TabIndex = 105;
            // 
            // txtCaseNumber
            // 
            this.txtCaseNumber.BackColor = SystemColors.Control;
            this.txtCaseNumber.BorderStyle = BorderStyle.None;
            this.txtCaseNumber.Location = new System.Drawing.Point(541, 40);
            this.txtCaseNumber.Name = "txtCaseNumber";
            this.txtCaseNumber.Size = new System.Drawing.Size(231, 14);
            this.txtCaseNumber.TabIndex = 104;
            // 
            // FormElrolorMessages
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 561);
            this.Controls.Add(this.txtCaseNumber);
            this.Controls.Add(this.txtJudgeName);
            this.Controls.Add(this.txtInn);
            this.Controls.Add(this.txtSnils);
            this.Controls.Add(this.txtOgrn);
            this.Controls.Add(lblCaseNumberCaption);
            this.Controls.Add(lblJudgeCaption);
            this.Controls.Add(lblSnilsCaption);
            this.Controls.Add(lblOgrnCaption);
            this.Controls.Add(lblInnCaption);
            this.Controls.Add(this.textBoxDebtorName);
            this.Controls.Add(labelDebtor);
            this.Controls.Add(this.buttonUpdate);
            this.Controls.Add(this.dataGridView);
            this.Controls.Add(this.labelProgress);
            this.Controls.Add(this.buttonClose);
            this.Controls.Add(this.buttonOpen);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(640, 480);
            this.Name = "FormElrolorMessages";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Объявления в ЕФРСБ";
            this.Load += new System.EventHandler(this.FormElrolorMessages_Load);
            ((ISupportInitialize)(this.dataGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
