/*
 * Hosts a local web page in a dialog and serves as the object that page calls back through, with
 * all data passed as JSON text. On Load the form sets itself as the scripting object and navigates
 * to the page. The page then fetches procedure finish data, requests message text, saves, and
 * closes the dialog with OK or Cancel. Opening the message-data form returns a task id at once and
 * later reports the outcome to the page by that id.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using OBVEVO.WebForms.Helpers;
using Newtonsoft.Json;
using GARTARO.ProcedureStatus.Interfaces;
using OBVEVO.Domain.ManagerProcedure;

namespace GARTARO.ProcedureStatus.Forms
{
    [ComVisible(true)]
    public partial class FormProcedureStatus : Form, IProcedureStatusExternal
	{
		private const string WEB_PATH = @"procedureStatus.index.html";
		private readonly IProcedureStatusController _controllerProvider;
		private readonly Guid _manProcId;
		private bool _isRd;
        private ProcedureFinishStatus _selectedStatus;
		public ProcedureFinishStatus SelectedStatus
		{
			get { return _selectedStatus; }
		}

		public FormProcedureStatus()
        {
            InitializeComponent();
		}
		public FormProcedureStatus(IProcedureStatusController controller, Guid manProcId, bool isRd)
		{
			_controllerProvider = controller;
			_manProcId = manProcId;
			_isRd = isRd;
			InitializeComponent();
		}
		#region IExternal

		public string GetContent()
		{
			// The controller's finish info for this procedure is serialized to a JSON string for
			// the page to parse.
			return JsonConvert.SerializeObject(_controllerProvider.GetProcedureFinishInfo(_manProcId, _isRd));
		}

		public string GetNewEfrsbText(string modelJson)
		{
			var model = JsonConvert.DeserializeObject<ManagerProcedureFinishModel>(modelJson);
			return _controllerProvider.PrepareEfrsbMessage(model, _isRd);
		}

		public string IsProcedureRD()
		{
			// Returns the JSON text true or false rather than a bool.
			return JsonConvert.SerializeObject(_isRd);
		}

		#endregion IExternal

		#region IProcedureStatusExternal

		public string OpenEfrsbMessageDataForm(string modelJson)
		{
			var model = JsonConvert.DeserializeObject<ManagerProcedureFinishModel>(modelJson);
			_selectedStatus = model.ProcedureFinishStatus;
			// The worker thread marshals the controller call back onto the UI thread and blocks
			// until it returns, so the script call itself returns without waiting.
			var task = Task.Run(() =>
			{
				return this.Invoke(new Func<string>(() => _controllerProvider.OpenEfrsbMessageDataForm(model, _isRd, this)));
			});

			// Runs on a pool thread, so results go through InvokeScript: a fault calls fail with
			// the id, otherwise success with the id and the returned text.
			task.ContinueWith(t =>
			{
				// Получить результат из задачи, для передачи скрипту
				if (t.IsFaulted)
					InvokeScript("window.externalObj.fail", t.Id.ToString());
				else
					InvokeScript("window.externalObj.success", t.Id.ToString(), t.Result);
			});

			return task.Id.ToString();
		}

		public void CloseForm()
		{
			// DialogResult is set before Close so the caller of ShowDialog receives Cancel.
			DialogResult = DialogResult.Cancel;
			Close();
		}

		public void SaveForm(string procedureFinishDataJson, bool closeAfterSave)
		{
			var procedureFinish = JsonConvert.DeserializeObject<ManagerProcedureFinishModel>(procedureFinishDataJson);
			_controllerProvider.SaveProcedureFinishData(procedureFinish, _isRd);
            // If the save call throws, the status stays unchanged.
            _selectedStatus = procedureFinish.ProcedureFinishStatus;
			if (closeAfterSave)
			{
                DialogResult = DialogResult.OK;
				Close();
			}
		}

		public void SendStatistic(int markNumber)
		{
			_controllerProvider.SendStatistic(markNumber);
		}

		private void FormProcedureStatus_Load(object sender, EventArgs e)
		{
			// The scripting object must be set before navigation so the page can reach this form
			// as "external".
			ucWebView2.ObjectForScriptng = this;

			var path = PathHelper.GetPath(WEB_PATH);
			ucWebView2.Navigate(path);
		}

		#endregion IProcedureStatusExternal

		#region InvokeScript

		private delegate void InvokeScriptDelegate(string script, params object[] args);

		public void InvokeScript(string script, params object[] args)
		{
			// Posts only when called off the UI thread and the form is not disposed; otherwise
			// nothing is sent.
			if (!IsDisposed && InvokeRequired)
			{
				BeginInvoke(new InvokeScriptDelegate(InvokeScriptLocal), script, args);
			}
		}

		private void InvokeScriptLocal(string script, params object[] args)
		{
			// Each argument is sent as an escaped string literal, so the script receives text even
			// for numbers.
			var args1 = string.Join(", ", Array.ConvertAll(args, t => JsonConvert.SerializeObject(t.ToString())));
			// For example, script window.externalObj.success with args 5 and ok gives
			// window.externalObj.success("5", "ok");
			var script1 = string.Format("{0}({1});", script, args1);

			if (ucWebView2.IsHandleCreated)
				ucWebView2.InvokeScript(script1);
		}

		#endregion InvokeScript
	}
}
