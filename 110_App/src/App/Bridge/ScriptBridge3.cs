/*
 * Exposes the form's settings and recipients as JSON strings to script running in a hosted page;
 * ComVisible lets a WebBrowser accept an instance as its scripting object.
 */
using System;
using System.Web.Script.Serialization;
using gartaro.datamart;
using App.Browser;

namespace App.Bridge
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ScriptBridge3
    {
        private ExposureCountForm form;

        internal ScriptBridge3(ExposureCountForm form)
        {
            this.form = form;
        }
        // Вызывается из JS
        public String GetSettingsJson()
        {
            Exposure_settings settings = form.settings;
            // Changes the form's own settings object before serializing, so each call reflects the
            // form's state at that moment.
            settings.UpdateBackgroundColor(form);
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            return serializer.Serialize(settings);
        }

        // Вызывается из JS
        public String GetRecipientsJson()
        {
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            return serializer.Serialize(form.recipients);
        }
    }
}
