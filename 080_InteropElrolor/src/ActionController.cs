/*
 * Loads the list of available actions from an embedded XML resource and rewrites their relative
 * URLs against a hostname taken from app settings or a built-in default. It opens the browser form
 * for an action picked by readable name, building the ActionChain that the form steps through. It
 * also shares the parameter vault and loads embedded scripts. The class is COM-visible and set as
 * the browser's scripting object, so page scripts can call its public methods, such as
 * RaiseCompleteScript, to signal that a script finished.
 */
using System;
using System.Drawing;
using System.Windows.Forms;


namespace Interop.Elrolor
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ActionController
    {
        public const string DEF_FEDRESURS_HOSTNAME = "https://old.bankrot.fedresurs.ru";

        public event EventHandler ScriptComplete = delegate { };
        public ActionList AvailableActions ;
        /// <summary>
        /// Replaced each time OpenFormWithAction runs.
        /// </summary>
        public ActionChain CurrentActionChain ;
        public ActionParams ParamsVault = new ActionParams();

        public readonly string ConfigName;


        public ActionController(string configName)
        {

            // Null when no resource name contains configName.
            AvailableActions = GetConfigXml(configName);
            ConfigName = configName;

        }

        public FormElrolorPostMessage OpenFormWithAction(string readbleName)
        {
            FormElrolorPostMessage form = new FormElrolorPostMessage();
            form.Controller = this;
            // The form gets the controller before the chain exists, and the chain is built before
            // the form is shown.
            CurrentActionChain = new ActionChain(AvailableActions ,AvailableActions.GetActionByReadbleName(readbleName));                

            // On primary screens narrower than 1650 pixels the form shrinks to 810×600.
            if (Screen.PrimaryScreen.Bounds.Width < 1650)
            {
                form.Size = new Size(new Point(810, 600));
            }

            form.Show();
            
            form.ScritProcessCompleteEvent();

            // Page scripts can reach this controller only from here on, after the form has been
            // shown.
            form.browser.ObjectForScripting = this;
            return form;

        }

       public void RaiseCompleteScript()
        {
          ScriptComplete(null, null);
           
            
        }
        public string GetMsgTextToShow()
        {
            
           

            // Picks a prompt for the current step: one for "login", one for
            // "FillOrganizationForm", and a shared one for every other action.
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
        public string LoadScriptByName(string name)
        {
            var asm = System.Reflection.Assembly.GetExecutingAssembly();
            string result = "";
            var resource = asm.GetManifestResourceNames();
            foreach (var res in resource)
            {
                // Case-insensitive substring match; the first resource in enumeration order wins,
                // and "" is returned when none matches.
                if (res.ToLower().IndexOf(name.ToLower()) != -1)
                {
                    var stream = asm.GetManifestResourceStream(res);
                    var reader = new System.IO.StreamReader(stream);
                    return reader.ReadToEnd();

                }
            } 
            return result;


            
        }

        ActionList GetConfigXml(string configName)
        {
            var serializer = new System.Xml.Serialization.XmlSerializer(typeof(ActionList));
            var asm = System.Reflection.Assembly.GetExecutingAssembly();
            var resource = asm.GetManifestResourceNames();
            foreach (var res in resource)
                if (res.IndexOf(configName) != -1)
                {
                    var stream = asm.GetManifestResourceStream(res);

                    var actionsList = serializer.Deserialize(stream) as ActionList;
                    // Patched before the list is returned, so callers only see resolved URLs.
                    PatchConfigWithFedresurUri(actionsList);

                    return actionsList;

                }
            return null;
        }

        public string GetFedresursHostnameFromConfig()
        {
            var result = DEF_FEDRESURS_HOSTNAME;
            if (System.Configuration.ConfigurationManager.AppSettings["FedresursUrl"] != null)
            {
                // Trailing slashes are trimmed so that joining with a relative path starting with
                // "/" gives a single separator.
                result = System.Configuration.ConfigurationManager.AppSettings["FedresursUrl"].TrimEnd(new char[] { '/' });
            }

            return result;
        }

        void PatchConfigWithFedresurUri(ActionList lst)
        {
            if (lst == null || lst.Count == 0) return;

            var uri = GetFedresursHostnameFromConfig();

            foreach (Action act in lst)
            {
                // Values already starting with "http" (which also covers "https") are left as they
                // are, and so are empty ones. A value like "/path" gets the hostname put in front
                // of it.
                if (!String.IsNullOrEmpty(act.CheckUrl) && !act.CheckUrl.StartsWith("http"))
                {
                    act.CheckUrl = String.Format("{0}{1}", uri, act.CheckUrl);
                }

                if (!String.IsNullOrEmpty(act.UrlForProcess) && !act.UrlForProcess.StartsWith("http"))
                {
                    act.UrlForProcess = String.Format("{0}{1}", uri, act.UrlForProcess);
                }
            }
        }




    }
}
