/*
 * Decides whether the application may start under a given license; on the first rule that fails,
 * it shows a warning and returns false. The validator runs first. An exception from it is logged,
 * shown as an error and ends the check, while its reported errors are combined into one message.
 * Only after validation passes are the edition, trial date, support status and subscription date
 * checked, in that order, so the user sees one blocking reason from these checks.
 */
using GARTARO.License;
using log4net;
using MIRENOR.App.Helpers;
using System;
using System.Text;
using AlertHelper = MIRENOR.App.Helpers.AlertHelper;

namespace MIRENOR.App.Core.License
{
    /// <summary>
    /// Класс обработчик лицензии.
    /// </summary>
    internal sealed class LicenseWorker
    {
        /// <summary>
        /// Журнал.
        /// </summary>
        private readonly ILog _log = LogManager.GetLogger(typeof(LicenseWorker));

        /// <summary>
        /// Выполняет валидацию лицензии на ЭТОМ ПК.
        /// </summary>
        /// <param name="license">Проверяемая лицензия.</param>
        /// <returns>Если лицензия валидна - <see langword="true"/>.</returns>
        public bool CheckLicense(GARTARO.License.License license)
        {
            LicenseValidator validator = new LicenseValidator();

            // Выполняем проверку
            LicenseValidationResult validationResult = null;
            try
            {
                validationResult = validator.Validate(license);
            }
            catch (Exception exc)
            {
                // The exception is logged with its stack trace, but the user sees only its message
                // text.
                _log.Error("Произошла ошибка при проверке лицензии.", exc);
                AlertHelper.Error(null, $"Произошла ошибка при проверке лицензии.\r\n\r\nПричина: \"{exc.Message}\".");

                return false;
            }

            // A null result is not treated as a failure, so execution falls through to the field
            // checks below.
            if (validationResult != null && !validationResult.IsSuccessful)
            {
                // Если всего 1 ошибка, выведем ее без лишних слов.
                if (validationResult.Errors.Count == 1)
                {
                    AlertHelper.Warning(null, $"Запуск программы невозможен по причине: \"{validationResult.Errors[0].ErrorMessage}\".");
                }
                else
                {
                    // Выведем все ошибки
                    StringBuilder sb = new StringBuilder();
                    sb.AppendLine("Запуск программы невозможен по причинам:");
                    // Each message has its trailing periods trimmed so the list adds exactly one
                    // terminator: with errors "A." and "B." the text becomes " - A;" on one line
                    // and " - B." on the next.
                    for (int i = 0; i < validationResult.Errors.Count; i++)
                    {
                        sb.AppendFormat(" - {0}", validationResult.Errors[i].ErrorMessage.TrimEnd('.'));
                        if (i + 1 < validationResult.Errors.Count)
                        {
                            sb.AppendLine(";");
                        }
                        else
                        {
                            sb.Append(".");
                        }
                    }

                    AlertHelper.Warning(null, sb.ToString());
                }

                return false;
            }

            // The comparison ignores case, so "lite" or "LITE" blocks start too.
            if (string.Equals(license.Edition, "Lite", StringComparison.OrdinalIgnoreCase))
            {
                AlertHelper.Warning(
                    null,
                    "Запуск программы недоступен, для пользователей LORDATEC редакции Лайт.");

                return false;
            }

            // Any non-null trial finish date blocks start, whether or not that date has already
            // passed.
            if (license.TrialFinishDate != null)
            {
                AlertHelper.Warning(
                    null,
                    "Запуск программы недоступен, для пользователей триальной версии LORDATEC.");

                return false;
            }

            if (!license.IsSupportActive())
            {
                AlertHelper.Warning(
                    null,
                    "Запуск программы недоступен, для пользователей LORDATEC без активированной услуги \"Техническая поддержка\".");

                return false;
            }

            // Any non-null subscription finish date blocks start, whether or not it has passed.
            if (license.GartaroSubscriptionFinishDate != null)
            {
                AlertHelper.Warning(
                    null,
                    "Запуск программы недоступен для пользователей LORDATEC по подписке.");

                return false;
            }


            return true;
        }
    }
}
