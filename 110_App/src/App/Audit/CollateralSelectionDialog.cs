#region System
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Newtonsoft.Json;
#endregion

#region GALRIRIX
using App.Resources;
using GARTARO.WebView2Adapter;
using Bankruptcy.Core;
#endregion

namespace App.Audit
{
    /// <summary>
    /// Класс формы выбора информации об имуществе
    /// </summary>
    [ComVisible(true)]
    public class CollateralSelectionDialog : Form
    {
        private const string IndexPageFileName = "selectionCollateralProperty.index.html";
        private System.ComponentModel.IContainer components = null;
        private UCWebView2Container webView;
        #region Private members

        /// <summary>
        /// Хранилище входной информации об имуществе (используется для заполнения формы)
        /// </summary>
        private List<CollateralItem> selectedItems = new List<CollateralItem>();
        #endregion

        #region Private methods
        /// <summary>
        /// Конструктор
        /// </summary>
        private CollateralSelectionDialog()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Вызов формы выбора информации об имуществе
        /// </summary>
        /// <param name="selItems">Элементы для определения выбранных записей на форме</param>
        public CollateralSelectionDialog(IEnumerable<CollateralItem> selItems) : this()
        {
            // Selected items are placed first; OrderByDescending is stable, so the order within
            // each group is kept.
            selectedItems = selItems.OrderByDescending(x => x.IsSelected).ToList();
        }

        /// <summary>
        /// Загрузка и предзаполнение формы
        /// </summary>
        /// <param name="sender">Источник события</param>
        /// <param name="e">Данные события</param>
        private void Form_Load(object sender, EventArgs e)
        {
            // The form itself is exposed to page script, which is why the class is ComVisible and
            // its public methods act as the page's callbacks.
            webView.ObjectForScriptng = this;
            webView.Navigate(AppPaths.CombineWithBase(StringTable.cFx()));
        }
        /// <summary>
        /// Очистка используемых ресурсов
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            webView = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // webView
            // 
            webView.Dock = DockStyle.Fill;
            webView.IsAvailableBrowserWarnMessages = false;
            webView.IsAvailableConsoleMessages = true;
            webView.IsAvailableRuntimeErrorMessages = true;
            webView.IsWebBrowserContextMenuAvailable = false;
            webView.Location = new Point(0, 0);
            webView.Name = StringTable.bib();
            webView.Size = new Size(784, 451);
            webView.TabIndex = 0;
            webView.UserAgent = StringTable.ao();
            // 
            // SelectCollateralPropertyForm
            // 
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new Size(784, 451);
            Controls.Add(webView);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = StringTable.cFY();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.cFy();
            Load += new EventHandler(Form_Load);
            this.ResumeLayout(false);
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Получить сериализованные выбранные данные об имуществе
        /// </summary>
        /// <returns></returns>
        public string SerializeSelection()
        {
            return JsonConvert.SerializeObject(GetSelectedItems());
        }
        /// <summary>
        /// Приём выбранной информации об имуществе
        /// </summary>
        /// <param name="json">Выбранные записи в формате json</param>
        public void AcceptSelectionJson(string json)
        {
            // The page's JSON replaces the input list completely, so items it leaves out are
            // dropped from the result.
            this.selectedItems = JsonConvert.DeserializeObject<List<CollateralItem>>(json);
            // DialogResult is set before Close so that ShowSelectionDialog sees OK and returns the
            // list.
            this.DialogResult = DialogResult.OK;
            Close();
        }
        /// <summary>
        /// Закрытие формы на кнопку "Отменить"
        /// </summary>
        public void CancelSelection()
        {
            // Only the result is set here; for a modal form that also hides it, and the caller
            // then returns null.
            this.DialogResult = DialogResult.Cancel;
        }
        #endregion

        #region Selection
        /// <summary>
        /// Выбранные элементы об имуществе
        /// </summary>
        public List<CollateralItem> GetSelectedItems()
        {
            // This is the live list, not a copy, so changes made by the caller show through.
            return selectedItems;
        }
        #endregion
    }
}
