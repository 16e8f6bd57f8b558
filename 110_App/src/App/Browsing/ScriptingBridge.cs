/*
 * Serves as the object that the embedded web page calls into. It answers year queries with JSON
 * calendar settings, shows messages from the page while the owning form is locked, closes that
 * form and forwards text to the log. The owner form must be attached through SetOwner first; until
 * then the form-related helpers do nothing. A single CalendarSettings instance is reused and
 * overwritten by every GetHostField call, and its current year and date are captured once, when
 * the bridge is created.
 */
using System;
using System.Windows.Forms;
using Newtonsoft.Json;
using log4net;
using AmaCore;
using App.Quarters;
using App.DocumentScanning;

namespace App.Browsing
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ScriptingBridge : IFormHost
    {
        private CalendarSettings settings = new CalendarSettings()
        {
            CurrentYear = DateTime.Now.Year,
            CurrentDate = DateTime.Today,
        };

        private PeriodCalendar periodCalendar = new PeriodCalendar(AppConfig.k().ActiveFolder());
        private Form owner;

        /// <summary>
        /// лог
        /// </summary>
        protected ILog log = LogManager.GetLogger(typeof(ScriptingBridge));

        /// <summary>
        /// Конструктор
        /// </summary>
        public ScriptingBridge()
        {
        }

        public Form Owner()
        {
            return owner;
        }

        public void SetOwner(Form value)
        {
            owner = value;
        }

        /// <summary>
        /// Text that does not parse, such as "abc", falls back to the captured current year. A -1
        /// index from FindOrAddEntry produces JSON with a null calendar and
        /// isDownloadedFromDatamart set to false. Otherwise the found calendar is attached, and the
        /// flag mirrors its HasLeapDay result.
        /// </summary>
        public string GetHostField(string yearText)
        {
            int year;
            if (!int.TryParse(yearText, out year))
            {
                year = settings.CurrentYear;
            }
            int index = periodCalendar.FindOrAddEntry(year);
            if (index == -1)
            {
                settings.Calendar = null;
                settings.IsDownloaded = false;
                return JsonConvert.SerializeObject(settings, new JsonSerializerSettings { ContractResolver = new Newtonsoft.Json.Serialization.CamelCasePropertyNamesContractResolver() });
            }
            YearCalendar calendar = periodCalendar.Entries()[index];
            settings.Calendar = calendar;
            settings.IsDownloaded = calendar.HasLeapDay();
            return JsonConvert.SerializeObject(settings, new JsonSerializerSettings { ContractResolver = new Newtonsoft.Json.Serialization.CamelCasePropertyNamesContractResolver() });
        }

        public void SetHostField(string message)
        {
            SetWaitCursor();
            // The form is disabled before the task starts. The continuation runs whether the
            // message call completes or throws, so the form is re-enabled either way.
            System.Threading.Tasks.Task.Run(() => MessageDisplay.ShowInformation(Owner(), message)).ContinueWith(task => ResetCursor());
        }

        public void ResetHost()
        {
            // Close is marshalled to the form's UI thread through Invoke; with no owner, nothing
            // happens.
            Owner()?.Invoke(new Action(() => Owner().Close()));
        }

        public void LogError(string par)
        {
            log.Error(par);
        }

        public void LogDebug(string par)
        {
            log.Debug(par);
        }

        public void LogInfo(string par)
        {
            log.Info(par);
        }

        private void SetWaitCursor()
        {
            Form form = Owner();
            if (form != null)
            {
                form.Cursor = Cursors.WaitCursor;
                form.Enabled = false;
            }
        }

        private void ResetCursor()
        {
            Form form = Owner();
            if (form != null)
            {
                form.Cursor = Cursors.Default;
                form.Enabled = true;
            }
        }
    }
}
