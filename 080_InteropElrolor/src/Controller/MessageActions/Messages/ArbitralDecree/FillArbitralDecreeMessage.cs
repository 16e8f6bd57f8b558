/*
 * Fills the court-decision message form shown in a WebView2 control from an
 * ArbitralDecreeMessageModel and reports the outcome as an EfrsbActionResult. RunAllAsync waits
 * for the form, then fills the decision type, court and decision date, then the extra fields that
 * depend on the chosen decision type. Each step appends one line to a shared details list, and
 * each step that fails adds to an error count. The whole run is wrapped in
 * EfrsbMessageCompositionHelper.HandleFormClosedAsync. Steps run one after another because each
 * awaits the previous one's interaction with the same page.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using GARTARO.WebView2Adapter;

namespace Interop.Elrolor.Controller.MessageActions.Messages.ArbitralDecree
{
    public static class FillArbitralDecreeMessage
    {
        /// <summary>
        /// CSS selectors for the three common fields, matched inside the page's form components by
        /// their formcontrolname attribute.
        /// </summary>
        private const string CourtDecisionTypeSelect = "search-select[formcontrolname=\"courtDecisionType\"] ng-select";
        private const string CourtSelect = "search-select[formcontrolname=\"court\"] ng-select";
        private const string DecisionDateInput = "date-picker[formcontrolname=\"decisionDate\"] input";

        /// <summary>
        /// Returns InvalidInput for a null model and Timeout if the form does not load. Otherwise
        /// it returns Fail with the error count, or Ok, and attaches the collected details in both
        /// cases.
        /// </summary>
        public static async Task<EfrsbActionResult> RunAllAsync(
            UCWebView2Container webView,
            ArbitralDecreeMessageModel model)
        {
            return await EfrsbMessageCompositionHelper.HandleFormClosedAsync(async () =>
            {
                if (model == null)
                    return EfrsbActionResult.InvalidInput("Модель сообщения не задана");

                // The two strings are the form's caption texts passed to the wait helper; no field
                // is touched until it reports the form as loaded.
                var loaded = await EfrsbMessageCompositionHelper.WaitForFormLoadedAsync(
                    webView,
                    "Сообщение о судебном акте",
                    "Судебный акт");

                if (!loaded)
                    return EfrsbActionResult.Timeout("Форма «Сообщение о судебном акте» не загрузилась");

                // details collects one human-readable line per field, in fill order; errors counts
                // only fields that were required or that were attempted and failed.
                var details = new List<string>();
                var errors = 0;

                // A missing decision type counts as an error, but the run still continues.
                // FillAdditionalDecisionFieldsAsync then reaches its default branch for None and
                // adds no further error.
                if (model.CourtDecisionType == CourtDecisionType.None)
                {
                    details.Add("судебный акт: обязательное поле не задано");
                    errors++;
                }
                else
                {
                    // The option is picked by its visible UI text, so GetUiText must return
                    // exactly the label shown in the drop-down.
                    var decisionTypeText = model.CourtDecisionType.GetUiText();
                    var isCourtDecisionTypeSelected = await EfrsbMessageCompositionHelper.SelectNgOptionAsync(
                        webView,
                        CourtDecisionTypeSelect,
                        decisionTypeText);

                    if (isCourtDecisionTypeSelected)
                    {
                        details.Add($"судебный акт: {decisionTypeText}");
                    }
                    else
                    {
                        details.Add("судебный акт: не выбран");
                        errors++;
                    }
                }

                // The court is optional: a blank value is logged as skipped and is not counted as
                // an error. A value that is given but cannot be selected does count.
                if (!string.IsNullOrWhiteSpace(model.Court))
                {
                    var isAdditionalSelected = await EfrsbMessageCompositionHelper.SelectNgOptionAsync(
                        webView,
                        CourtSelect,
                        model.Court);

                    if (isAdditionalSelected)
                        details.Add($"суд: {model.Court}");
                    else
                    {
                        details.Add($"суд: не выбран");
                        errors++;
                    }
                }
                else
                {
                    details.Add("суд: пропущен (null)");
                }

                if (model.DecisionDate.HasValue)
                {
                    // The date is formatted with the current culture as a two-digit day, a
                    // two-digit month and a four-digit year, separated by dots, which is the text
                    // typed into the picker input.
                    var dateText = model.DecisionDate.Value.ToString("dd.MM.yyyy");
                    var isDateSet = await TypeTextUnlessValueMatchesAsync(
                        webView,
                        "Дата акта",
                        DecisionDateInput,
                        dateText);

                    if (isDateSet)
                        details.Add($"дата акта: {dateText}");
                    else
                    {
                        details.Add("дата акта: не заполнена");
                        errors++;
                    }
                }
                else
                {
                    details.Add("дата акта: пропущена (null)");
                }

                // Adds the error count returned for the type-specific fields, so the final Fail
                // message reports the total across common and extra fields.
                errors += await FillAdditionalDecisionFieldsAsync(webView, model, details);

                if (errors > 0)
                    return EfrsbActionResult.Fail($"Не заполнено полей: {errors}").WithDetails(details);

                return EfrsbActionResult.Ok("Заполнено").WithDetails(details);
            });
        }

        /// <summary>
        /// Chooses which extra fields to fill from model.CourtDecisionType and returns how many of
        /// them failed. Each Fill helper returns 0 or 1 and adds its own detail line, so a branch
        /// that fills three fields can return at most 3.
        /// </summary>
        private static async Task<int> FillAdditionalDecisionFieldsAsync(
            UCWebView2Container webView,
            ArbitralDecreeMessageModel model,
            List<string> details)
        {
            switch (model.CourtDecisionType)
            {
                case CourtDecisionType.ProcedureTermExtension:
                    return await FillProlongationDateAsync(webView, model.ProcedureProlongationDate, details);

                case CourtDecisionType.ArbitrationManagerActionsIllegal:
                    return await FillArbitrManagerIllegalActionTypeAsync(webView, model.ArbitrManagerIllegalActionType, details);

                case CourtDecisionType.ProceedingsTermination:
                    return await FillTerminationTypeAsync(webView, model.TerminationType, details);

                case CourtDecisionType.ArbitrationManagerDamages:
                    return await FillLossesFromArbitrManagerActionsAmountAsync(webView, model.LossesFromArbitrManagerActionsAmount, details);

                // Arguments are evaluated left to right, so each await finishes before the next
                // field is touched. AddFieldSetDetail then only sums the results, for example 0 +
                // 1 = 1 when the manager type is selected but the next session date fails.
                case CourtDecisionType.IndividualRestructuringIntroduction:
                    return AddFieldSetDetail(
                        await FillArbitrManagerTypeAsync(webView, model.ArbitrManagerType, details),
                        await FillNextCourtSessionDateAsync(webView, model.NextCourtSessionDate, details));

                case CourtDecisionType.IndividualBankruptcyAndSaleOfProperty:
                    return AddFieldSetDetail(
                        await FillArbitrManagerTypeAsync(webView, model.ArbitrManagerType, details),
                        await FillNextCourtSessionDateAsync(webView, model.NextCourtSessionDate, details),
                        await FillDecisionMadeDueToCancellationRestructuringPlanAsync(webView, model.DecisionMadeDueToCancellationRestructuringPlan, details));

                case CourtDecisionType.IndividualSaleOfPropertyCompletion:
                    return await FillDischargeFromObligationsAsync(webView, model.DischargeFromObligations, details);

                // These decision types need only the arbitration manager type, which may be
                // skipped without error.
                case CourtDecisionType.ObservationIntroduction:
                case CourtDecisionType.BankruptcyAndCompetitiveProceedings:
                case CourtDecisionType.ExternalManagementIntroduction:
                case CourtDecisionType.FinancialRehabilitationIntroduction:
                case CourtDecisionType.ArbitrationManagerApproval:
                    return await FillArbitrManagerTypeAsync(webView, model.ArbitrManagerType, details);

                case CourtDecisionType.JudicialActAmendment:
                case CourtDecisionType.JudicialActRevocation:
                case CourtDecisionType.BankruptcyProceedingsResumption:
                case CourtDecisionType.ArbitrationManagerRelease:
                case CourtDecisionType.DeveloperBankruptcyRules:
                case CourtDecisionType.CaseTransfer:
                case CourtDecisionType.BankruptcyRefusal:
                case CourtDecisionType.CompetitiveProceedingsCompletion:
                case CourtDecisionType.Other:
                // Every type listed here, and any value not named in the switch including None,
                // gets no extra fields and adds no error.
                default:
                    details.Add("дополнительные поля: не требуются");
                    return 0;
            }
        }

        /// <summary>
        /// Sums the per-field error counts; with no arguments the sum is 0.
        /// </summary>
        private static int AddFieldSetDetail(params int[] errors)
        {
            return errors.Sum();
        }

        /// <summary>
        /// Required field: a missing date returns 1 at once without touching the page.
        /// </summary>
        private static async Task<int> FillProlongationDateAsync(
            UCWebView2Container webView,
            DateTime? value,
            List<string> details)
        {
            if (!value.HasValue)
            {
                details.Add("срок продления: обязательное поле не задано");
                return 1;
            }

            var text = value.Value.ToString("dd.MM.yyyy");
            if (await TypeTextUnlessValueMatchesAsync(webView, "Срок продления", "date-picker[formcontrolname=\"procedureProlongationDate\"] input", text))
            {
                details.Add($"срок продления: {text}");
                return 0;
            }

            details.Add("срок продления: не заполнен");
            return 1;
        }

        /// <summary>
        /// Optional field: None is logged as skipped and returns 0. Any other value is selected by
        /// its UI text and returns 1 only if the selection fails.
        /// </summary>
        private static async Task<int> FillArbitrManagerTypeAsync(
            UCWebView2Container webView,
            ArbitrManagerType value,
            List<string> details)
        {
            if (value == ArbitrManagerType.None)
            {
                details.Add("тип арбитражного управляющего: пропущен (None)");
                return 0;
            }

            var uiText = value.GetUiText();
            if (await EfrsbMessageCompositionHelper.SelectNgOptionAsync(
                webView,
                "search-select[formcontrolname=\"arbitrManagerType\"] ng-select",
                uiText))
            {
                details.Add($"тип арбитражного управляющего: {uiText}");
                return 0;
            }

            details.Add("тип арбитражного управляющего: не выбран");
            return 1;
        }

        /// <summary>
        /// Optional field: a null date is skipped without error. A given date that cannot be typed
        /// returns 1.
        /// </summary>
        private static async Task<int> FillNextCourtSessionDateAsync(
            UCWebView2Container webView,
            DateTime? value,
            List<string> details)
        {
            if (!value.HasValue)
            {
                details.Add("дата следующего судебного заседания: пропущена (null)");
                return 0;
            }

            var text = value.Value.ToString("dd.MM.yyyy");
            if (await TypeTextUnlessValueMatchesAsync(webView, "Дата следующего судебного заседания", "date-picker[formcontrolname=\"nextCourtSessionDate\"] input", text))
            {
                details.Add($"дата следующего судебного заседания: {text}");
                return 0;
            }

            details.Add("дата следующего судебного заседания: не заполнена");
            return 1;
        }

        /// <summary>
        /// Required field filled through a textarea. If the textarea already holds text, that text
        /// is kept and the call still counts as success.
        /// </summary>
        private static async Task<int> FillArbitrManagerIllegalActionTypeAsync(
            UCWebView2Container webView,
            string value,
            List<string> details)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                details.Add("тип незаконного действия: обязательное поле не задано");
                return 1;
            }

            if (await TypeTextUnlessFieldFilledAsync(webView, "Тип незаконного действия", "search-text-input[formcontrolname=\"arbitrManagerIllegalActionType\"] textarea", value))
            {
                // Only the length of the text is logged, not the text itself, so a long
                // description does not fill the details list.
                details.Add($"тип незаконного действия: {value.Length} символов");
                return 0;
            }

            details.Add("тип незаконного действия: не заполнен");
            return 1;
        }

        /// <summary>
        /// Optional tri-state value: null skips the checkbox. true or false is applied through
        /// SetCheckboxAsync, which receives the desired state.
        /// </summary>
        private static async Task<int> FillDecisionMadeDueToCancellationRestructuringPlanAsync(
            UCWebView2Container webView,
            bool? value,
            List<string> details)
        {
            if (!value.HasValue)
            {
                details.Add("отмена плана реструктуризации: пропущен (null)");
                return 0;
            }

            const string checkboxSelector = "search-checkbox[formcontrolname=\"decisionMadeDueTorCancellationRestructuringPlan\"] .checkbox-rect";
            var field = EfrsbFieldLocator.BySelectors(checkboxSelector);
            // The checkbox is located by selector only, with no label fallback; if it is not on
            // the page, that counts as one error.
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, field))
            {
                details.Add("отмена плана реструктуризации: поле не найдено");
                return 1;
            }

            if (await EfrsbMessageCompositionHelper.SetCheckboxAsync(webView, field, value.Value))
            {
                details.Add($"отмена плана реструктуризации: {(value.Value ? "да" : "нет")}");
                return 0;
            }

            details.Add("отмена плана реструктуризации: не установлен");
            return 1;
        }

        /// <summary>
        /// Required field; the model string must match a drop-down option as it appears on the
        /// form.
        /// </summary>
        private static async Task<int> FillTerminationTypeAsync(
            UCWebView2Container webView,
            string value,
            List<string> details)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                details.Add("основание прекращения: обязательное поле не задано");
                return 1;
            }

            if (await EfrsbMessageCompositionHelper.SelectNgOptionAsync(
                webView,
                "search-select[formcontrolname=\"terminationType\"] ng-select",
                value))
            {
                details.Add($"основание прекращения: {value}");
                return 0;
            }

            details.Add("основание прекращения: не выбрано");
            return 1;
        }

        /// <summary>
        /// Required field; the amount is formatted by FormatMoney and typed only if the input is
        /// still empty.
        /// </summary>
        private static async Task<int> FillLossesFromArbitrManagerActionsAmountAsync(
            UCWebView2Container webView,
            decimal? value,
            List<string> details)
        {
            if (!value.HasValue)
            {
                details.Add("размер убытков: обязательное поле не задано");
                return 1;
            }

            var text = FormatMoney(value.Value);
            if (await TypeTextUnlessFieldFilledAsync(webView, "Размер убытков", "publishers-office-money-text-input[formcontrolname=\"lossesFromArbitrManagerActionsAmount\"] input", text))
            {
                details.Add($"размер убытков: {text}");
                return 0;
            }

            details.Add("размер убытков: не заполнен");
            return 1;
        }

        /// <summary>
        /// Required field; the model string is passed to SelectRadioAsync to pick a radio option in
        /// the group.
        /// </summary>
        private static async Task<int> FillDischargeFromObligationsAsync(
            UCWebView2Container webView,
            string value,
            List<string> details)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                details.Add("освобождение от обязательств: обязательное поле не задано");
                return 1;
            }

            if (await EfrsbMessageCompositionHelper.SelectRadioAsync(
                webView,
                "publishers-office-radio-group[formcontrolname=\"dischargeFromObligations\"]",
                value))
            {
                details.Add($"освобождение от обязательств: {value}");
                return 0;
            }

            details.Add("освобождение от обязательств: не выбрано");
            return 1;
        }

        /// <summary>
        /// Formats with invariant grouping and two decimals, then swaps the separators. For
        /// example, 1234567.5 becomes "1,234,567.50", then "1 234 567.50", then "1 234 567,50". The
        /// comma-to-space replacement must come first; otherwise the new decimal comma would also
        /// be turned into a space. A negative value keeps its leading minus sign.
        /// </summary>
        private static string FormatMoney(decimal value)
        {
            return value.ToString("#,##0.00", CultureInfo.InvariantCulture)
                .Replace(',', ' ')
                .Replace('.', ',');
        }

        /// <summary>
        /// Used for every date field here. Blank input counts as success because there is nothing
        /// to type, and a field that cannot be found returns false.
        /// </summary>
        private static async Task<bool> TypeTextUnlessValueMatchesAsync(
            UCWebView2Container webView,
            string fieldLabel,
            string fieldSelector,
            string value)
        {
            if (string.IsNullOrWhiteSpace(value))
                return true;

            // The field is looked up by its visible label or by the selector, so either one is
            // enough to find it.
            var field = EfrsbFieldLocator.ByLabelOrSelectors(fieldLabel, fieldSelector);
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, field))
                return false;

            // Text is typed without clearing the field first. Escape is then pressed whatever the
            // typing result, and only the result of typing is returned.
            var typed = await EfrsbMessageCompositionHelper.TypeTextAsync(webView, field, value, clearFirst: false);
            await EfrsbMessageCompositionHelper.PressEscapeAsync(webView);
            return typed;
        }

        /// <summary>
        /// Like the method above, but it reads the field first and types nothing if it already
        /// holds non-blank text, which keeps existing content and reports success.
        /// </summary>
        private static async Task<bool> TypeTextUnlessFieldFilledAsync(
            UCWebView2Container webView,
            string fieldLabel,
            string fieldSelector,
            string value)
        {
            if (string.IsNullOrWhiteSpace(value))
                return true;

            var field = EfrsbFieldLocator.ByLabelOrSelectors(fieldLabel, fieldSelector);
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, field))
                return false;

            // An empty or whitespace-only current value is treated as unfilled, so the model value
            // is then typed after it without clearing.
            var current = await EfrsbMessageCompositionHelper.ReadValueAsync(webView, field);
            if (!string.IsNullOrWhiteSpace(current))
                return true;

            return await EfrsbMessageCompositionHelper.TypeTextAsync(webView, field, value, clearFirst: false);
        }
    }
}
