using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using App.Browser;

namespace App.Bridge
{
    /// <summary>
    /// ComVisible is required so that the WebBrowser's window.external can call these methods.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ExposureSettingsBridge
    {
        private ExposureSettingsForm form;

        internal ExposureSettingsBridge(ExposureSettingsForm form)
        {
            this.form = form;
        }

        /// <summary>
        /// Refreshes the background colour from the form before serializing, so the page can match
        /// the dialog.
        /// </summary>
        public string GetSettingsJson()
        {
            gartaro.datamart.Exposure_settings settings = form.settings;
            // This changes form.settings itself, not a copy.
            settings.FixBackgroundColor(form);
            System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.
                JavaScriptSerializer();
            return serializer.Serialize(settings);
        }

        public string GetRecipientsJson()
        {
            System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.
                JavaScriptSerializer();
            return serializer.Serialize(form.recipients);
        }
    }
}
