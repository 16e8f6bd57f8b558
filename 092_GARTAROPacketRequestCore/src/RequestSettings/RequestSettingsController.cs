/*
 * Presents request-type settings (document name and calendar days) for display, search and
 * editing. GetContent always returns the built-in list of request types, taking stored calendar
 * days from the DAO wherever a stored entry has a matching type, and GetContentBySearch filters
 * that list. Editing opens a modal form, writes the new day count onto the passed setting and
 * saves it through the DAO, sending a statistic event when the count is positive. A separate
 * action opens the mail-out response instruction obtained from the bridge.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Data.Interfaces;
using GARTARO.PacketRequest.Forms.RequestSettings;
using OBVEVO.Domain.Interfaces;
using OBVEVO.Domain.PacketRequest;
using System.Linq;

namespace GARTARO.PacketRequest.Core.RequestSettings
{
    public class RequestSettingsController : IRequestSettingsController
    {
        private readonly IRequestSettingsDAO<RequestSetting> _dao;

        private readonly IRequestSettingsBridge _bridge;

        private readonly IDataMartStatistic _statisticBridge;

        public RequestSettingsController(IRequestSettingsDAO<RequestSetting> dao, IRequestSettingsBridge bridge,
            IDataMartStatistic statisticBridge)
        {
            _dao = dao;
            _bridge = bridge;
            _statisticBridge = statisticBridge;
        }

        public List<RequestSetting> GetContent()
        {
            // New objects are created on each call, so the merge below does not touch the static
            // defaults.
            var defaultContent = RequestSettingsHelper.MapRequestDaysPair(RequestSettingsHelper
                .DefaultRequestNamePairs);

            var filledContent = _dao.GetAll();
            if (filledContent.Count == 0)
            {
                filledContent = defaultContent;
            }
            else
            {
                // Only CalendarDays is carried over. Stored entries whose type is absent from the
                // defaults are dropped, and when several stored entries share a type, the last one
                // wins.
                foreach (var filledSetting in filledContent)
                {
                    var defaultSetting = defaultContent.Where(df => df.RequestType == filledSetting.RequestType)
                        .FirstOrDefault();
                    if (defaultSetting != null)
                        defaultSetting.CalendarDays = filledSetting.CalendarDays;
                }

                filledContent = defaultContent;
            }


            return filledContent.OrderBy(s => s.DocumentName).ToList();
        }

        public List<RequestSetting> GetContentBySearch(string searchQuery)
        {
            var content = GetContent();
            if (string.IsNullOrWhiteSpace(searchQuery))
                return content;

            // The match is a case-insensitive substring test, so "БАНК" finds "Запрос в банки".
            var lQuery = searchQuery.ToLower();
            return content.Where(s => s.DocumentName.ToLower().Contains(lQuery)).ToList();
        }

        public void OpenRequestSettingForm(RequestSetting setting, IWin32Window owner)
        {
            using (var requestSettingsEditForm = new FormRequestSettingEdit(setting.DocumentName, setting.CalendarDays))
            {
                if (requestSettingsEditForm.ShowDialog(owner) == DialogResult.OK)
                {
                    // The statistic is sent only for a positive day count, but the value is saved
                    // whatever it is.
                    if (requestSettingsEditForm.CalendarDays > 0)
                        _statisticBridge.DoSendStatistic(Interop
                            .Datamart.DMStatisticSections.RequestEditFormOk
                            .ToString());

                    // The passed setting is changed in place, so the caller's list shows the new
                    // value without reloading.
                    setting.CalendarDays = requestSettingsEditForm.CalendarDays;
                    _dao.CreateOrUpdate(setting);
                }
            }
        }

        public void OpenMailOutResponseInstruction()
        {
            var filePath = _bridge.GetMailOutResponseIntructionUrl();

            // Nothing happens when the bridge returns null or empty; otherwise the path is handed
            // to the shell through Process.Start.
            if (!String.IsNullOrEmpty(filePath))
                Process.Start(filePath);
        }
    }
}
