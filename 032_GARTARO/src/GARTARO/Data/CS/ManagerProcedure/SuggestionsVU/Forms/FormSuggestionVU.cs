/*
 * Modal dialog that shows the suggestion list in a WebView2 page and lets the page's script pick
 * an entry or create one. The constructor copies the given DataSet rows into a list of models. On
 * load, the form registers itself as the script object and opens the local index page. The page
 * reads data through GetData and GetSelectedItem and ends the dialog through OkForm or CloseForm;
 * only OkForm sets SelectedSuggestion, which the caller reads after ShowDialog returns.
 */
using GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Model;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.WebForms.Helpers;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Forms
{
    /// <summary>
    /// Needed so page script can call this form's public methods once the form is set as
    /// ObjectForScriptng.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormSuggestionVU : Form
    {
        #region Внутренние переменные

        private const string INDEX_PAGE = "suggestionVU.index.html";

        /// <summary> Список предложений ВУ для отображения </summary>
        private SuggestionDS _suggestionDS;

        /// <summary> Модель для отображения в таблице на основе DataSet со справочником </summary>
        private List<SuggestionVUModel> _dataListForView;

        /// <summary> Выбранное предложение </summary>
        private SuggestionVUModel _selectedSuggestion;

        /// <summary> Текущая процедура </summary>
        private Guid _manProcId;

        /// <summary>
        /// Returned by OkForm when the page sends the literal text "null"; its id is generated when
        /// the form is created, so it is not Guid.Empty.
        /// </summary>
        private readonly SuggestionVUModel _newSuggestion = new SuggestionVUModel()
        {
            SuggestionId = Guid.NewGuid(),
            SuggestionText = string.Empty,
            IsCustom = false
        };

        #endregion

        #region Внутренние функции

        /// <summary> Сформировать json для отображения в таблице с предложениями  </summary>
        public string GetData()
        {
            return JsonConvert.SerializeObject(_dataListForView);
        }

        /// <summary> Сформировать json с описанием выделенного предложения для добавления в форму Редктировать процедру </summary>
        public string GetSelectedItem()
        {
            return Controllers.SuggestionController.GetSelectedSuggestion(_manProcId);
        }

        /// <summary> Возвращает выбранное предложение </summary>
        public SuggestionVUModel SelectedSuggestion
        {
            get { return _selectedSuggestion; }
        }

        /// <summary> Вызывается из javascript для сохранения на форме Предложение ВУ </summary>
        public void OkForm(string json)
        {
            // The json text is compared exactly with the four-character string "null". Any other
            // text must deserialize into the model, and malformed JSON makes JsonConvert throw
            // here.
            _selectedSuggestion = json == "null" ? _newSuggestion : JsonConvert.DeserializeObject<SuggestionVUModel>(json);
            // Set before Close so the caller's check after ShowDialog sees OK.
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary> Закрыть форму на форме Предложение ВУ </summary>
        public void CloseForm()
        {
            // Setting DialogResult alone closes a modal form; SelectedSuggestion is not touched.
            DialogResult = DialogResult.Cancel;
        }
        #endregion

        /// <summary> Конструктор класса </summary>
        public FormSuggestionVU(Guid manProcId, SuggestionDS suggestions)
        {
            InitializeComponent();

            //id текщей процедуры
            _manProcId = manProcId;

            //кэшируем
            _suggestionDS = suggestions;

            // Copied once here, so rows added to the DataSet later do not appear in the page.
            _dataListForView = _suggestionDS.Suggestion
                .Select(g => new SuggestionVUModel()
                {
                    SuggestionId = g.id_suggestion,
                    SuggestionText = g.suggestion_text,
                    IsCustom = g.custom
                }).ToList();

        }

        private void FormSuggestionVU_Load(object sender, EventArgs e)
        {
            ucWV2Container.ObjectForScriptng = this;
            ucWV2Container.Navigate(PathHelper.GetPath(INDEX_PAGE));
        }

        private System.ComponentModel.IContainer components = null;

        private UCWebView2Container ucWV2Container;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.ucWV2Container = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWV2Container
            // 
            this.ucWV2Container.Dock = DockStyle.Fill;
            this.ucWV2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWV2Container.IsAvailableConsoleMessages = true;
            this.ucWV2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWV2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWV2Container.Location = new System.Drawing.Point(0, 0);
            this.ucWV2Container.Name = "ucWV2Container";
            this.ucWV2Container.Size = new System.Drawing.Size(759, 278);
            this.ucWV2Container.TabIndex = 0;
            this.ucWV2Container.UserAgent = "";
            // 
            // FormSuggestionVU
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(759, 278);
            this.Controls.Add(this.ucWV2Container);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormSuggestionVU";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Предложение ВУ";
            this.Load += new EventHandler(this.FormSuggestionVU_Load);
            this.ResumeLayout(false);
        }
    }
}
