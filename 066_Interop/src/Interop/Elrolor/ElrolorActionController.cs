/*
 * Loads the list of actions from an embedded XML resource and rewrites their relative URLs onto
 * the configured Fedresurs host. It then opens the browser form on a chain built around the action
 * the user picked. The form reads CurrentActionChain during its Load, so the chain must exist
 * before the form is shown. HostName is also the value the form checks navigation targets against.
 */
using System;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Drawing;
using System.Configuration;

namespace Interop.Elrolor
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ElrolorActionController
    {
        public ElrolorActionList AvailableActions;
        public ElrolorActionParams ParamsVault = new ElrolorActionParams();
        public ElrolorActionChain CurrentActionChain;
        public readonly string ConfigName;
        public const string DEF_FEDRESURS_HOSTNAME = "https://old.bankrot.fedresurs.ru";
        /// <summary>
        /// The host is computed on first read and cached, so a later change to the config is not
        /// seen here.
        /// </summary>
        public string HostName
        {
            get
            {
                if (_hostName == null)
                {
                    _hostName = GetFedresursHost();
                }
                return _hostName;
            }
        }

        private string _hostName = null;

        public ElrolorActionController(string configName)
        {
            // AvailableActions is null when no resource name contains configName.
            AvailableActions = Deserialize(configName);
            ConfigName = configName;
        }

        /// <summary>
        /// The controller and the chain are assigned before Show or ShowDialog, because showing the
        /// form runs its Load handler, which navigates to the chain's first URL. On screens
        /// narrower than 1650 pixels a smaller size is requested. Without an owner, the form opens
        /// modeless and is returned. With an owner, it is shown modally, disposed after it closes,
        /// and null is returned.
        /// </summary>
        public FormElrolorPostMessage OpenFormWithAction(string readbleName, IWin32Window owner = null)
        {
            FormElrolorPostMessage temp = new FormElrolorPostMessage();
            temp.Controller = this;
            CurrentActionChain = new ElrolorActionChain(AvailableActions, AvailableActions.GetActionByReadbleName(readbleName));
            if (Screen.PrimaryScreen.Bounds.Width < 1650)
            {
                temp.Size = new Size(new Point(810,600));
            }
            if (owner == null)
                temp.Show();
            else
            {
                temp.ShowDialog(owner);
                temp.Dispose();
                temp = null;
            }
            return temp;
        }

        /// <summary>
        /// Picks the prompt from the current action's system name: a credentials prompt for
        /// "login", a debtor-form prompt for "FillOrganizationForm" and a message-form prompt for
        /// every other action.
        /// </summary>
        public string GetMsgTextToShow()
        {
            switch (CurrentActionChain.CurrentAction.SystemName)
            {
                case "login":
                    return "Для доступа к ЕФРСБ введите ваши учетные данные";
                case "FillOrganizationForm":
                    return "Проверьте и откорректируйте при необходимости введенные данные. Для добавления должника нужно сохранить и подписать информацию";
                default:
                    return "Проверьте и откорректируйте при необходимости введенные данные. Для добавления сообщения нужно сохранить и подписать информацию";
            }

        }

        /// <summary>
        /// Same lookup as ElrolorAction.GetCurActionScriptByType: a case-insensitive substring match,
        /// first match wins, empty string when none match.
        /// </summary>
        public string LoadScriptByName(string name)
        {
            System.Reflection.Assembly _assembly = System.Reflection.Assembly.GetExecutingAssembly();
            string scriptString = "";
            
            foreach (string resourceName in _assembly.GetManifestResourceNames())
            {
                // With name "login", a resource named "Scripts.login_chk.js" also matches, because
                // the lowercased name is searched anywhere inside the lowercased resource name.
                // The first hit in manifest order is returned.
                if (resourceName.ToLower().IndexOf(name.ToLower()) != -1)
                {
                    System.IO.Stream resFileStream = _assembly.GetManifestResourceStream(resourceName);
                    System.IO.StreamReader reader = new System.IO.StreamReader(resFileStream);
                    return reader.ReadToEnd();
                }
            }
            return scriptString;

        }

        private ElrolorActionList Deserialize(string configName)
        {
            XmlSerializer xmlModdifers = new XmlSerializer(typeof(ElrolorActionList));
            System.Reflection.Assembly _assembly = System.Reflection.Assembly.GetExecutingAssembly();
            foreach (string resourceName in _assembly.GetManifestResourceNames())
            {
                // Uses a case-sensitive substring test on the resource name. The first match is
                // deserialized as an ElrolorActionList, and its URLs are rewritten before it is
                // returned.
                if (resourceName.IndexOf(configName) != -1)
                {
                    System.IO.Stream resFileStream = _assembly.GetManifestResourceStream(resourceName);
                    var result = xmlModdifers.Deserialize(resFileStream) as ElrolorActionList;
                    ApplyHost(result);
                    return result;
                }
            }
            return null;
        }
                                                   
        /// <summary>
        /// Чтение параметра из конфига об адресе ФЕДРЕСУРСА
        /// </summary> 
        private string GetFedresursHost()
        {
            string config_host = DEF_FEDRESURS_HOSTNAME;
            // A configured FedresursUrl loses its trailing slashes, so joining it with a path that
            // starts with "/" leaves a single slash between them.
            if (ConfigurationManager.AppSettings["FedresursUrl"] != null)
            {
                config_host = ConfigurationManager.AppSettings["FedresursUrl"].TrimEnd('/');
            }
            return config_host;
        }

        /// <summary>
        /// Подачи хоста из конфига в урлы
        /// </summary>
        private void ApplyHost(ElrolorActionList actionList)
        {
            if (actionList == null || actionList.Count == 0) return;

            string config_host = GetFedresursHost();

            foreach (var element in actionList)
            {
                // URLs that already start with "http" stay unchanged, and empty or null URLs are
                // left alone. Any other URL is prefixed with the host, so "/messages" becomes host
                // + "/messages".
                if (!String.IsNullOrEmpty(element.CheckUrl) && !element.CheckUrl.StartsWith("http"))
                {
                    element.CheckUrl = string.Format("{0}{1}", config_host, element.CheckUrl);
                }
                if (!String.IsNullOrEmpty(element.UrlForProcess) && !element.UrlForProcess.StartsWith("http"))
                {
                    element.UrlForProcess = string.Format("{0}{1}", config_host, element.UrlForProcess);
                }
            }
        }


    }
}
