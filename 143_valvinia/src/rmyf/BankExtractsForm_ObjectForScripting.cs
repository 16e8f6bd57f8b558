/*
 * Exposes a COM-visible object to a bank extracts form's web browser page. Page script can fetch
 * the form's settings as JSON, write to the debug log, and reach the backend actions that the
 * constructor wires into the inherited m_Actions.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using valvinia.wbi;
using log4net;
using System.Web.Script.Serialization;

namespace valvinia.rmyf
{
    [ComVisible(true)]
    public class BankExtractsForm_ObjectForScripting : valvinia.wbi.ObjectForScripting
    {
        private static ILog log = LogManager.GetLogger(typeof(BankExtractsForm_ObjectForScripting));

        BankExtractsForm m_form;

        public String GetSettings()
        {
            JavaScriptSerializer serializer = new JavaScriptSerializer();

            // Adjusts the settings' background color from the form before they are serialized, so
            // the page receives the corrected value.
            m_form.Settings.FixBackgroundColor(m_form);

            return serializer.Serialize(m_form.Settings);
        }

        public override void write_to_log(string txt)
        {
            log.Debug(txt);
        }




        internal BankExtractsForm_ObjectForScripting(BankExtractsForm frm) : base(frm.webBrowser) {
            m_form = frm;
            // Each scripted action from this browser goes to the table built by
            // ForScripting.Actions for the form's backend.
            m_Actions = ForScripting.Actions(m_form.m_backend);
        }
    }
}
