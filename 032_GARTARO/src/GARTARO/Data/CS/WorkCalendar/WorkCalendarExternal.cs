/*
 * Object exposed to the calendar page's script. It returns a year's calendar as JSON and runs
 * alerts and form closing on the form's UI thread. A single WorkCalendarSerialization, created
 * with the current year and date, is reused and overwritten by each GetCalendar call. View must be
 * set by the form before the UI methods can reach it.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using OBVEVO.Common;
using OBVEVO.SharpUtils.Actions;
using System.Threading.Tasks;
using GARTARO.Data.CS.WorkCalendar.Models;

namespace GARTARO.Data.CS.WorkCalendar
{
    [ComVisible(true)]
    public class WorkCalendarExternal : IWorkCalendarExternal
    {
        #region Properties

        private Form _view;
        public Form View
        {
            get { return _view; }
            set { _view = value; }
        }
        #endregion

        #region Fields

        private WorkCalendarManager _manager = new WorkCalendarManager(OBVEVO.Common.Settings.Instance.AConnectedFMRoot);
        private WorkCalendarSerialization _workCalendarSerialization = new WorkCalendarSerialization { 
            CurrentYear = DateTime.Now.Year,
            CurrentDate = DateTime.Today
        };

        #endregion

        #region Methods

        /// <summary>
        /// An unparsable year such as "abc" falls back to the year captured at construction. An
        /// index of -1 means there is no calendar for that year, so the JSON carries a null
        /// calendar and a false flag.
        /// </summary>
        public string GetCalendar(string stringYear)
        {
            int year;
            if (!int.TryParse(stringYear, out year))
            {
                year = _workCalendarSerialization.CurrentYear;
            }
            int index = _manager.GetCalendarIndexByYear(year);
            if (-1 == index)
            {
                _workCalendarSerialization.Calendar = null;
                _workCalendarSerialization.IsDownloadedFromDatamart = false;
                return JsonConvert.SerializeObject(_workCalendarSerialization, new JsonSerializerSettings
                {
                    ContractResolver = new CamelCasePropertyNamesContractResolver()
                });
            }
            
            var calendar = _manager.Years[index];
            _workCalendarSerialization.Calendar = calendar;
            _workCalendarSerialization.IsDownloadedFromDatamart = calendar.IsDownloadedFromDatamart; 
            return JsonConvert.SerializeObject(_workCalendarSerialization, new JsonSerializerSettings
            {
                ContractResolver = new CamelCasePropertyNamesContractResolver()
            });
        }

        public void ShowAlert(string message)
        {
            // Disables the form and shows a wait cursor, then shows the alert from a thread-pool
            // task marshalled back to the UI thread. The continuation re-enables the form whether
            // or not the alert threw.
            StartAsyncOperation();
            Task.Run(delegate { InvokeOnView(() => Alert.Info(View, message)); }).ContinueWith(t =>
            {
                InvokeOnView(FinishAsyncOperation);
            });
        }

        public void CloseForm()
        {
            // Does nothing when no view is attached; otherwise closes the form on its UI thread.
            View?.Invoke(new System.Action(CloseFormInner));
        }

        /// <summary>
        /// Runs the action directly when there is no view or the caller is already on the UI
        /// thread, and through Invoke otherwise.
        /// </summary>
        private void InvokeOnView(System.Action action)
        {
            var view = View;
            if (view != null && view.InvokeRequired)
            {
                view.Invoke(action);
            }
            else
            {
                action();
            }
        }

        private void CloseFormInner()
        {
            View.Close();
        }

        public void LogError(string message)
        {
            _log.Error(message);
        }

        public void LogDebug(string message)
        {
            _log.Debug(message);
        }

        public void LogInfo(string message)
        {
            _log.Info(message);
        }

        /// <summary>
        /// Paired with FinishAsyncOperation; both skip silently when View is null.
        /// </summary>
        private void StartAsyncOperation()
        {
            if (View != null)
            {
                View.Cursor = Cursors.WaitCursor;
                View.Enabled = false;
            }
        }

        private void FinishAsyncOperation()
        {
            if (View != null)
            {
                View.Cursor = Cursors.Default;
                View.Enabled = true;
            }
        }

        #endregion

        #region Services

        protected log4net.ILog _log = log4net.LogManager.GetLogger(typeof(WorkCalendarExternal));
        #endregion Services
    }
}
