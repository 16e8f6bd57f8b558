/*
 * Converts data-exchange settings to and from JSON, passing them through Correct in both
 * directions. When background full tasks are enabled, this stops malformed start or finish times
 * from being kept.
 */
using System;
using System.Text.RegularExpressions;
using GARTARO.Domain;
using Newtonsoft.Json;

namespace App.Appointments
{
    public class SettingsJson
    {
        public static string Serialize(UserDataExchangeSettings settings)
        {
            Correct(settings);
            return JsonConvert.SerializeObject(settings);
        }

        public static UserDataExchangeSettings Deserialize(string str)
        {
            // Null or empty input yields a settings object with default values and skips the
            // parse.
            if (!string.IsNullOrEmpty(str))
            {
                var result = JsonConvert.DeserializeObject<UserDataExchangeSettings>(str);
                Correct(result);
                return result;
            }
            else
            {
                return new UserDataExchangeSettings();
            }
        }

        static void Correct(UserDataExchangeSettings settings)
        {
            // On a failed check both times are replaced by the defaults of a fresh instance, even
            // if only one of them was bad.
            if (!CorrectIfUseBackgroundFullTasks(settings))
            {
                var deaultSettings = new UserDataExchangeSettings();
                settings.BackgroundFullStartTime = deaultSettings.BackgroundFullStartTime;
                settings.BackgroundFullFinishTime = deaultSettings.BackgroundFullFinishTime;
            }             
        }

        /// <summary>
        /// Returns false only when background full tasks are enabled and a time is missing, is not
        /// in two-digit hh:mm form (so "9:30" fails), or is rejected by TimeSpan.TryParse. When the
        /// feature is disabled, any values pass. Start and finish are checked each on its own and
        /// are not compared.
        /// </summary>
        static bool CorrectIfUseBackgroundFullTasks(UserDataExchangeSettings settings)
        {
            if (settings.IsUseBackgroundFull)
            {
                var startTimeStr =  settings.BackgroundFullStartTime;
                var finishTime = settings.BackgroundFullFinishTime;
                if (string.IsNullOrEmpty(startTimeStr) || string.IsNullOrEmpty(finishTime))
                {
                    return false;
                }

                var regexTime = @"^\d{2}:\d{2}$";
                if (!Regex.IsMatch(startTimeStr, regexTime) || !Regex.IsMatch(finishTime, regexTime))
                {
                    return false;
                }

                TimeSpan start;
                if (!TimeSpan.TryParse(startTimeStr, out start))
                {
                    return false;
                }

                TimeSpan finish;
                if (!TimeSpan.TryParse(finishTime, out finish))
                {
                    return false;
                }
            }

            return true;
        }
    }
}
