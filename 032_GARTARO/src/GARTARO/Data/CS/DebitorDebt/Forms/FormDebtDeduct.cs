/*
 * Hosts a web page in a browser control and lets the page's script call back into the form. The
 * page fetches the deduction model as JSON through GetData, then either sends edited JSON to
 * OkForm, which replaces the model and closes with OK, or calls CloseForm to close with Cancel.
 * After Cancel, debtdeduct still holds the model given to the constructor.
 */
using OBVEVO.Common;
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using GARTARO.Data.CS.DebitorDebt.Model;
using OBVEVO.WebForms.Helpers;
using GARTARO.Data.CS;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
    /// <summary>
    ///     Форма для списания дебиторской задолженности
    /// </summary>
    [ComVisible(true)]
    // uses Model/DebtDeductModel.cs
    public class FormDebtDeduct : Form
    {
        /// <summary>
        /// Public so the opener can read the result once the dialog returns.
        /// </summary>
        public DebtDeductModel debtdeduct;
        /// <summary>
        ///     Конструктор формы
        /// </summary>
        /// <param name="debtDeductModel"></param>
        public FormDebtDeduct(DebtDeductModel debtDeductModel)
        {
            InitializeComponent();
            debtdeduct = debtDeductModel;
        }

        /// <summary>
        ///     Открытие формы в браузере
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FormOpen(object sender, EventArgs e)
        {
            // Set before Navigate so the page's script can reach this form's public methods
            // through window.external; this relies on the class being ComVisible.
            wbDeduct.ObjectForScripting = this;
            wbDeduct.Navigate(PathHelper.FormDebtDeduct);
        }

        /// <summary>
        /// Получение результов на javascript
        /// </summary>
        /// <returns></returns>
        public string GetData()
        {
            return (debtdeduct.GetJson());
        }
        /// <summary>
        /// Запись результов из javascript
        /// </summary>
        /// <returns></returns>
        public void OkForm(string json)
        {
            // The model is rebuilt from the page's JSON, discarding the constructor's instance,
            // before the dialog result is set.
            debtdeduct = DebtDeductModel.GetDebtDeduct(json);
            DialogResult = DialogResult.OK;
            this.Close();
        }
        public void CloseForm()
        {
            // Setting Cancel explicitly gives the opener the same outcome as the window's close
            // button.
            DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Вывод сообщения
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        public bool AlertYesNo(string message)
        {
            // Passes this form as the first argument and returns the user's yes/no answer to the
            // script.
            return (Alert.YesNo(this, message));
        }
        #region Код, автоматически созданный конструктором форм Windows

        // Поля

        private IContainer components;
        private WebBrowser wbDeduct;

        // Служебные методы

        // Очистка используемых ресурсов

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        ///     Инициализация компонент формы
        /// </summary>
        private void InitializeComponent()
        {
            wbDeduct = new WebBrowser();
            SuspendLayout();
            // 
            // wbDeduct
            // 
            wbDeduct.Dock = DockStyle.Fill;
            wbDeduct.Location = new System.Drawing.Point(0, 0);
            wbDeduct.MinimumSize = new System.Drawing.Size(20, 20);
            wbDeduct.Name = "wbDeduct";
            wbDeduct.Size = new System.Drawing.Size(800, 450);
            wbDeduct.TabIndex = 0;
            // 
            // FormDebtDeduct
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(800, 450);
            Controls.Add(wbDeduct);
            Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FormDebtDeduct";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Списание дебиторской задолженности";
            Load += new EventHandler(FormOpen);
            ResumeLayout(false);
        }
        #endregion
    }
}
