/*
 * Converts user data-exchange settings to and from JSON with Newtonsoft.Json, and repairs the
 * background full time window on both paths. Both public methods pass the settings through
 * ResetBackgroundFullValuesIfNeed, which asks ValidateTimeFormat whether the start and finish
 * times hold. If they don't, both times are replaced with the values a new
 * UserDataExchangeSettings starts with. A null or empty JSON string yields default settings.
 */
using GARTARO.Domain;
using Newtonsoft.Json;
using System;
using System.Text.RegularExpressions;

namespace OBVEVO.Model.DataExchange
{
    public class DataExchangeSettingsSerializer
    {
        public static string SerializeSettings(UserDataExchangeSettings dataExchangeSettings)
        {
            // The repair writes into the caller's object, so the passed instance is changed as
            // well as the returned JSON.
            ResetBackgroundFullValuesIfNeed(dataExchangeSettings);
            return JsonConvert.SerializeObject(dataExchangeSettings);
        }

        public static UserDataExchangeSettings DeserializeSettings(string jsonSettings)
        {
            if (!string.IsNullOrEmpty(jsonSettings))
            {
                var dataExchangeSettings = JsonConvert.DeserializeObject<UserDataExchangeSettings>(jsonSettings);
                ResetBackgroundFullValuesIfNeed(dataExchangeSettings);
                return dataExchangeSettings;
            }
            // Null or empty input gives a fresh default instance rather than null.
            return new UserDataExchangeSettings();
        }

        private static void ResetBackgroundFullValuesIfNeed(UserDataExchangeSettings dataExchangeSettings)
        {
            if (!ValidateTimeFormat(dataExchangeSettings))
            {
                // Both times are reset together even when only one failed, so the window is never
                // left half default.
                var defaultValues = new UserDataExchangeSettings();
                dataExchangeSettings.BackgroundFullStartTime = defaultValues.BackgroundFullStartTime;
                dataExchangeSettings.BackgroundFullFinishTime = defaultValues.BackgroundFullFinishTime;
            }
        }

        private static bool ValidateTimeFormat(UserDataExchangeSettings dataExchangeSettings)
        {
            // With background full turned off the times are not checked, so any values, even empty
            // ones, are kept.
            if (dataExchangeSettings.IsUseBackgroundFull)
            {
                var backgroundFullStartTime = dataExchangeSettings.BackgroundFullStartTime;
                var backgroundFullFinishTime = dataExchangeSettings.BackgroundFullFinishTime;
                if (string.IsNullOrEmpty(backgroundFullStartTime) || string.IsNullOrEmpty(backgroundFullFinishTime))
                {
                    return false;
                }
                // The pattern is not anchored, so IsMatch passes any string that contains an HH:mm
                // run such as "07:30"; the TryParse calls below must also accept the whole string.
                string pattern = "((0[0-9])|([0-1][0-9])|([2][0-3])):([0-5][0-9])";
                if (!Regex.IsMatch(backgroundFullStartTime, pattern) || !Regex.IsMatch(backgroundFullFinishTime, pattern))
                {
                    return false;
                }
                TimeSpan timeSpan1;
                if (!TimeSpan.TryParse(backgroundFullStartTime, out timeSpan1))
                {
                    return false;
                }
                TimeSpan timeSpan2;
                if (!TimeSpan.TryParse(backgroundFullFinishTime, out timeSpan2))
                {
                    return false;
                }
            }
            return true;
        }
    }
}
