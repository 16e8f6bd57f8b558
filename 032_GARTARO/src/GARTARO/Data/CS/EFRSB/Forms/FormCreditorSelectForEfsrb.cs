using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using OBVEVO.Common;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb;
using OBVEVO.WebForms.Helpers;

namespace GARTARO.Data.CS.EFRSB.Forms
{
	/// <summary>
	/// Форма выбора кредиторов для отправки на сайт ЕФРСБ
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class FormCreditorSelectForEfsrb
		: Form
	{
        #region Поля

		/// <summary>
		/// This folder is combined with INDEX_FILE, and the result is resolved through
		/// PathHelper.GetPath to find the page to load.
		/// </summary>
		public const string WEB_FORM_FOLDER = "efrsb"; // Каталог, в котором лежат данные запрашиваемые в веб-форме
        private const string INDEX_FILE = "CreditorSelectForEfsrb.index.html"; // файл с веб-содержимым

		/// <summary>
		/// Выбранные пункты с нумерацией для заполнения финального отчета на ЕФРСБ
		/// </summary>
	    private List<CreditorSelectForEfrsbInfo> _selectedCreditorClaims;

		/// <summary>
		/// Процедура выбранных кредиторов
		/// </summary>
	    private System.Guid _selectedManagerProcedureId;

		/// <summary>
		/// Id АУ
		/// </summary>
	    private System.Guid? _managerId;

		private System.ComponentModel.IContainer components = null;
		private GARTARO.WebView2Adapter.UCWebView2Container ucWV2Container;

	    #endregion

		#region Свойства

		/// <summary>
		/// Выбранные пункты с нумерацией для заполнения финального отчета на ЕФРСБ
		/// </summary>
		public List<CreditorSelectForEfrsbInfo> SelectedCreditorClaims
		{
			get { return this._selectedCreditorClaims; }
			set { this._selectedCreditorClaims = value; }
		}

		/// <summary>
		/// Процедура выбранных кредиторов
		/// </summary>
		public System.Guid SelectedManagerProcedureId
		{
			get { return this._selectedManagerProcedureId; }
			set { this._selectedManagerProcedureId = value; }
		}

		/// <summary>
		/// Id АУ
		/// </summary>
		public System.Guid? ManagerId
		{
			get { return this._managerId; }
			set { this._managerId = value; }
		}

		#endregion

		#region Конструкторы

		/// <summary>
		/// Private-конструктор
		/// </summary>
		private FormCreditorSelectForEfsrb()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Конструктор
		/// </summary>
		public FormCreditorSelectForEfsrb(System.Guid? managerId)
			: this()
		{
			this.ManagerId = managerId;
		}

		#endregion

		#region Методы

		/// <summary>
		/// Загрузка формы
		/// </summary>
		private void FormCreditorSelectForEfsrb_Load(object sender, System.EventArgs e)
		{
			// The scripting object is set before navigation, so the page can call the public
			// methods below under the name "external" from the moment it loads.
			this.ucWV2Container.ObjectForScriptng = this;
			this.ucWV2Container.Navigate(PathHelper.GetPath(System.IO.Path.Combine(FormCreditorSelectForEfsrb.WEB_FORM_FOLDER, FormCreditorSelectForEfsrb.INDEX_FILE)));
		}

        #endregion

        #region Доступ из JS

        /// <summary>
        /// Вызывается из JS 
        /// Поиск по АУ-ам, по ФИО
        /// </summary>
        public string FindManagerProcedure(string queryText)
        {
			// Methods called from script return a task id at once. The result arrives later
			// through InvokeExternalObjectSuccess or InvokeExternalObjectFail with the same id, so
			// the page must match replies by that id.
			return TaskExecutor(() =>
			{
				var qmp = new QueryManagerProcedure
				{
					QueryText = queryText,
					ManagerId = this.ManagerId
				};
				return ObjToJSON(ManagerProcedureBO.FindByDebtorName(qmp));
			});
        }

		/// <summary>
		/// Вызывается из JS 
		/// Поиск по ФИО кредитора и дате поступления
		/// </summary>
		public string FindCreditorClaim(string query)
		{
			// The query arrives as JSON text and is deserialized into QueryCreditorClaim on the
			// worker thread.
			return TaskExecutor(() => ObjToJSON(CreditorClaimBO.FindByCreditorNameOrClaimReceiptDate(Newtonsoft.Json.JsonConvert.DeserializeObject<QueryCreditorClaim>(query))));
		}

		/// <summary>
		/// Вызывается из JS
		/// Запрос и выдача Yes/No "Да" "Нет"
		/// </summary>
		public string AlertYesNo(string messageText)
		{
			return TaskExecutor(() => ObjToJSON(Alert.YesNo(this, messageText)));
		}

		/// <summary>
		/// Вызывается из JS
		/// Создать необходимые данные и закрыть форму
		/// </summary>
		public void OkForm(string json)
		{
			// The script passes a JSON array of selected claims. The procedure id is taken from
			// the first element only.
			this.SelectedCreditorClaims =  Newtonsoft.Json.JsonConvert.DeserializeObject<List<CreditorSelectForEfrsbInfo>>(json);
			var firstClaim = this.SelectedCreditorClaims != null ? this.SelectedCreditorClaims.FirstOrDefault() : null;
			if (firstClaim != null)
				this.SelectedManagerProcedureId = firstClaim.ManagerProcedureId;

			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		/// <summary>
		/// Вызывается из JS
		/// Закрыть форму
		/// </summary>
		public void CloseForm()
		{
			this.DialogResult = DialogResult.Cancel;
		}

        #endregion

        #region Рабочие методы, хелперы

        /// <summary>
        /// Конвертирует параметр obj (объект, null, строка) в Json строку
        /// </summary>
        private string ObjToJSON(object obj)
        {
			// Null and the empty string both give an empty string rather than JSON. A non-empty
			// string is serialized as a quoted JSON string, so abc becomes "abc" with quotes.
			if (obj is string)
			{
				if (!string.IsNullOrEmpty((string)obj))
					return Newtonsoft.Json.JsonConvert.SerializeObject(obj);
				else
					return string.Empty;
			}
			else if (obj != null)
				return Newtonsoft.Json.JsonConvert.SerializeObject(obj);
			else
				return string.Empty;
        }

		/// <summary>
		/// Рапортует о завершении футуре
		/// </summary>
		private void ReportFuture(System.Threading.Tasks.Task<string> f)
		{
			this.ReportFuture(f, (f.IsCanceled || f.IsFaulted) ? string.Empty : f.Result);
		}

		/// <summary>
		/// Рапортует о завершении футуре
		/// </summary>
		private void ReportFuture(System.Threading.Tasks.Task f)
		{
			this.ReportFuture(f, string.Empty);
		}

		/// <summary>
		/// Рапортует о завершении футуре
		/// </summary>
		private void ReportFuture(System.Threading.Tasks.Task f, string result)
		{
			// A cancelled or faulted task is reported as a failure, and a completed task as a
			// success, each with the task's id.
			if (f.IsCanceled || f.IsFaulted)
				this.ucWV2Container.InvokeExternalObjectFail(f.Id, result);
			else
				this.ucWV2Container.InvokeExternalObjectSuccess(f.Id, result);
		}

		/// <summary>
		/// Исполнить действие
		/// </summary>
		private string TaskExecutor(System.Action action)
		{
			// The work runs on the thread pool. The id is returned before the work finishes, and
			// the result is reported by the continuation.
			var task = System.Threading.Tasks.Task.Run(action);
			task.ContinueWith(this.ReportFuture);
			return task.Id.ToString();
		}

		/// <summary>
		/// Вычислить функцию
		/// </summary>
		private string TaskExecutor(System.Func<string> func)
		{
			var t = System.Threading.Tasks.Task.Run(func);
			t.ContinueWith(this.ReportFuture);
			return t.Id.ToString();
		}

        #endregion

		#region Код, созданный конструктором форм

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
			this.ucWV2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
			this.SuspendLayout();
			// 
			// ucWV2Container
			// 
			this.ucWV2Container.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ucWV2Container.IsAvailableBrowserWarnMessages = false;
			this.ucWV2Container.IsAvailableConsoleMessages = true;
			this.ucWV2Container.IsAvailableRuntimeErrorMessages = true;
			this.ucWV2Container.IsBuiltInErrorPageEnabled = false;
			this.ucWV2Container.IsWebBrowserContextMenuAvailable = false;
			this.ucWV2Container.Location = new System.Drawing.Point(0, 0);
			this.ucWV2Container.Name = "ucWV2Container";
			this.ucWV2Container.ObjectForScriptingName = "external";
			this.ucWV2Container.Size = new System.Drawing.Size(900, 510);
			this.ucWV2Container.TabIndex = 0;
			this.ucWV2Container.UserAgent = "";
			// 
			// FormCreditorSelectForEfsrb
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(900, 510);
			this.Controls.Add(this.ucWV2Container);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormCreditorSelectForEfsrb";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Выбор требований для публикации на ЕФРСБ";
			this.Load += new System.EventHandler(this.FormCreditorSelectForEfsrb_Load);
			this.ResumeLayout(false);
		}

		#endregion
    }
}
