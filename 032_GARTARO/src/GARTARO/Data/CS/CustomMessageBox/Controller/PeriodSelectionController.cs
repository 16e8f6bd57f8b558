/*
 * Builds FormPeriodSelection.FormSettings presets for three uses of the period dialog, and loads
 * the procedure row that the dialog uses for its start-date checkbox. The form picks its layout by
 * comparing its window title with known titles. Each title set here must therefore match what
 * FormPeriodSelection.SetStrings compares against: two of them as repeated literals, and the
 * report title through the shared constant.
 */
using System;
using System.Linq;
using GARTARO.Data.CS.CustomMessageBox.Forms;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace GARTARO.Data.CS.CustomMessageBox.Controller
{
    public class PeriodSelectionController
    {
        /// <summary>
        /// SetStrings compares the window title with this constant, so changing it here changes
        /// both the preset and the layout check together.
        /// </summary>
        public const string FORM_TITLE_FOR_ACCOUNT_TRANSACTION_REPORT_AU = "Отчетный период поступления денежных средств";

        /// <summary>
        /// Дата начала 7 дней назад/Дата конца сегодняшняя
        /// Сформировать
        /// </summary>
        public static FormPeriodSelection.FormSettings GetSettingsForHistory()
        {
            // Both dates are taken when this method is called and include the time of day; the
            // form formats them with "d", so only the date shows.
            return new FormPeriodSelection.FormSettings
            {
                FormTitle = "Формирование списка погашений",
                PeriodText = "Выбрать период погашений:",
                DefaultStartPeriodDate = DateTime.Now.AddDays(-7),
                DefaultEndPeriodDate = DateTime.Now,
                BtnOkText = "Сформировать",
            };
        }

        /// <summary>
        /// The period dates keep FormSettings defaults, which do not matter because the form hides
        /// every period control for this title.
        /// </summary>
        public static FormPeriodSelection.FormSettings GetSettingsForMassRepayment()
        {
            return new FormPeriodSelection.FormSettings
            {
                FormTitle = "Формирование списка массового погашения",
                BtnOkText = "Сформировать",
            };
        }

        /// <summary>
        /// For either argument, null or DateTime.MinValue counts as not given. Esc is unbound from
        /// Cancel here, so the form's own Esc handling applies.
        /// </summary>
        public static FormPeriodSelection.FormSettings GetSettingsForAccountsPreviewReportAU(DateTime? periodStart = null, DateTime? periodEnd = null)
        {
            var settings = new FormPeriodSelection.FormSettings
            {
                FormTitle = FORM_TITLE_FOR_ACCOUNT_TRANSACTION_REPORT_AU,
                PeriodText = "Прежде чем перейти к информации о счетах, укажите период\nпоступления денежных средств:",
                BtnOkText = "Сохранить и открыть счета",
                BtnCancelText = "Не сохранять и открыть счета",
                EscIsBtnCancel = false,
            };
            if (periodStart != null && periodStart != DateTime.MinValue)
            {
                settings.DefaultStartPeriodDate = (DateTime)periodStart;
            }
            else
            {
                // default is DateTime.MinValue, which SetStrings reads as "leave the start box
                // empty". For example, (null, null) opens with an empty start box and today as the
                // end date.
                settings.DefaultStartPeriodDate = default;
            }
            if (periodEnd != null && periodEnd != DateTime.MinValue)
            {
                settings.DefaultEndPeriodDate = (DateTime)periodEnd;
            }
            else
            {
                settings.DefaultEndPeriodDate = DateTime.Now;
            }
            return settings;
        }

        /// <summary>
        /// FirstOrDefault returns null when no row matches; the form checks _row for null before
        /// using it.
        /// </summary>
        public static ManagerProcedureDS.ManagerProcedureRow GetManagerProcedure(Guid manProcId)
        {
            return ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault();
        }

    }
}
