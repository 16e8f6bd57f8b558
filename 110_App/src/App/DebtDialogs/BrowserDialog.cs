namespace App.DebtDialogs
{
    using System;
    using System.Windows.Forms;
    using App.Core;
    using App.Resources;
    using App.Views;
    using Bankruptcy.Core;
    using DataSync;

    /// <summary>
    /// Прожиточный минимум.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class BrowserDialog : BrowserFormBase, ICache
    {
        /// <summary>
        /// Должник.
        /// </summary>
        readonly DebtorTable.DebtorRow debtor;

        /// <summary>
        /// Сериализация/десериализация в/из JSON формат.
        /// </summary>
        readonly System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();

        /// <summary>
        /// Строка в формате JSON, содержащая сведения о выбранном прожиточном минимуме.
        /// </summary>
        public string Result = String.Empty;

        /// <summary>
        /// Экземпляр класса log4net.LogManager.
        /// </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(BrowserDialog));

        #region Конструкторы

        /// <summary>
        /// Конструктор по умолчанию.
        /// </summary>
        public BrowserDialog() : base()
        {
            // Конфигурация компонентов
            this.InitializeComponent();

            // Keeping ScriptErrorsSuppressed false lets script errors in the page show as the
            // browser's error dialogs instead of being hidden. This constructor leaves debtor
            // null, and FetchEntry reads it, so FetchEntry needs the constructor that takes a row.
            aait.ScriptErrorsSuppressed = false;
        }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="debtorRow">Должник.</param>
        public BrowserDialog(DebtorTable.DebtorRow debtorRow) : base()
        {
            // Конфигурация компонентов
            this.InitializeComponent();

            debtor = debtorRow;
            aait.ScriptErrorsSuppressed = false;
        }

        #endregion

        #region Методы

        /// <summary>
        /// Конфигурация компонентов.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(592, 271);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "P020";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Расчет прожиточного минимума";
            this.Load += new System.EventHandler(this.OnFormLoad);
            this.ResumeLayout(false);
        }

        #region Обработчики событий

        /// <summary>
        /// Обработчик события загрузки формы.
        /// </summary>
        /// <param name="sender">Отправитель, вызвавший событие.</param>
        /// <param name="e">Аргументы, связанные с событием.</param>
        private void OnFormLoad(object sender, EventArgs e)
        {
            aait.Navigate(AppPaths.Utilities);
            base.HookContextMenu();
            this.LogInfo(Text, Array.Empty<object>());
        }

        #endregion

        #region Учет прожиточного минимума

        /// <summary>
        /// Получить сведения о прожиточном минимуме должника.
        /// </summary>
        /// <returns>Строка в формате JSON, содержащая сведения о прожиточном минимуме.</returns>
        public string FetchEntry()
        {
            string year = StringTable.ExO();
            string date = debtor.I;
            string sum = string.Empty;

            // When aG is set, the year text, date and sum all come from the second set of fields
            // (Exp, K, aH). Otherwise they come from the first set (ExO, I, ag). Sum stays an
            // empty string whenever the matching Cb or Ca check returns true.
            if (debtor.aG)
            {
                year = StringTable.Exp();
                date = debtor.K;

                if (!debtor.Cb())
                {
                    sum = debtor.aH.ToString();
                }
            }
            else if (!debtor.Ca())
            {
                sum = debtor.ag.ToString();
            }

            // The property names become the JSON keys Year, Date and Sum, so renaming them changes
            // what the page receives.
            var result = new
            {
                Year = year,
                Date = date,
                Sum = sum
            };

            return serializer.Serialize(result);
        }

        /// <summary>
        /// Select данного ПМ.
        /// </summary>
        /// <param name="json">Строка в формате JSON, которая содержит выбранный период ПМ.</param>
        public void Store(string json)
        {
            // Result is set before the dialog ends because the caller reads it only after the OK
            // result.
            Result = json;

            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Cancel расчет.
        /// </summary>
        /// <param name="error">Ошибка.</param>
        public void Remove(string error)
        {
            // Closes without setting Result, so Result keeps its empty default unless Store ran
            // first.
            Close();
        }
        #endregion

        #endregion
    }
}
