using System;
using System.Windows.Forms;
using System.Drawing;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using static OBVEVO.Common.Util;
using GARTARO.Domain.DebtorDebt;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using GARTARO.Data.CS.DebitorDebt.Model;
using OBVEVO.UIBase;
using System.ComponentModel;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
    // driver Форма установки параметров судебного иска
    
    public class FormDebtCourtProps : Form
    {
        // Поля

        // driver Контекст проверки
        protected ValidationContext _validator;

        // driver Конструкторы

        // driver Конструктор для установки параметров судебного иска
        public FormDebtCourtProps(bool isPhysical, Guid procedureId, Guid manProcId, IDebtorDebtBridge debtorDebtBridge, bool isProcedureKPOrRI, Guid debitorDebtId)
        {
            // driver Инициализация незагруженных дочерних элементов
            InitializeComponent();
            // driver Подключение обработчиков событий для компонент формы
            InitializeEvents();
            // driver Ассоциирование с источником данных
            InitializeBindings();

            // driver Если иск о физическом лице
            isPhysicalClaim = isPhysical;
            // driver Интерфейс для работы с обобщённой информацией о дебиторской задолженности из окна редактирования ДЗ
            this.debtorDebtBridge = debtorDebtBridge;
            // driver Ид процедуры банкротства
            this.manProcId = manProcId;
            // driver Ид процедура, которой ведётся дело должника
            this.procedureId = procedureId;
            // driver Ид дебиторской задолженности
            this.debitorDebtId = debitorDebtId;
            // The declaration button is set from the caller's procedure flag only at construction,
            // and nothing in the form changes it later.
            btnCourtDeclaration.Enabled = isProcedureKPOrRI;
        }

        // driver Конструктор для установки параметров судебного иска
        public FormDebtCourtProps(string courtData, bool isPhysical, Guid procedureId, Guid manProcId, IDebtorDebtBridge debtorDebtBridge, bool isProcedureKPOrRI, Guid debitorDebtId) :
            this(isPhysical, procedureId, manProcId, debtorDebtBridge, isProcedureKPOrRI, debitorDebtId)
        {
            // Any non-empty JSON is deserialized with no fallback; a null or invalid string throws
            // here and the form is never constructed.
            DebtCourtData data = JsonConvert.DeserializeObject<DebtCourtData>(courtData);
            cbIsSend.Checked = data.IsSend;
            chbIsCourtHearingScheduled.Checked = data.IsCourtHearingScheduled;
            cbShowInReport.Checked = data.IsNotesShown;
            // An empty date is not assigned, so the mask keeps its blank prompt and IsEnterdDate
            // still reports it as unfilled; a null date is still assigned.
            if (data.SendDate != string.Empty)
            {
                mtbSendDate.Text = data.SendDate;
            }
            if (data.CourtHearingDate != string.Empty)
            {
                mtbCourtHearingDate.Text = data.CourtHearingDate;
            }
            // The time, court, case number and notes are assigned even when empty, because
            // clearing an already blank field changes nothing.
            mtbCourtHearingTime.Text = data.CourtHearingTime;
            txtCourtTitle.Text = data.CourtTitle;
            txtCaseNumber.Text = data.CaseNumber;
            txtNotes.Text = data.Notes;
        }

        // driver Обработчик события принажатии на кнопку OK
        public void btnOk_Click(object sender, EventArgs e)
        {
            // Runs first so a valid date is rewritten in short-date form before the values below
            // are taken from the text.
            ValidateDateTimeOfTxtControl();
            DebtCourtData data = new DebtCourtData()
            {
                IsSend = cbIsSend.Checked,
                IsCourtHearingScheduled = chbIsCourtHearingScheduled.Checked,
                CaseNumber = txtCaseNumber.Text,
                SendDate = (mtbSendDate.ValidateText() != null) ? DateTime.Parse(mtbSendDate.Text).ToShortDateString() : string.Empty,
                CourtHearingDate = (mtbCourtHearingDate.ValidateText() != null) ? DateTime.Parse(mtbCourtHearingDate.Text).ToShortDateString() : string.Empty,
                CourtHearingTime = (mtbCourtHearingTime.ValidateText() != null) ? DateTime.Parse(mtbCourtHearingTime.Text).ToShortTimeString() : string.Empty,
                CourtTitle = txtCourtTitle.Text,
                Notes = txtNotes.Text,
                IsNotesShown = cbShowInReport.Checked
            };
            // The result is left in the public courtData field for the caller to read after OK; on
            // Cancel it keeps its earlier value.
            courtData = JsonConvert.SerializeObject(data);
            DialogResult = DialogResult.OK;
            Close();
        }

        // driver Обработчик нажатия кнопки формирования искового заявления
        public void btnCourtDeclaration_Click(object sender, EventArgs e)
        {
            // driver Идентификатор документа "Исковое заявление (КП)"
            Guid DocumentCourtDeclarationId = new Guid("{0000284E-0000-0000-0000-000000000000}");
            // driver Если иск о физическом лице
            if (isPhysicalClaim)
            {
                // driver Идентификатор документа "Исковое заявление (КП) (Физлица)"
                DocumentCourtDeclarationId = new Guid("{000028AD-0000-0000-0000-000000000000}");
            }
            // driver Открытие документа для редактирования из списка документов по идентификатору документа и процедуры
            ActionDocumentDS actionDocumentDS = ActionDocumentBO.GetByDocumentAndProcedure(procedureId, DocumentCourtDeclarationId);
            // The first document found for the procedure is used; if none exists, nothing opens.
            if (actionDocumentDS.ActionDocument.Count == 0)
                return;
            debtorDebtBridge.OpenDocumentForm(DocumentCourtDeclarationId, actionDocumentDS.ActionDocument[0].action_id, manProcId, this, debitorDebtId);
        }

        // driver Обработчик события клика по lnkFindStp
        private void lnkFindStp_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            string result = debtorDebtBridge.OpenLookup();
            // An empty result means nothing was chosen, so the current court title is kept.
            if (result != string.Empty)
            {
                txtCourtTitle.Text = result;
            }
        }

        // driver Обработчик событий Enter и Click для масок редактирования
        private void mtbs_Enter(object sender, EventArgs e)
        {
            MaskedTextBox temp = sender as MaskedTextBox;
            // "  .  ." is the blank masked text with a dot separator, as seen under a Russian
            // culture; only then is the caret moved to the start.
            if (temp != null && temp.Text == "  .  .")
            {
                // BeginInvoke defers the caret move until the control has finished its own click
                // or focus handling, which would otherwise override the selection.
                BeginInvoke(new MethodInvoker(delegate { temp.Select(0, 0); }));
            }
        }
        // Второстепенные методы

        // Установка ассоциированных источников данных
        private void InitializeBindings()
        {
            // driver Ассоциирование между признаком включения текстового поля txtCaseNumber и состоянием флажка chbIsCourtHearingScheduled
            txtCaseNumber.DataBindings.Add("Enabled", chbIsCourtHearingScheduled, "Checked");
            // driver Ассоциирование между признаком включения текстового поля mtbCourtHearingDate и состоянием флажка chbIsCourtHearingScheduled
            mtbCourtHearingDate.DataBindings.Add("Enabled", chbIsCourtHearingScheduled, "Checked");
            // driver Ассоциирование между признаком включения текстового поля mtbCourtHearingTime и состоянием флажка chbIsCourtHearingScheduled
            mtbCourtHearingTime.DataBindings.Add("Enabled", chbIsCourtHearingScheduled, "Checked");
            // driver Ассоциирование между признаком включения ссылки linkFindStp и состоянием флажка chbIsCourtHearingScheduled
            linkFindStp.DataBindings.Add("Enabled", chbIsCourtHearingScheduled, "Checked");
            // driver Ассоциирование между признаком включения текстового поля txtCourtTitle и состоянием флажка chbIsCourtHearingScheduled
            txtCourtTitle.DataBindings.Add("Enabled", chbIsCourtHearingScheduled, "Checked");
            // driver Ассоциирование между признаком включения текстового поля mtbSendDate и состоянием флажка chbIsSend
            mtbSendDate.DataBindings.Add("Enabled", cbIsSend, "Checked");
        }

        // service Подключение обработчиков событий для компонент формы
        private void InitializeEvents()
        {
            // Регистрация обработчика для проверки адекватности заполнения полей
            mtbCourtHearingDate.TextChanged += new EventHandler(ValidateControls);
            // Регистрация обработчика для проверки адекватности заполнения полей
            mtbCourtHearingTime.TextChanged += new EventHandler(ValidateControls);
            // Регистрация обработчика для проверки адекватности заполнения полей
            mtbSendDate.TextChanged += new EventHandler(ValidateControls);
            // Вызов функции проверки установки дат в компонентах
            ValidateControls(null, null);
        }

        /// <summary>
        ///     Функция проверки для конкретного контрола на заполненность
        /// </summary>
        /// <param name="mtbControl">Контрол для проверки</param>
        /// <returns>True - контрол содержит данные и был заполнен пользователем</returns>
        private bool IsEnterdDate(MaskedTextBox mtbControl)
        {
            // LastAssignedPosition is -1 when no character has been typed, so a blank mask counts
            // as not entered and is not validated.
            return (mtbControl.MaskedTextProvider.LastAssignedPosition >= 0);
        }

        // driver Проверка корректности введённых дат и времени
        public void ValidateControls(object sender, EventArgs e)
        {
            // A new context is built on every text or checkbox change, so errors from earlier
            // checks never carry over.
            _validator = new ValidationContext();
            // dependency Инициализация контекста ошибок
            _validator.Initialize();
            // dependency Установка признака целостности для компонента
            _validator.MarkValid(mtbSendDate);
            // Only a field the user has typed into is checked, so leaving a date blank never
            // disables OK.
            if (IsEnterdDate(mtbSendDate))
            {
                // dependency Проверка установки разрешенных дат в mtbSendDate
                _validator.ValidateDate(mtbSendDate, false);
            }
            // dependency Установка признака целостности для компонента
            _validator.MarkValid(mtbCourtHearingDate);
            if (IsEnterdDate(mtbCourtHearingDate))
            {
                // dependency Проверка установки разрешенных дат в mtbCourtHearingDate
                _validator.ValidateDate(mtbCourtHearingDate, false);
            }
            // dependency Установка признака целостности для компонента
            _validator.MarkValid(mtbCourtHearingTime);

            if (IsEnterdDate(mtbCourtHearingTime))
            {
                _validator.ValidateTime(mtbCourtHearingTime);
            }
            // driver Если контекст контроля корректен
            btnOk.Enabled = _validator.Validated;
        }

        // driver Метод проверки даты и времени в MaskedTextBox компонентах
        private void ValidateDateTimeOfTxtControl()
        {
            // driver Если контекст контроля некорректен
            if (!_validator.Validated)
            {
                // driver Выход из метода
                return;
            }
            // driver Дата и время после конвертаций
            DateTime dateTimeToConvert;
            // driver Если в поле дата отправки иска есть введенные пользователем данные, то преобразуем их к нужному формату даты
            if ((mtbSendDate.ValidateText() == null) && IsEnterdDate(mtbSendDate) && (DateTime.TryParseExact(mtbSendDate.Text, new string[3] { "d.M.yyyy", "d.M.yy", "d.M.yyyy" }, System.Threading.Thread.CurrentThread.CurrentCulture, System.Globalization.DateTimeStyles.None, out dateTimeToConvert)))
            {
                // driver Установка текста
                mtbSendDate.Text = dateTimeToConvert.ToShortDateString();
            }
            // driver Если в поле дата судебного заседания есть введенные пользователем данные, то преобразуем их к нужному формату даты
            if ((mtbCourtHearingDate.ValidateText() == null) && IsEnterdDate(mtbCourtHearingDate) && (DateTime.TryParseExact(mtbCourtHearingDate.Text, new string[3] { "d.M.yyyy", "d.M.yy", "d.M.yyyy" }, System.Threading.Thread.CurrentThread.CurrentCulture, System.Globalization.DateTimeStyles.None, out dateTimeToConvert)))
            {
                // driver Установка текста
                mtbCourtHearingDate.Text = dateTimeToConvert.ToShortDateString();
            }
        }
        // service Обработчик события CheckStateChanged флажка chbIsCourtHearingScheduled
        private void chbIsCourtHearingScheduled_CheckStateChanged(object sender, EventArgs e)
        {
            // A checkbox change affects which fields are enabled, so the state of OK is
            // recalculated.
            ValidateControls(null, null);
        }

        // service Обработчик события CheckStateChanged флажка cbIsSend
        private void cbIsSend_CheckStateChanged(object sender, EventArgs e)
        {
            ValidateControls(null, null);
        }

        // service Обработчик события Load формы
        private void FormDebtCourtProps_Load(object sender, EventArgs e)
        {
            SetToolTip();
        }
        private void SetToolTip()
        {
            picQuestion.Image = IconList.GetImage("help_icon.png");
            // A 10000 ms display time gives the three-line hint about 10 seconds on screen before
            // it closes.
            tooltip.AutoPopDelay = 10000;
            tooltip.SetToolTip(picQuestion, "При установленной галочке текст примечания отобразиться в таблице с дебиторской задолженностью.\n"
                + "В процедурах РИ, УД примечание отобразиться в колонке \"Меры, принятые по взысканию\".\n"
                + "В процедурах КП, ОД, ВУ примечание отобразиться в колонке \"Примечание\".");
        }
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

        #region Код, автоматически созданный конструктором компонентов

        // service Требуемый метод для поддержки конструктора

        private void InitializeComponent()
        {
            //service Создание объекта, который управляет контейнером компонентов
            components = new System.ComponentModel.Container();
            //service Создание панели для элементов ввода
            panel1 = new System.Windows.Forms.Panel();
            //service Создание значка подсказки
            picQuestion = new System.Windows.Forms.PictureBox();
            //service Создание флажка показа примечания в отчете
            cbShowInReport = new System.Windows.Forms.CheckBox();
            //service Создание ссылки выбора суда
            linkFindStp = new System.Windows.Forms.LinkLabel();
            //service Создание текстового поля для ввода наименования суда
            txtCourtTitle = new System.Windows.Forms.TextBox();
            //service Создание текстового поля для ввода примечания
            txtNotes = new System.Windows.Forms.TextBox();
            //service Создание ярлыка метки для панели ввода
            label4 = new System.Windows.Forms.Label();
            //service Создание текстового поля для ввода времени начала суд. заседания
            mtbCourtHearingTime = new System.Windows.Forms.MaskedTextBox();
            //service Создание ярлыка метки для панели ввода
            label3 = new System.Windows.Forms.Label();
            //sevice Создание кнопки календарика
            datePicker2 = new DatePicker();
            //service Создание текстового поля для ввода даты начала суд. заседания
            mtbCourtHearingDate = new System.Windows.Forms.MaskedTextBox();
            //service Создание ярлыка метки для панели ввода
            label2 = new System.Windows.Forms.Label();
            //service Создание ярлыка метки для панели ввода
            label1 = new System.Windows.Forms.Label();
            //service Создание текстового поля для ввода номера заявления (дела)
            txtCaseNumber = new System.Windows.Forms.TextBox();
            //service Создание флажка признака направления иска
            cbIsSend = new System.Windows.Forms.CheckBox();
            //sevice Создание кнопки календарика
            datePicker1 = new DatePicker();
            //service Создание текстового поля для ввода даты отправки иска в суд
            mtbSendDate = new System.Windows.Forms.MaskedTextBox();
            //service Создание флажка признака назначения судебного заседания
            chbIsCourtHearingScheduled = new System.Windows.Forms.CheckBox();
            //service Создание кнопки для формирования исковых заявлений
            btnCourtDeclaration = new System.Windows.Forms.Button();
            //service Создание панели кнопок
            panel2 = new System.Windows.Forms.Panel();
            //service Создание кнопки Cancel
            btnCancel = new System.Windows.Forms.Button();
            //service Создание кнопки Ok
            btnOk = new System.Windows.Forms.Button();
            //Создание контейнера, где будет храниться информация для всплывающих подсказок.
            tooltip = new ToolTip(components);
            //service Приостановка размещения элементов в дочернем макете
            panel1.SuspendLayout();
            //service Приостановка размещения элементов в дочерней панели
            panel2.SuspendLayout();
            //sevice Начало инициализации значка подсказки
            ((System.ComponentModel.ISupportInitialize)(picQuestion)).BeginInit();
            //service Приостановка размещения элементов в текущем макете
            SuspendLayout();
            //
            // panel1
            //
            //driver Добавление контрола picQuestion
            panel1.Controls.Add(picQuestion);
            //service Добавление контрола cbShowInReport
            panel1.Controls.Add(cbShowInReport);
            //driver Добавление контрола linkFindStp
            panel1.Controls.Add(linkFindStp);
            //service Добавление контрола txtCourtTitle
            panel1.Controls.Add(txtCourtTitle);
            //service Добавление контрола txtNotes
            panel1.Controls.Add(txtNotes);
            //service Добавление контрола label4
            panel1.Controls.Add(label4);
            //service Добавление контрола mtbCourtHearingTime
            panel1.Controls.Add(mtbCourtHearingTime);
            //service Добавление контрола label3
            panel1.Controls.Add(label3);
            //service Добавление контрола datePicker2
            panel1.Controls.Add(datePicker2);
            //service Добавление контрола mtbCourtHearingDate
            panel1.Controls.Add(mtbCourtHearingDate);
            //service Добавление контрола label2
            panel1.Controls.Add(label2);
            //service Добавление контрола label1
            panel1.Controls.Add(label1);
            //service Добавление контрола txtCaseNumber
            panel1.Controls.Add(txtCaseNumber);
            //service Добавление контрола chbIsCourtHearingScheduled
            panel1.Controls.Add(chbIsCourtHearingScheduled);
            //service Добавление контрола datePicker1
            panel1.Controls.Add(datePicker1);
            //service Добавление контрола mtbSendDate
            panel1.Controls.Add(mtbSendDate);
            //service Добавление контрола cbIsSend
            panel1.Controls.Add(cbIsSend);
            //service Добавление контрола btnCourtDeclaration
            panel1.Controls.Add(btnCourtDeclaration);
            //service Установка свойства Dock
            panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            //service Установка свойства Location
            panel1.Location = new System.Drawing.Point(0, 0);
            //service Установка свойства Name
            panel1.Name = "panel1";
            //service Установка свойства Size
            panel1.Size = new System.Drawing.Size(516, 378);
            //service Установка свойства TabIndex
            panel1.TabIndex = 0;
            //
            // picQuestion
            //
            //driver Задание расположения по координатам
            picQuestion.Location = new System.Drawing.Point(265, 321);
            //driver Имя объекта - iconQuestion
            picQuestion.Name = "iconQuestion";
            //driver Задание размера л.контроля
            picQuestion.Size = new System.Drawing.Size(16, 16);
            //driver Режим, который определяет способ масштабирования размера изображения.
            picQuestion.SizeMode = PictureBoxSizeMode.StretchImage;
            //driver Позиция табуляции в контейнере.
            picQuestion.TabIndex = 19;
            picQuestion.TabStop = false;
            //
            // cbShowInReport
            //
            //driver Получение или установка, следует ли изменить размер элемента управления для автоматического согласования с размером его содержимого.
            cbShowInReport.AutoSize = true;
            //service Установка свойства Location
            cbShowInReport.Location = new System.Drawing.Point(11, 321);
            //service Установка свойства Name
            cbShowInReport.Name = "cbShowInReport";
            //service Установка свойства Size
            cbShowInReport.Size = new System.Drawing.Size(248, 17);
            //service Установка свойства TabIndex
            cbShowInReport.TabIndex = 18;
            //service Установка свойства Text
            cbShowInReport.Text = "Показывать текст примечания в отчете АУ";
            //service Установка свойства UseVisualStyleBackColor
            cbShowInReport.UseVisualStyleBackColor = true;
            //
            // linkFindStp
            //
            //driver Получение или установка, следует ли изменить размер элемента управления для автоматического согласования с размером его содержимого.
            linkFindStp.AutoSize = true;
            //driver Задание расположения по координатам
            linkFindStp.Location = new System.Drawing.Point(441, 101);
            //driver Имя объекта - lnkCourtTitle
            linkFindStp.Name = "lnkCourtTitle";
            //driver Размер л. контроля
            linkFindStp.Size = new System.Drawing.Size(63, 13);
            linkFindStp.TabIndex = 17;
            linkFindStp.TabStop = true;
            //driver Текст на элементе - ссылка
            linkFindStp.Text = "Выбрать...";
            //driver Обработчик события LinkClicked
            linkFindStp.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkFindStp_LinkClicked);
            //
            // txtCourtTitle
            //
            //driver Задание расположения по координатам
            txtCourtTitle.Location = new System.Drawing.Point(66, 98);
            //driver Имя текстового контроля - txtCourtTitle
            txtCourtTitle.Name = "txtCourtTitle";
            //driver Размер л. контроля
            txtCourtTitle.Size = new System.Drawing.Size(373, 21);
            txtCourtTitle.TabIndex = 16;
            //
            // txtNotes
            //
            //service Установка свойства Location
            txtNotes.Location = new System.Drawing.Point(11, 188);
            //driver Получение или установка значения, указывающего, является ли TextBox элемент управления MultiLine
            txtNotes.Multiline = true;
            //driver Имя текстового контроля - txtNotes
            txtNotes.Name = "txtNotes";
            //driver Размер л. контроля
            txtNotes.Size = new System.Drawing.Size(493, 127);
            //driver Позиция табуляции в контейнере.
            txtNotes.TabIndex = 14;
            //
            // label4
            //
            //driver Получение или установка, следует ли изменить размер элемента управления для автоматического согласования с размером его содержимого.
            label4.AutoSize = true;
            //driver Задание расположения по координатам
            label4.Location = new System.Drawing.Point(12, 172);
            //driver Имя объекта - label4
            label4.Name = "label4";
            //driver Размер л. контроля
            label4.Size = new System.Drawing.Size(68, 13);
            //driver Позиция табуляции в контейнере.
            label4.TabIndex = 13;
            //driver Текст на элементе
            label4.Text = "Примечание";
            //
            // mtbCourtHearingTime
            //
            //driver Запрет ввода символа приглашения
            mtbCourtHearingTime.AllowPromptAsInput = false;
            //driver Позиция размещения по координатам
            mtbCourtHearingTime.Location = new System.Drawing.Point(399, 125);
            //driver Получение или установка строки маски
            mtbCourtHearingTime.Mask = "00:00";
            //driver Имя поля ввода - mtbCourtHearingTime
            mtbCourtHearingTime.Name = "mtbCourtHearingTime";
            //driver Размер л. контроля
            mtbCourtHearingTime.Size = new System.Drawing.Size(40, 21);
            //driver Позиция табуляции в контейнере.
            mtbCourtHearingTime.TabIndex = 12;
            //driver Выравнивание содержимого элемента управления
            mtbCourtHearingTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            //driver Присвоение имени типа System.DateTime
            mtbCourtHearingTime.ValidatingType = typeof(System.DateTime);
            //
            // label3
            //
            //driver Получение или установка, следует ли изменить размер элемента управления для автоматического согласования с размером его содержимого.
            label3.AutoSize = true;
            //driver Задание расположения по координатам
            label3.Location = new System.Drawing.Point(352, 128);
            //driver Имя объекта - label3
            label3.Name = "label3";
            //driver Размер л. контроля
            label3.Size = new System.Drawing.Size(41, 13);
            //driver Позиция табуляции в контейнере.
            label3.TabIndex = 11;
            //driver Текст на элементе
            label3.Text = "Время:";
            //
            // datePicker2
            //
            DateFormat dateFormat1 = new DateFormat();
            datePicker2.DateFormat = dateFormat1;
            //driver Задание расположения по координатам
            datePicker2.Location = new System.Drawing.Point(166, 126);
            //driver Имя объекта - datePicker2
            datePicker2.Name = "datePicker2";
            //driver Размер л. контроля
            datePicker2.Size = new System.Drawing.Size(16, 16);
            //driver Позиция табуляции в контейнере.
            datePicker2.TabIndex = 10;
            //
            // mtbCourtHearingDate
            //
            //driver Задание расположения по координатам
            mtbCourtHearingDate.Location = new System.Drawing.Point(66, 125);
            //driver Получение или установка строки маски
            mtbCourtHearingDate.Mask = "00/00/0000";
            //driver Имя поля ввода - mtbCourtHearingDate
            mtbCourtHearingDate.Name = "mtbCourtHearingDate";
            //driver Размер л. контроля
            mtbCourtHearingDate.Size = new System.Drawing.Size(96, 21);
            //driver Позиция табуляции в контейнере.
            mtbCourtHearingDate.TabIndex = 9;
            //driver Выравнивание содержимого элемента управления
            mtbCourtHearingDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //driver Присвоение имени типа System.DateTime
            mtbCourtHearingDate.ValidatingType = typeof(System.DateTime);
            //driver Обработчик события Click
            mtbCourtHearingDate.Click += new System.EventHandler(mtbs_Enter);
            //driver Обработчик события Enter
            mtbCourtHearingDate.Enter += new System.EventHandler(mtbs_Enter);
            //
            // label2
            //
            //driver Получение или установка, следует ли изменить размер элемента управления для автоматического согласования с размером его содержимого.
            label2.AutoSize = true;
            //driver Задание расположения по координатам
            label2.Location = new System.Drawing.Point(26, 128);
            //driver Имя объекта - label2
            label2.Name = "label2";
            //driver Размер л. контроля
            label2.Size = new System.Drawing.Size(37, 13);
            //driver Позиция табуляции в контейнере.
            label2.TabIndex = 8;
            //driver Текст на элементе
            label2.Text = "Дата:";
            //
            // label1
            //
            //driver Получение или установка, следует ли изменить размер элемента управления для автоматического согласования с размером его содержимого.
            label1.AutoSize = true;
            //driver Задание расположения по координатам
            label1.Location = new System.Drawing.Point(32, 102);
            //driver Имя объекта - label1
            label1.Name = "label1";
            //driver Размер л. контроля
            label1.Size = new System.Drawing.Size(31, 13);
            //driver Позиция табуляции в контейнере.
            label1.TabIndex = 6;
            //driver Текст на элементе
            label1.Text = "Суд:";
            //
            // txtCaseNumber
            //
            //driver Задание расположения по координатам
            txtCaseNumber.Location = new System.Drawing.Point(285, 65);
            //driver Имя текстового контроля - txtCaseNumber
            txtCaseNumber.Name = "txtCaseNumber";
            //driver Размер л. контроля
            txtCaseNumber.Size = new System.Drawing.Size(154, 21);
            //driver Позиция табуляции в контейнере.
            txtCaseNumber.TabIndex = 5;
            //
            // chbIsCourtHearingScheduled
            //
            //driver Получение или установка, следует ли изменить размер элемента управления для автоматического согласования с размером его содержимого.
            chbIsCourtHearingScheduled.AutoSize = true;
            //driver Задание расположения по координатам
            chbIsCourtHearingScheduled.Location = new System.Drawing.Point(12, 67);
            //driver Имя флажка - chbIsCourtHearingScheduled
            chbIsCourtHearingScheduled.Name = "chbIsCourtHearingScheduled";
            //driver Размер л. контроля
            chbIsCourtHearingScheduled.Size = new System.Drawing.Size(267, 17);
            //driver Позиция табуляции в контейнере.
            chbIsCourtHearingScheduled.TabIndex = 4;
            //driver Текст на элементе
            chbIsCourtHearingScheduled.Text = "Назначено судебное заседание по делу номер:";
            //driver Свойство UseVisualStyleBackColor получает или задает значение, указывающее, используется ли элементом управления цвет фона визуального стиля при отображении.
            chbIsCourtHearingScheduled.UseVisualStyleBackColor = true;
            //driver Обработчик события CheckStateChanged
            chbIsCourtHearingScheduled.CheckStateChanged += new System.EventHandler(this.chbIsCourtHearingScheduled_CheckStateChanged);
            //
            // datePicker1
            //
            DateFormat dateFormat2 = new DateFormat();
            datePicker1.DateFormat = dateFormat2;
            //driver Задание расположения по координатам
            datePicker1.Location = new System.Drawing.Point(223, 42);
            //driver Имя объекта - datePicker1
            datePicker1.Name = "datePicker1";
            //driver Размер л. контроля
            datePicker1.Size = new System.Drawing.Size(16, 16);
            //driver Позиция табуляции в контейнере.
            datePicker1.TabIndex = 3;
            //
            // mtbSendDate
            //
            //driver Задание расположения по координатам
            mtbSendDate.Location = new System.Drawing.Point(121, 40);
            //driver Получение или установка строки маски
            mtbSendDate.Mask = "00/00/0000";
            //driver Имя поля ввода - mtbSendDate
            mtbSendDate.Name = "mtbSendDate";
            //driver Размер л. контроля
            mtbSendDate.Size = new System.Drawing.Size(96, 21);
            //driver Позиция табуляции в контейнере.
            mtbSendDate.TabIndex = 2;
            //driver Выравнивание содержимого элемента управления
            mtbSendDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //driver Присвоение имени типа System.DateTime
            mtbSendDate.ValidatingType = typeof(System.DateTime);
            //driver Обработчик события Click
            mtbSendDate.Click += new System.EventHandler(this.mtbs_Enter);
            //driver Обработчик события Enter
            mtbSendDate.Enter += new System.EventHandler(this.mtbs_Enter);
            //
            // cbIsSend
            //
            //driver Получение или установка, следует ли изменить размер элемента управления для автоматического согласования с размером его содержимого.
            cbIsSend.AutoSize = true;
            //driver Задание расположения по координатам
            cbIsSend.Location = new System.Drawing.Point(12, 42);
            //driver Имя флажка - chbIsSend
            cbIsSend.Name = "chbIsSend";
            //driver Размер л. контроля
            cbIsSend.Size = new System.Drawing.Size(101, 17);
            //driver Позиция табуляции в контейнере.
            cbIsSend.TabIndex = 1;
            //driver Текст на элементе
            cbIsSend.Text = "Иск направлен";
            //driver Свойство UseVisualStyleBackColor получает или задает значение, указывающее, используется ли элементом управления цвет фона визуального стиля при отображении.
            cbIsSend.UseVisualStyleBackColor = true;
            //driver Обработчик события CheckStateChanged
            cbIsSend.CheckStateChanged += new System.EventHandler(this.cbIsSend_CheckStateChanged);
            //
            // btnCourtDeclaration
            //
            //driver Задание расположения по координатам
            btnCourtDeclaration.Location = new System.Drawing.Point(11, 11);
            //driver Имя кнопки - btnCourtDeclaration
            btnCourtDeclaration.Name = "btnCourtDeclaration";
            //driver Размер л. контроля
            btnCourtDeclaration.Size = new System.Drawing.Size(207, 23);
            //driver Позиция табуляции в контейнере.
            btnCourtDeclaration.TabIndex = 0;
            //driver Текст на элементе
            btnCourtDeclaration.Text = "Сформировать исковое заявление";
            //driver Свойство UseVisualStyleBackColor получает или задает значение, указывающее, используется ли элементом управления цвет фона визуального стиля при отображении.
            btnCourtDeclaration.UseVisualStyleBackColor = true;
            //driver Обработчик события Click
            btnCourtDeclaration.Click += new System.EventHandler(this.btnCourtDeclaration_Click);
            //
            // panel2
            //
            //driver Добавление кнопки btnCancel
            panel2.Controls.Add(btnCancel);
            //driver Добавление кнопки btnOk
            panel2.Controls.Add(btnOk);
            //driver Местоположение объекта панели управления
            panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            //driver Задание расположения по координатам
            panel2.Location = new System.Drawing.Point(0, 343);
            //driver Имя объекта - panel2
            panel2.Name = "panel2";
            //driver Размер л. контроля
            panel2.Size = new System.Drawing.Size(516, 35);
            //driver Позиция табуляции в контейнере.
            panel2.TabIndex = 1;
            //
            // btnCancel
            //
            //driver Свойство Anchor получает или задает края родительского элемента управления, к которым привязан элемент управления, и их определяет, как элемент управления изменяется с учетом родительского элемента.
            btnCancel.Anchor = ((AnchorStyles.Bottom | AnchorStyles.Right));
            //driver Результат диалога при нажатии кнопки
            btnCancel.DialogResult = DialogResult.Cancel;
            //driver Задание расположения по координатам
            btnCancel.Location = new System.Drawing.Point(414, 2);
            //driver Имя объекта - btnCancel
            btnCancel.Name = "btnCancel";
            //driver Размер л. контроля
            btnCancel.Size = new System.Drawing.Size(94, 24);
            //driver Позиция табуляции в контейнере.
            btnCancel.TabIndex = 1;
            //driver Текст на элементе
            btnCancel.Text = "Отмена";
            //driver Свойство UseVisualStyleBackColor получает или задает значение, указывающее, используется ли элементом управления цвет фона визуального стиля при отображении.
            btnCancel.UseVisualStyleBackColor = true;
            //
            // btnOk
            //
            //driver Свойство Anchor получает или задает края родительского элемента управления, к которым привязан элемент управления, и их определяет, как элемент управления изменяется с учетом родительского элемента.
            btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            //driver Задание расположения по координатам
            btnOk.Location = new System.Drawing.Point(314, 2);
            //driver Имя объекта - btnOk
            btnOk.Name = "btnOk";
            //driver Размер л. контроля
            btnOk.Size = new System.Drawing.Size(94, 24);
            //driver Позиция табуляции в контейнере.
            btnOk.TabIndex = 0;
            //driver Текст на элементе
            btnOk.Text = "ОК";
            //driver Свойство UseVisualStyleBackColor получает или задает значение, указывающее, используется ли элементом управления цвет фона визуального стиля при отображении.
            btnOk.UseVisualStyleBackColor = true;
            //driver Обработчик события Click
            btnOk.Click += new System.EventHandler(this.btnOk_Click);
            //
            // AcceptButton
            //
            //driver Свойство, возвращающее/устанавливающее кнопку, которая вызывается нажатием клавиши ENTER.
            this.AcceptButton = this.btnOk;
            //driver Установка режима автоматического масштабирования формы
            AutoScaleDimensions = new SizeF(96, 96);
            AutoScaleMode = AutoScaleMode.Dpi;
            //
            // CancelButton
            //
            //driver Свойство, возвращающее/устанавливающее кнопку, которая вызывается нажатием клавиши ESC.
            this.CancelButton = this.btnCancel;
            //driver Размер клиентской области формы
            this.ClientSize = new System.Drawing.Size(516, 378);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            //service Установка параметров шрифта каждого кнопки отображения формы
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            //service Задание стиля границы формы
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            //driver Отключение кнопки развертывания формы
            MaximizeBox = false;
            //driver Отключение кнопки свертывания формы
            MinimizeBox = false;
            //driver Имя формы - FormDebtCourtProps
            this.Name = "FormDebtCourtProps";
            //driver Свойство ShowIcon получает или задает значение, указывающее, отображается ли значок в панели заголовка формы.
            ShowIcon = false;
            //driver Свойство StartPosition получает или задает начальную позицию формы во время выполнения.
            StartPosition = FormStartPosition.CenterParent;
            //driver Заголовок формы
            this.Text = "Судебный иск";
            //driver Обработчик события Load
            Load += new System.EventHandler(this.FormDebtCourtProps_Load);
            //driver Дочерний элемент управления вновь отображается для заполнения пользователем
            panel1.ResumeLayout(false);
            //driver Дочерний элемент управления вновь отображается для заполнения пользователем
            panel1.PerformLayout();
            //driver Дочерний элемент управления вновь отображается для заполнения пользователем
            panel2.ResumeLayout(false);
            //driver Завершение инициализации значка подсказки
            ((System.ComponentModel.ISupportInitialize)(picQuestion)).EndInit();
            //driver Дочерний элемент управления вновь отображается для заполнения пользователем
            ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// Проверка, являться ли иск о физическом лице
        /// </summary>
        bool isPhysicalClaim;
        /// <summary>
        /// Интерфейс для привязки обработчика события лупы в компоненте
        /// </summary>
        IDebtorDebtBridge debtorDebtBridge;
        /// <summary>
        /// Ид соответсвующей процедуре банкротства
        /// </summary>
        Guid manProcId;
        /// <summary>
        /// Ид процедуры, которой ведется дело должника
        /// </summary>
        Guid procedureId;
        /// <summary>
        /// Ид дебиторской задолженности
        /// </summary>
        Guid debitorDebtId;
        /// <summary>
        /// Данные об иске
        /// </summary>
        public string courtData = string.Empty;
        private IContainer components;
        private Panel panel1;
        private TextBox txtNotes;
        private Label label4;
        private MaskedTextBox mtbCourtHearingTime;
        private Label label3;
        private DatePicker datePicker2;
        private MaskedTextBox mtbCourtHearingDate;
        private Label label2;
        private Label label1;
        private TextBox txtCaseNumber;
        private CheckBox chbIsCourtHearingScheduled;
        private DatePicker datePicker1;
        private MaskedTextBox mtbSendDate;
        private CheckBox cbIsSend;
        private Button btnCourtDeclaration;
        private Panel panel2;
        private Button btnCancel;
        private Button btnOk;
        private LinkLabel linkFindStp;
        private TextBox txtCourtTitle;
        private CheckBox cbShowInReport;
        private PictureBox picQuestion;
        private ToolTip tooltip;
    }
}
