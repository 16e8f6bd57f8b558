/*
 * Loads a list of browser actions from an XML resource embedded in the assembly and fills in
 * absolute URLs for them. It then opens the posting form with a chain built around the action the
 * user picked. The host comes from the app setting when present; otherwise a default is chosen by
 * ControllerEFRSB.IsNewEFRSB. AvailableActions, ParamsVault and CurrentActionChain are shared with
 * the form, which reads them through its Controller field.
 */
using System;
using System.Configuration;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml.Serialization;
using Interop.Elrolor.Controller;

namespace Interop.Elrolor
{
	[ComVisible(true)]
	public class ElrolorActionController
	{
		public ElrolorActionController(string configName)
		{
			// Stays null when no resource name contains configName.
			AvailableActions = this.LoadActionsFromConfig(configName);
			ConfigName = configName;

		}

		public string HostName
		{
			get
			{
				// Read from configuration on first access and cached for later calls.
				if (this.hostName == null)
				{
					this.hostName = this.GetHostNameFromAppSettingsKey();
				}
				return this.hostName;
			}
		}

		public FormElrolorPostMessage OpenFormWithAction(string readbleName, IWin32Window owner = null)
		{
			FormElrolorPostMessage form = new FormElrolorPostMessage();
			form.Controller = this;
			CurrentActionChain = new ElrolorActionChain(AvailableActions, AvailableActions.GetActionByReadbleName(readbleName));
			// On primary screens narrower than 1650 pixels, the form gets a smaller starting size.
			if (Screen.PrimaryScreen.Bounds.Width < 1650) form.Size = new System.Drawing.Size(new System.Drawing.Point(810, 600));
			// Without an owner, the form opens modeless and is returned while still open. With an
			// owner, ShowDialog blocks until the form closes, then the form is disposed and null
			// is returned.
			if (owner == null)
				form.Show();
			else
			{
				form.ShowDialog(owner);
				form.Dispose();
				form = null;
			}
			return form;
		}

		public string GetMsgTextToShow()
		{
			string systemName = this.CurrentActionChain.CurrentAction.SystemName;
			// "login" gets a credentials prompt, FillOrganizationForm gets the debtor-saving
			// prompt, and every other action gets the message-saving prompt.
			if (systemName == "login")
			{
				return "Для доступа к ЕФРСБ введите ваши учетные данные";
			}
			if (systemName != "FillOrganizationForm")
			{
				return "Проверьте и откорректируйте при необходимости введенные данные. Для добавления сообщения нужно сохранить и подписать информацию";
			}
			return "Проверьте и откорректируйте при необходимости введенные данные. Для добавления должника нужно сохранить и подписать информацию";
		}

		public string LoadScriptByName(string name)
		{
			Assembly executingAssembly = Assembly.GetExecutingAssembly();
			string result = "";
			string[] manifestResourceNames = executingAssembly.GetManifestResourceNames();
			foreach (string text in manifestResourceNames)
			{
				// Matches a case-insensitive substring anywhere in the resource name and returns
				// the first hit in manifest order. ElrolorAction.GetCurActionScriptByType, by
				// contrast, matches whole dot-separated segments.
				bool flag = text.ToLower().IndexOf(name.ToLower()) != -1;
				if (flag)
				{
					return new StreamReader(executingAssembly.GetManifestResourceStream(text)).ReadToEnd();
				}
			}
			return result;
		}

		private ElrolorActionList LoadActionsFromConfig(string configName)
		{
			XmlSerializer xmlSerializer = new XmlSerializer(typeof(ElrolorActionList));
			Assembly executingAssembly = Assembly.GetExecutingAssembly();
			string[] manifestResourceNames = executingAssembly.GetManifestResourceNames();
			foreach (string text in manifestResourceNames)
			{
				// A case-sensitive substring match; only the first matching resource is
				// deserialized.
				bool flag = text.IndexOf(configName) != -1;
				if (flag)
				{
					Stream manifestResourceStream = executingAssembly.GetManifestResourceStream(text);
					ElrolorActionList elrolorActionList = xmlSerializer.Deserialize(manifestResourceStream) as ElrolorActionList;
					this.FillActionsWithUrls(elrolorActionList);
					return elrolorActionList;
				}
			}
			return null;
		}

		/// <summary>
		/// Заполняет действия(указывает абсолютный адрес страницы для процесса и проверки)
		/// </summary>
		private void FillActionsWithUrls(ElrolorActionList actionList)
		{
			// A null or empty list leaves nothing to fill, including a failed cast from the
			// deserializer.
			if (actionList == null || actionList.Count == 0)
			{
				return;
			}

			var fedrespursUrl = GetHostNameFromAppSettingsKey();

			foreach (var action in actionList)
			{
				// URLs that already start with "http" are kept. Other values are joined straight
				// onto the host, whose trailing slashes are trimmed when it comes from the
				// setting. A path like "/page" therefore becomes host + "/page".
				if (!string.IsNullOrEmpty(action.CheckUrl) && !action.CheckUrl.StartsWith("http"))
				{
					action.CheckUrl = string.Format("{0}{1}", fedrespursUrl, action.CheckUrl);
				}

				if (!string.IsNullOrEmpty(action.UrlForProcess) && !action.UrlForProcess.StartsWith("http"))
				{
					action.UrlForProcess = string.Format("{0}{1}", fedrespursUrl, action.UrlForProcess);
				}
			}
		}
		
		private string GetHostNameFromAppSettingsKey()
		{
			// Falls back to the default only when the "FedresursUrl" key is absent.
			return
				ConfigurationManager.AppSettings["FedresursUrl"]?.TrimEnd('/') ??
				GetDefaultHostName();
		}

		/// <summary>
		/// Хост-нейм для запросов на федресурс старого интерфейса
		/// </summary>
		public const string DEF_FEDRESURS_HOSTNAME = "https://old.bankrot.fedresurs.ru";

		/// <summary>
		/// Хост-нейм для запросов на федресурс нового интерфейса
		/// </summary>
		public const string DEF_FEDRESURS_HOSTNAME_V3 = "https://bankrot-lk.fedresurs.ru";

		private string GetDefaultHostName()
		{
            // Chooses the new-interface host when ControllerEFRSB.IsNewEFRSB is set, and the
            // old-interface host otherwise.
            return ControllerEFRSB.IsNewEFRSB ? DEF_FEDRESURS_HOSTNAME_V3 : DEF_FEDRESURS_HOSTNAME;
		}

		public readonly string ConfigName;

		/// <summary>
		/// A key/value store that actions read their script parameters from by name.
		/// </summary>
		public ElrolorActionParams ParamsVault = new ElrolorActionParams();
        public ElrolorActionList AvailableActions;

		private string hostName;

		/// <summary>
		/// Replaced on each OpenFormWithAction call before the form loads.
		/// </summary>
		public ElrolorActionChain CurrentActionChain;
	}
}
