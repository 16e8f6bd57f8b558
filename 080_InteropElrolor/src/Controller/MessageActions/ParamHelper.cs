/*
 * Builds the inputs for outgoing messages from named values in the controller's ParamsVault. Each
 * getter reads one or more parameters by name and either returns the raw string or deserializes
 * JSON into a model. The creditor-meeting getter combines several date, time and form strings
 * through MeetingValueParser, so unparsable values become null, a default time or the in-person
 * form instead of an exception.
 */
using Interop.Elrolor.Controller.MessageActions.Messages.ArbitralDecree;
using Interop.Elrolor.Controller.MessageActions.Messages.CreateCreditorsMeetingMessage;
using Interop.Elrolor.Model;
using Interop.Elrolor.Model.CreditorClaim;
using Hashing;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;

namespace Interop.Elrolor.Controller.MessageActions
{
    /// <summary>
    /// Every member is static and stateless, so call order does not matter; each call re-reads the
    /// vault through the controller it is given.
    /// </summary>
    public class ParamHelper
    {
        #region General
        public static string GetCaseNumber(ElrolorActionController controller) {
            return controller.ParamsVault.GetDataByParamName("CaseNumber");
        }

        public static string GetDebtorInn(ElrolorActionController controller)
        {
            return controller.ParamsVault.GetDataByParamName("inn");
        }

        public static string GetMessageName(ElrolorActionController controller)
        {
            // The stored MessageType value goes through ControllerEFRSB.GetMessageTypeFromJson to
            // get a message type, then MessageTypeExtension turns that type into its display name.
            return Model.MessageTypeExtension.GetMessageName(ControllerEFRSB.GetMessageTypeFromJson(controller.ParamsVault.GetDataByParamName("MessageType")));
        }

        public static string GetManagerAddress(ElrolorActionController controller)
        {
            return controller.ParamsVault.GetDataByParamName("Address");
        }

        public static string GetManagerEMail(ElrolorActionController controller)
        {
            return controller.ParamsVault.GetDataByParamName("EMail");
        }

        public static string GetMessageText(ElrolorActionController controller)
        {
            return controller.ParamsVault.GetDataByParamName("MessageText");
        }
        #endregion

        #region CreateReceivingClaimAcceptedMessages
        public static List<Declension.Helpers.DebtInfo> GetReceivingClaims(ElrolorActionController controller)
        {
            // Expects the Claims parameter to hold a JSON array of DebtInfo objects.
            return JsonConvert.DeserializeObject<List<Declension.Helpers.DebtInfo>>(controller.ParamsVault.GetDataByParamName("Claims"));
        }
        #endregion

        public static MeetingCreditorMessageModel  GetMeetingCreditorMessageModel(ElrolorActionController controller)
        {
            // The meeting moment joins two parameters: with MeetingDate in dd.MM.yyyy form and
            // MeetingTime 14:30, the result is that day at 14:30. A missing or unparsable date
            // makes it null.
            DateTime? meetingTime = MeetingValueParser.ParseDateAndTime(controller.ParamsVault.GetDataByParamName("MeetingDate"), controller.ParamsVault.GetDataByParamName("MeetingTime"));
            // One registration date is shared by both registration bounds. Each bound takes its
            // own time of day from RegistrationTimeBegin or RegistrationTimeEnd.
            DateTime? regDate = MeetingValueParser.ParseDate(controller.ParamsVault.GetDataByParamName("RegistrationDate"));
            MeetingCreditorMessageModel result = new MeetingCreditorMessageModel()
            {
                MeetingDateTime = meetingTime,
                MeetingPlace = controller.ParamsVault.GetDataByParamName("MeetingPlace"),
                RegistrationBegin = MeetingValueParser.ApplyTime(regDate, controller.ParamsVault.GetDataByParamName("RegistrationTimeBegin")),
                RegistrationEnd = MeetingValueParser.ApplyTime(regDate, controller.ParamsVault.GetDataByParamName("RegistrationTimeEnd")),
                RegistrationPlace = controller.ParamsVault.GetDataByParamName("RegistrationPlace"),
                ExaminationDate = MeetingValueParser.ParseDate(controller.ParamsVault.GetDataByParamName("ExaminationDate")),
                ExaminationPlace = controller.ParamsVault.GetDataByParamName("ExaminationPlace"),
                KindAssembly = MeetingValueParser.ParseMeetingForm(controller.ParamsVault.GetDataByParamName("KindAssembly")),
                RegionTimeZone = controller.ParamsVault.GetDataByParamName("RegionTimeZone"),
                MeetingAgenda = controller.ParamsVault.GetDataByParamName("MeetingAgenda")
            };
            return result;
        }
        public static ArbitralDecreeMessageModel GetArbitralDecreeMessageModel(ElrolorActionController controller)
        {
            return JsonConvert.DeserializeObject<ArbitralDecreeMessageModel>(controller.ParamsVault.GetDataByParamName("ArbitralDecreeModel"));
        }


    }
}
namespace Hashing
{
    /// <summary>
    /// Turns loosely formatted meeting strings into typed values using the invariant culture and
    /// fixed formats.
    /// </summary>
    internal class MeetingValueParser
    {
        public static DateTime? ParseDateAndTime(string d, string e)
        {
            DateTime? f = ParseDate(d);
            if (f == null)
            {
                return null;
            }
            return ApplyTime(f, e);
        }
        public static DateTime? ParseDate(string d)
        {
            if (string.IsNullOrWhiteSpace(d))
                return null;
            var d2 = d.Trim();
            // Only the exact day.month.four-digit-year pattern is accepted after trimming. Any
            // other layout yields null.
            if (DateTime.TryParseExact(d2, "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out var dt))
                return dt;

            return null;
        }
        /// <summary>
        /// Null date gives DateTime.MinValue. A blank or unparsable time keeps the date's own
        /// value. A valid HH:mm time replaces the time-of-day on the date's midnight.
        /// </summary>
        public static DateTime ApplyTime(DateTime? d, string e)
        {
            if (d == null)
                return DateTime.MinValue;

            if (string.IsNullOrWhiteSpace(e))
                return d.Value;

            var tod = e.Trim();

            if (DateTime.TryParseExact(tod, "HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.None, out var time))
                return d.Value.Date.Add(time.TimeOfDay);

            return d.Value;
        }
        /// <summary>
        /// Compares the trimmed text case-insensitively with each enum member's
        /// MeetingFormAttribute.ParsedValue. Members without the attribute are skipped. The first
        /// match wins.
        /// </summary>
        public static MeetingFormKind ParseMeetingForm(string d)
        {
            if (string.IsNullOrWhiteSpace(d))
                return MeetingFormKind.InPerson;
            var d2 = d.Trim();

            foreach (MeetingFormKind val in Enum.GetValues(typeof(MeetingFormKind)))
            {
                MeetingFormAttribute attr = GetMeetingFormAttribute(val);

                if (attr is object)
                    if (string.Equals(attr.ParsedValue, d2, StringComparison.OrdinalIgnoreCase))
                        return val;
            }
            // Blank input and input that matches no member both fall back to InPerson.
            return MeetingFormKind.InPerson;
        }
        private static MeetingFormAttribute GetMeetingFormAttribute(MeetingFormKind e)
        {

            // Finds the enum's public field named after the value, so that field's attributes can
            // be read. The null check covers values with no field of that name.
            FieldInfo type = e.GetType().GetField(e.ToString());
            if (type is null)
                return null;

            return (MeetingFormAttribute)Attribute.GetCustomAttribute(type, typeof(MeetingFormAttribute));
        }
    }
}
