using System;
using System.ComponentModel;
using System.Data;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Web.Script.Serialization;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Analytics;
using System.Collections.Generic;
using System.Drawing;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.BankruptyDebt;
using GARTARO.Data.CS.DebitorDebt.Model;
using log4net;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
    /// <summary>
    /// Форма добавления погашения дебитоской задолженности
    /// </summary>
    [ComVisible(true)]
    
    public class FormAddRepayment : WebBrowserFormBase, IExternalAddRepayment
    {
        /// <summary>
        /// The logger is registered under the FormRepaymentDebtorDebt type, not this form, so its
        /// entries appear under that name in the log configuration.
        /// </summary>
        private static readonly ILog logger = LogManager.GetLogger(typeof(FormRepaymentDebtorDebt));
        //driver Хранилище списка погашений конкурсной массы
        private AccountDS accountDS;
        //driver Интерфейс для работы с обобщённой информацией о дебиторской задолженности из окна редактирования ДЗ
        private readonly IDebtorDebtBridge debtorDebtBridge;
        //driver Переменная для хранения открывать ли форму привызове из браузера
        private bool openFormOnLink;
        /// <summary>
        /// Used both to build the JSON list sent to the page and to read back the page's selection;
        /// each entry is expected to be a dictionary with idIncome and isSelected keys.
        /// </summary>
        private JavaScriptSerializer js = new JavaScriptSerializer();
        private readonly Guid debtorDebtId = Guid.Empty;
        private readonly Guid manProcId = Guid.Empty;
        private readonly string debitorName;
        private IContainer components;

        //driver Список выбранных погашений массы
        public string SelectedIncome = string.Empty;
        //driver Список выбранных погашений массы
        public List<TransactionInfo> transactionInfos = new List<TransactionInfo>();

        //driver Конструктор
        public FormAddRepayment(Guid debtorDebtId, IDebtorDebtBridge debtorDebtBridge, Guid manProcId, string debitorName, bool openFormOnLink)
        {
            //driver Инициализация формы
            InitializeComponent();
            //driver Установка размера формы и расположения
            setFormSizeAndLocation();

            //driver Ид дебиторской задолженности
            this.debtorDebtId = debtorDebtId;
            //driver Интерфейс для работы с обобщённой информацией о дебиторской задолженности из окна редактирования ДЗ
            this.debtorDebtBridge = debtorDebtBridge;
            //driver Ид процедуры
            this.manProcId = manProcId;
            //driver Имя должника
            this.debitorName = debitorName;
            //driver Установка флага открывать форму
            this.openFormOnLink = openFormOnLink;
        }

        /// <summary>
        ///     Установка размера и расположения формы в зависимости от экрана
        /// </summary>
        private void setFormSizeAndLocation()
        {
            //driver Ширина формы
            int width = 847;
            //driver Высота формы
            int height = 570;
            //driver Задание размера клиентской области
            ClientSize = new Size(width, height);
            //driver Множитель горизонтальной масштабной группы
            float factorX = 1;
            //driver множитель вертикальной масштабной группы
            float factorY = 1;
            //driver Количество пикселей на одном логическом дюйме
            const float dpix = 96;

            // The scale factor is the screen DPI over 96, for example 144 / 96 = 1.5 at 150%
            // scaling, so the 847x570 client area becomes about 1270x855 before it is clamped.
            using (var graph = CreateGraphics())
            {
                //driver Вычисление множителей горизонтальной и вертикальной групп
                factorX = graph.DpiX / dpix;
                // Horizontal and vertical DPI are read separately, so the two factors can differ
                // and each one is clamped on its own axis below.
                factorY = graph.DpiY / dpix;
            }

            //driver Масштабирование формы
            Scale(new SizeF(factorX, factorY));
            //driver Определение размера рабочей области экрана
            Rectangle workingRectangle = Screen.PrimaryScreen.WorkingArea;
            //driver Максимально возможная высота дочерней формы
            int maxHeight = (int)(workingRectangle.Height * 0.80);
            //driver Максимально возможная ширина дочерней формы
            int maxWidth = (int)(workingRectangle.Width * 0.80);

            //driver Проверка установки масштаба в % выше 100%
            if ((factorY > 1) && (Height > maxHeight))
            {
                //driver Уменьшение высоты формы
                Height = maxHeight;
                //driver Обновление местоположения сверху
                Top = 0;
            }
            //driver Проверка установки масштаба в % выше 100%
            if ((factorX > 1) && (Width > maxWidth))
            {
                //driver Уменьшение ширины формы
                Width = maxWidth;
                //driver Обновление местоположения слева
                Left = 0;
            }
            //driver Метод применения временного макета формы
            ResumeLayout(false);
        }

        /// <summary>
        /// Получение Имя дебитора для обращения в документе 
        /// </summary>
        /// <returns></returns>
        public string GetDebitorName()
        {
            // Called from the page script through the IExternalAddRepayment contract, so the
            // signature must stay public and keep returning a string.
            return debitorName;
        }

        /// <summary>
        /// Получения всего дохода для ДЗ
        /// </summary>
        /// <returns></returns>
        public string GetAllIncomeForDebtorDebtId()
        {
            //driver Доходы конкурсной массы
            accountDS = AccountTransactionBO.GetIncomeForManProcIdAndDebtorDebtId(manProcId, debtorDebtId);
            // The list is rebuilt from the database on every call, so the page always gets the
            // current link state rather than a cached one.
            List<object> currentIncomeList = new List<object>();
            foreach (AccountDS.AccountTransactionRow transaction in accountDS.AccountTransaction)
            {
                // The property names become JSON keys read by the page script and read back by
                // SaveSelectedIncome (idIncome, isSelected), so renaming any of them breaks the
                // round trip.
                object rowData = new
                {
                    isSelected = false,
                    paymentDate = !transaction.Ispayment_dateNull() ? transaction.payment_date.ToShortDateString() : string.Empty,
                    payer = !transaction.IspayerNull() ? transaction.payer : string.Empty,
                    amount = !transaction.IsamountNull() ? transaction.amount.ToString().Replace(",", ".") : "0,00",
                    idIncome = transaction.transaction_id
                };
                currentIncomeList.Add(rowData);
            }
            // An empty income set serializes to "[]", and the page receives an empty list rather
            // than null.
            return js.Serialize(currentIncomeList);
        }

        /// <summary>
        /// Добавить новый доход
        /// </summary>
        /// <returns></returns>
        public string AddIncome()
        {
            // The bridge receives this form as a parameter and returns the new income as a string,
            // which is passed to the page unchanged.
            var income = debtorDebtBridge.AddIncome(debtorDebtId, this);
            GoogleAnalytics.Instance().SendAction("Конкурсная масса", "Дебиторская задолженность", "Создать доход");
            return income;
        }

        /// <summary>
        /// Сохранение выбранного списка дохода Гашения долга
        /// </summary>
        /// <param name="incomeList">Выбранные поступления дс</param>
        /// <param name="allIncomeList">Все списание поступлений дс</param>
        /// <returns></returns>
        public string SaveSelectedIncome(string incomeList, string allIncomeList)
        {
            debtorDebtBridge.SendStatisticsToDatamartSaveSelectedIncome();
            // allIncomeList must be a JSON array of objects; a non-array, a missing key or a
            // malformed Guid throws a cast, key or format exception before anything is saved.
            object[] allIncomeArray = (object[])js.DeserializeObject(allIncomeList);
            //driver Доходы конкурсной массы
            accountDS = AccountTransactionBO.GetIncomeForManProcId(manProcId);
            // The page's raw selection string is stored and returned as is; only allIncomeList
            // drives the database changes.
            SelectedIncome = incomeList;
            foreach (Dictionary<string, object> income in allIncomeArray)
            {
                var incomeString = (string)income["idIncome"];
                bool incomeIsSelected = (bool)income["isSelected"];
                Guid currentTransactionId = new Guid((string)income["idIncome"]);
                foreach (AccountDS.AccountTransactionRow transaction in accountDS.AccountTransaction)
                {
                    // Each page entry is matched against every loaded row, so the work grows as
                    // entries times rows; an id with no matching row is skipped silently.
                    if (transaction.transaction_id == currentTransactionId)
                    {
                        if (incomeIsSelected)
                        {
                            ((DataRow)transaction)["debtor_debt_id"] = debtorDebtId;
                            TransactionInfo transactionInfo = TransactionInfo.GetTransactionInfo(transaction, true);
                            transactionInfos.Add(transactionInfo);
                        }
                        else
                        {
                            // Deselecting clears the link only when the row points to this
                            // receivable, so an income linked to a different receivable is left
                            // alone.
                            if ((!transaction.Isdebtor_debt_idNull()) && transaction.debtor_debt_id == debtorDebtId)
                            {
                                ((DataRow)transaction)["debtor_debt_id"] = Guid.Empty;
                            }
                        }
                    }
                }
            }
            // All link changes are saved in one update, and only after the whole loop finishes; an
            // exception inside the loop saves nothing.
            AccountTransactionBO.Update(accountDS);
            if (!openFormOnLink)
            {
                GoogleAnalytics.Instance().SendAction("Конкурсная масса", "Дебиторская задолженность", "Добавить погашение");
            }
            else
            {
                GoogleAnalytics.Instance().SendAction("Конкурсная масса", "Дебиторская задолженность", "Связать с поступлением ДС");
            }
            // DialogResult is set before Close so the caller reads OK and the stored
            // transactionInfos after the dialog returns.
            DialogResult = DialogResult.OK;
            Close();
            return SelectedIncome;
        }

        //driver Обработчик события загрузки веб-страницы
        private void FormOpen(object sender, EventArgs e)
        {
            // Navigation starts on Load, so the page can only call the bridge methods once the
            // handle and fields are already set by the constructor.
            WebBrowser.Navigate(PathHelper.FormAddRepayment);

            SetContextMenuItemForInputElement();
            SendScreenToGoogleAnalitycs(Text);

        }

        /// <summary>
        ///     Обработчик закрытия формы
        /// </summary>
        /// <param name="sender">Объект - инициатор</param>
        /// <param name="e">Аргументы</param>
        private void FormClose(object sender, FormClosingEventArgs e)
        {
        }

        // Component overrides

        // dispose Освобождение неуправляемых ресурсов, используемых формой
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            // dispose Продолжение освобождения неуправляемых ресурсов
            base.Dispose(disposing);
        }

        // service Инициализация компонент формы
        private void InitializeComponent()
        {
            // Инициализация макета формы
            SuspendLayout();
            // Установка режима автоматического масштабирования формы
            AutoScaleDimensions = new SizeF(96, 96);
            AutoScaleMode = AutoScaleMode.Dpi;
            // Установка параметров шрифта каждого элемента управления формой
            Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
            // Установка стиля границы формы
            FormBorderStyle = FormBorderStyle.FixedDialog;
            // Определение координат расположения формы относительно левого верхнего угла рабочей области экрана
            Location = new System.Drawing.Point(0, 0);
            // Отключение кнопки развертывания формы
            MaximizeBox = false;
            // Отключение кнопки свертывания формы
            MinimizeBox = false;
            // Установка имени формы
            Name = "FormAddRepayment";
            // Установка начальной позиции формы
            StartPosition = FormStartPosition.CenterParent;
            // Форма добавления погашения дебиторской задолженности
            Text = "Добавление погашения дебиторской задолженности";
            // Регистрация обработчика события закрытия формы
            FormClosing += new FormClosingEventHandler(FormClose);
            // Регистрация обработчика события загрузки формы
            Load += new EventHandler(FormOpen);
            // Завершение изменений макета формы
            ResumeLayout(false);
        }
    }
}
