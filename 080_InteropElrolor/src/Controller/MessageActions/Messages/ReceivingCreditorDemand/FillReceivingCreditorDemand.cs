/*
 * Adds and fills creditor-demand blocks in a web form hosted in a WebView2 control, one block per
 * DebtInfo, by running JavaScript snippets and helper calls against the page. RunAllAsync waits
 * for the form once and then calls AddAndFillSingleAsync for each claim in turn. Each call counts
 * the existing blocks, clicks «Добавить», waits for one more block and fills that block's date,
 * sum, reason and creditor fields. The creditor is chosen through a «Выбор лица» modal whose tab
 * and fill path depend on the creditor kind. Every step reports an EfrsbActionResult or bool, and
 * field-level outcomes are gathered into result details.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using GARTARO.WebView2Adapter;
using Interop.Elrolor.Model;
using Interop.Elrolor.Model.CreditorClaim;
using Newtonsoft.Json;

namespace Interop.Elrolor.Controller.MessageActions.Messages.ReceivingCreditorDemand
{
    /// <summary>
    /// Заполнение формы «Сообщение о получении требований кредитора».
    /// Для каждого требования кликает «Добавить», берёт последний добавленный блок
    /// <c>[formArrayName="demands"] &gt; .bottom-divider</c> и заполняет поля:
    ///   - dateReceived (дата получения требований, опционально)
    ///   - creditor (кредитор через publishers-office-participant-picker)
    ///   - sum (сумма задолженности)
    ///   - occurenceReason (основание возникновения)
    /// </summary>
    public static class FillReceivingCreditorDemand
    {
        // Селектор блоков требований в аккордеоне
        private const string DemandsBlocksSelector = "[formarrayname=\"demands\"] > .bottom-divider";

        /// <summary>
        /// Passed together with the visible text «Добавить» to ClickByTextAsync, so the class list
        /// alone does not pick the button.
        /// </summary>
        private const string AddButtonSelector = ".btn.add-btn.btn-black";
        /// <summary>
        /// The two picker selectors are looked up with document.querySelector across the whole
        /// page, not inside a demand block, so the first match in the page is the one the scripts
        /// use.
        /// </summary>
        private const string CompanyPickerSelector = "publishers-office-company-picker";
        private const string IePickerSelector = "publishers-office-ie-picker";

        // ======================================================================
        // Публичный API
        // ======================================================================

        /// <summary>
        /// Заполняет одно требование: кликает «Добавить», берёт последний блок
        /// <c>[formArrayName="demands"] &gt; .bottom-divider</c>, заполняет все поля.
        /// </summary>
        public static async Task<EfrsbActionResult> AddAndFillSingleAsync(
            UCWebView2Container webView,
            Declension.Helpers.DebtInfo claim)
        {
            // A null claim is rejected before the page is touched, so no empty block is added for
            // it.
            if (claim == null) return EfrsbActionResult.InvalidInput("Требование не задано");

            // The count is read before the click; null means the count could not be read, and the
            // method stops without adding anything.
            var beforeCount = await EfrsbMessageCompositionHelper.GetCountAsync(webView, DemandsBlocksSelector);
            if (beforeCount == null) return EfrsbActionResult.Fail("Не удалось определить количество блоков требований");

            // A new block is expected to be appended at the end, so its zero-based index equals
            // the old count: with 2 blocks, the new block is index 2.
            int blockIndex = beforeCount.Value;

            var clicked = await EfrsbMessageCompositionHelper.ClickByTextAsync(webView, AddButtonSelector, "Добавить", false);
            if (!clicked) return EfrsbActionResult.NotFound("Не удалось нажать «Добавить»");

            // Waits until at least blockIndex + 1 blocks exist, for example 3 after starting from
            // 2, before any field lookup by index.
            var appeared = await WaitForDemandBlockCountAsync(webView, blockIndex + 1);
            if (!appeared) return EfrsbActionResult.NotAppeared("Блок не появился за отведённое время");

            // The fill result, with its per-field details, is returned unchanged to the caller.
            var result = await FillLastBlockAsync(webView, blockIndex, claim);

            return result;
        }

        /// <summary>
        /// Заполняет все требования из списка по очереди.
        /// </summary>
        public static async Task<EfrsbActionResult> RunAllAsync(
            UCWebView2Container webView,
            List<Declension.Helpers.DebtInfo> claimList)
        {
            // The whole batch runs inside HandleFormClosedAsync, and its result is what this
            // method returns.
            return await EfrsbMessageCompositionHelper.HandleFormClosedAsync(async () =>
            {
                // A null or empty list returns InvalidInput before waiting for the form.
                if (claimList == null || claimList.Count == 0)
                    return EfrsbActionResult.InvalidInput("Список требований пуст, нечего заполнять");

                // The form is checked once, before the loop; later claims rely on it staying
                // loaded.
                var formLoaded = await EfrsbMessageCompositionHelper.WaitForFormLoadedAsync(
                    webView, "Требования кредиторов");
                if (!formLoaded) return EfrsbActionResult.Timeout("Форма «Требования кредиторов» не загрузилась");

                Console.WriteLine($"[Требования] Начинаем заполнение, всего требований: {claimList.Count}");

                int successCount = 0;
                var skippedClaims = new List<string>();

                // Claims are processed strictly one after another, because each add relies on the
                // block count read just before it; a failed claim does not stop the loop.
                for (int i = 0; i < claimList.Count; i++)
                {
                    var result = await AddAndFillSingleAsync(webView, claimList[i]);
                    if (result.Success) successCount++;

                    // One entry is built for every claim, successful or not, with the status code,
                    // message and any details in parentheses.
                    string entry = $"Требование {i + 1}: {result.Status.GetCode()} — {result.Message}";
                    if (result.Details.Count > 0)
                        entry += " (" + string.Join(", ", result.Details) + ")";
                    skippedClaims.Add(entry);
                    Console.WriteLine($"[Требования] {entry}");
                }
                Console.WriteLine($"[Требования] Закончили заполнение, всего требований: {claimList.Count}");

                // Any claim that did not succeed turns the whole run into Fail, for example 3 of 4
                // filled; both branches attach the full list of entries.
                if (successCount != claimList.Count)
                    return EfrsbActionResult.Fail(
                            $"Заполнено {successCount} из {claimList.Count}, подробности в деталях")
                        .WithDetails(skippedClaims);

                return EfrsbActionResult.Ok($"Заполнено {successCount} из {claimList.Count}")
                    .WithDetails(skippedClaims);
            });
        }

        /// <summary>
        /// Ждёт, пока количество блоков требований станет не меньше ожидаемого.
        /// </summary>
        private static Task<bool> WaitForDemandBlockCountAsync(UCWebView2Container webView, int expectedCount)
        {
            // Serializing the selector yields a quoted JavaScript string literal with its inner
            // quotes escaped, so it can be embedded in the script.
            string blocksJson = JsonConvert.SerializeObject(DemandsBlocksSelector);
            // Doubled braces are literal braces in the interpolated string; the check uses >= so
            // extra blocks beyond the expected count also satisfy it.
            string checkScript = $@"
                (function() {{
                    return document.querySelectorAll({blocksJson}).length >= {expectedCount};
                }})()
            ";
            // Polls the script through WaitForConditionAsync with the 5000 and 500 arguments used
            // by every wait in this class.
            return EfrsbMessageCompositionHelper.WaitForConditionAsync(webView, checkScript, 5000, 500);
        }

        // ======================================================================
        // Заполнение одного блока требования
        // ======================================================================

        private static async Task<EfrsbActionResult> FillLastBlockAsync(
            UCWebView2Container webView,
            int blockIndex,
            Declension.Helpers.DebtInfo claim)
        {
            // The detail list records the outcome of every field, including successes, while the
            // counter counts only failures that make the block fail.
            var skipped = new List<string>();
            int skippedCount = 0;

            // 1. Дата получения требований (опционально)
            if (claim.ReceivingDate != null)
            {
                // The locator is scoped to the block at blockIndex and carries a human-readable
                // label plus the input selector inside that block.
                var dateLocator = EfrsbFieldLocator.InBlock(
                    DemandsBlocksSelector, blockIndex, "Дата получения требований",
                    "date-picker[formcontrolname=\"dateReceived\"] input");

                // Checking existence first lets a missing field be reported separately from a
                // field that was found but could not be typed into.
                if (await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, dateLocator))
                {
                    // Day and month are two digits and the year four, so day 5 of month 3 becomes
                    // 05.03 followed by the year.
                    var dateString = claim.ReceivingDate.Value.ToString("dd.MM.yyyy");

                    if (await EfrsbMessageCompositionHelper.TypeTextAsync(webView, dateLocator, dateString, true))
                        skipped.Add($"дата: {dateString}");
                    else
                    {
                        // A failed typing attempt is both recorded and counted, so the block will
                        // be reported as Fail.
                        skipped.Add("дата: не удалось ввести");
                        skippedCount++;
                    }
                }
                else
                {
                    skipped.Add("дата: поле не найдено");
                    skippedCount++;
                }
            }
            else
            {
                // A null date is recorded but not counted, so an absent date alone never fails the
                // block.
                skipped.Add("дата: пропущена (null)");
            }

            // 2. Кредитор
            if (await FillCreditorAsync(webView, blockIndex, claim.Creditor))
                skipped.Add("кредитор: выбран");
            else
            {
                // A creditor that could not be selected counts as a failure for the block.
                skipped.Add("кредитор: не выбран");
                skippedCount++;
            }

            // 3. Сумма задолженности
            var sumLocator = EfrsbFieldLocator.InBlock(
                DemandsBlocksSelector, blockIndex, "Сумма требований",
                "publishers-office-money-text-input[formcontrolname=\"sum\"] input");

            // Same exists-then-type pattern as the date, with both failure kinds counted.
            if (await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, sumLocator))
            {
                // Invariant formatting gives a dot and no group separators, then the dot becomes a
                // comma: 1234.5 gives 1234.50 and then 1234,50.
                var sumString = claim.DebtSum.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture).Replace(".", ",");

                if (await EfrsbMessageCompositionHelper.TypeTextAsync(webView, sumLocator, sumString, true))
                    skipped.Add($"сумма: {sumString}");
                else
                {
                    skipped.Add("сумма: не удалось ввести");
                    skippedCount++;
                }
            }
            else
            {
                skipped.Add("сумма: поле не найдено");
                skippedCount++;
            }

            // 4. Основание возникновения
            var reason = string.IsNullOrWhiteSpace(claim.OccurrenceReason) ? "-" : claim.OccurrenceReason;
            // The reason computed above is never blank: an empty or whitespace reason is replaced
            // with a single hyphen before typing.
            var reasonLocator = EfrsbFieldLocator.InBlock(
                DemandsBlocksSelector, blockIndex, "Основание возникновения",
                "search-text-input[formcontrolname=\"occurenceReason\"] textarea");

            // A missing field is checked first; typing is only attempted when the textarea exists.
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, reasonLocator))
            {
                skipped.Add("основание: поле не найдено");
                skippedCount++;
            }
            else if (await EfrsbMessageCompositionHelper.TypeTextAsync(webView, reasonLocator, reason, true))
                skipped.Add("основание: введено");
            else
            {
                skipped.Add("основание: не удалось ввести");
                skippedCount++;
            }

            // A single counted failure is enough for Fail; all field outcomes go into the details
            // in both cases.
            if (skippedCount > 0)
                return EfrsbActionResult.Fail($"Не заполнено полей: {skippedCount}").WithDetails(skipped);

            return EfrsbActionResult.Ok("Заполнено").WithDetails(skipped);
        }

        // ======================================================================
        // Заполнение кредитора через publishers-office-participant-picker
        // ======================================================================

        private static async Task<bool> FillCreditorAsync(
            UCWebView2Container webView,
            int blockIndex,
            CreditorModel creditor)
        {
            // A null creditor fails at once without opening the dialog.
            if (creditor == null)
            {
                Console.WriteLine("[Кредитор] модель кредитора пустая");
                return false;
            }

            Console.WriteLine($"[Кредитор] isPhysical={creditor.IsPhysical}, inn={creditor.INN}, ogrn={creditor.OGRN}");

            // The kind chosen here decides both the tab to activate and which fill path
            // SelectOrAddParticipantAsync takes.
            var kind = DetermineCreditorKind(creditor);
            var tabName = GetCreditorTabName(kind);
            Console.WriteLine($"[Кредитор] тип: {kind}, вкладка: {tabName}");

            // Открываем диалог выбора лица
            var openLocator = EfrsbFieldLocator.InBlock(
                DemandsBlocksSelector, blockIndex, null,
                "publishers-office-participant-picker[formcontrolname=\"creditor\"] .value.cursor-pointer");

            // The dialog is opened by clicking the creditor picker's value element inside this
            // demand block only.
            if (!await EfrsbMessageCompositionHelper.ClickByLocatorAsync(webView, openLocator))
            {
                Console.WriteLine("[Кредитор] не удалось открыть диалог");
                return false;
            }

            // Ждём открытия модальной формы
            if (!await WaitForParticipantPickerModalAsync(webView))
            {
                Console.WriteLine("[Кредитор] модалка не появилась");
                return false;
            }
            // Reached only after the modal header starting with «Выбор лица» was seen.
            Console.WriteLine("[Кредитор] модалка появилась");

            // Переходим на нужную вкладку
            if (!await SelectParticipantPickerTabAsync(webView, tabName))
            {
                Console.WriteLine($"[Кредитор] не удалось активировать вкладку «{tabName}»");
                // After the modal has opened, failures close it before returning false; the close
                // result is not checked.
                await CloseParticipantPickerModalAsync(webView);
                return false;
            }
            Console.WriteLine("[Кредитор] вкладка активирована");

            // Выбираем или добавляем лицо
            if (!await SelectOrAddParticipantAsync(webView, kind, creditor))
            {
                Console.WriteLine("[Кредитор] не удалось выбрать/добавить лицо");
                await CloseParticipantPickerModalAsync(webView);
                return false;
            }
            Console.WriteLine("[Кредитор] лицо выбрано, проверяем display-name");

            // Дополнительно проверяем, что в display-name пикера блока#blockIndex появилось значение
            string blocksJson = Newtonsoft.Json.JsonConvert.SerializeObject(DemandsBlocksSelector);
            // Confirms the choice landed in this block's own creditor picker: false if the block
            // is gone or its display-name is missing or blank after trimming.
            string checkFilled = $@"
                (function() {{
                    let blocks = document.querySelectorAll({blocksJson});
                    if (blocks.length <= {blockIndex}) return false;
                    let picker = blocks[{blockIndex}].querySelector('publishers-office-participant-picker[formcontrolname=""creditor""]');
                    if (!picker) return false;
                    let display = picker.querySelector('.display-name');
                    return display !== null && display.textContent.trim() !== '';
                }})()
            ";
            // The outcome of this wait, not of the selection step, is what the method returns.
            bool filled = await EfrsbMessageCompositionHelper.WaitForConditionAsync(webView, checkFilled, 5000, 500);
            Console.WriteLine($"[Кредитор] display-name заполнен: {filled}");
            return filled;
        }

        /// <summary>
        /// Not physical gives a legal entity; physical with a non-empty OGRN gives an individual
        /// entrepreneur; physical without OGRN gives a physical person.
        /// </summary>
        private static CreditorKind DetermineCreditorKind(CreditorModel creditor)
        {
            if (!creditor.IsPhysical) return CreditorKind.LegalEntity;
            if (!string.IsNullOrEmpty(creditor.OGRN)) return CreditorKind.IndividualEntrepreneur;
            return CreditorKind.PhysicalPerson;
        }

        /// <summary>
        /// Returned labels must equal the trimmed radio-label text exactly, because
        /// SelectParticipantPickerTabAsync compares them with ===.
        /// </summary>
        private static string GetCreditorTabName(CreditorKind kind)
        {
            switch (kind)
            {
                case CreditorKind.LegalEntity:           return "Юридическое лицо";
                case CreditorKind.IndividualEntrepreneur: return "Индивидуальный предприниматель";
                default:                                  return "Физическое лицо";
            }
        }

        /// <summary>
        /// Выбирает или добавляет лицо на активной вкладке в зависимости от типа кредитора.
        /// </summary>
        private static async Task<bool> SelectOrAddParticipantAsync(
            UCWebView2Container webView,
            CreditorKind kind,
            CreditorModel creditor)
        {
            // Dispatches on the same kind used for the tab, so the fill routine matches the active
            // tab's picker.
            switch (kind)
            {
                case CreditorKind.IndividualEntrepreneur:
                    return await FillIndividualEntrepreneurAsync(webView, creditor);
                case CreditorKind.LegalEntity:
                    return await FillLegalEntityAsync(webView, creditor);
                default:
                    return await FillPhysicalPersonAsync(webView, creditor);
            }
        }

        /// <summary>
        /// Legal entities are found by search: untick isActive, clear the search box, type OGRN or
        /// INN, press «Найти», wait for results and click the matching company item.
        /// </summary>
        private static async Task<bool> FillLegalEntityAsync(UCWebView2Container webView, CreditorModel creditor)
        {
            var innCheckLocator = EfrsbFieldLocator.BySelectors(
                $"{CompanyPickerSelector} search-checkbox[formcontrolname=\"isActive\"] .checkbox-rect");
            // The isActive checkbox is set to unticked before searching; if that fails nothing
            // else is done.
            if (!await EfrsbMessageCompositionHelper.SetCheckboxAsync(webView, innCheckLocator, false)) return false;

            // Focusing and emptying the input comes first because the following Input.insertText
            // writes into the element that has focus.
            var clearScript = $@"
                (function() {{
                    let picker = document.querySelector({JsonConvert.SerializeObject(CompanyPickerSelector)});
                    if (!picker) return false;
                    let inp = picker.querySelector('search-text-input[formcontrolname=""searchString""] input');
                    if (!inp) return false;
                    inp.focus(); inp.value = ''; return true;
                }})()
            ";
            if (!await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, clearScript)) return false;

            // OGRN is preferred over INN as the search text; with both empty the method returns
            // false before typing.
            var searchValue = string.IsNullOrEmpty(creditor.OGRN) ? creditor.INN : creditor.OGRN;
            if (string.IsNullOrEmpty(searchValue)) return false;

            // The result of CdpAsync is not checked; a failed insert shows up later as no matching
            // result.
            await EfrsbMessageCompositionHelper.CdpAsync(webView, "Input.insertText", new { text = searchValue });

            // Only a button whose trimmed text is exactly «Найти» inside the company picker is
            // clicked.
            var clickSearchScript = $@"
                (function() {{
                    let picker = document.querySelector({JsonConvert.SerializeObject(CompanyPickerSelector)});
                    if (!picker) return false;
                    let buttons = picker.querySelectorAll('.btn');
                    for (let b of buttons) {{
                        if (b.textContent.trim() === 'Найти') {{ b.click(); return true; }}
                    }}
                    return false;
                }})()
            ";
            if (!await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, clickSearchScript)) return false;

            // The wait ends on either outcome, a no-result message or at least one company item,
            // so an empty search does not wait for items that never come.
            var waitScript = $@"
                (function() {{
                    let picker = document.querySelector({JsonConvert.SerializeObject(CompanyPickerSelector)});
                    if (!picker) return false;
                    if (picker.querySelector('.no-result-msg')) return true;
                    if (picker.querySelectorAll('.company-item').length > 0) return true;
                    return false;
                }})()
            ";
            if (!await EfrsbMessageCompositionHelper.WaitForConditionAsync(webView, waitScript, 5000, 500)) return false;

            var checkNoResultScript = $@"
                (function() {{
                    let picker = document.querySelector({JsonConvert.SerializeObject(CompanyPickerSelector)});
                    return picker.querySelector('.no-result-msg') !== null;
                }})()
            ";
            // A no-result message means there is nothing to pick, so false is returned.
            if (await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, checkNoResultScript)) return false;

            // Null INN or OGRN becomes an empty string, which is falsy in JavaScript, so that
            // comparison is skipped in the loop.
            var innJson = JsonConvert.SerializeObject(creditor.INN ?? string.Empty);
            var ogrnJson = JsonConvert.SerializeObject(creditor.OGRN ?? string.Empty);
            // Whitespace in each item's text is collapsed before matching; OGRN is checked before
            // INN for each item, and the first item that contains either is clicked.
            var selectItemScript = $@"
                (function() {{
                    let picker = document.querySelector({JsonConvert.SerializeObject(CompanyPickerSelector)});
                    if (!picker) return false;
                    let items = picker.querySelectorAll('.company-item');
                    let inn = {innJson}; let ogrn = {ogrnJson};
                    for (let item of items) {{
                        let text = item.textContent.replace(/\s+/g, ' ');
                        if (ogrn && text.includes(ogrn)) {{ item.click(); return true; }}
                        if (inn && text.includes(inn)) {{ item.click(); return true; }}
                    }}
                    return false;
                }})()
            ";
            return await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, selectItemScript);
        }

        /// <summary>
        /// Same search flow as legal entities, but scoped to the entrepreneur picker and matching
        /// .person-item results.
        /// </summary>
        private static async Task<bool> FillIndividualEntrepreneurAsync(UCWebView2Container webView, CreditorModel creditor)
        {
            var innIsActiveLocator = EfrsbFieldLocator.BySelectors(
                $"{IePickerSelector} search-checkbox[formcontrolname=\"isActive\"] .checkbox-rect");
            // Unticking isActive must succeed before the search box is touched.
            if (!await EfrsbMessageCompositionHelper.SetCheckboxAsync(webView, innIsActiveLocator, false)) return false;

            var clearScript = $@"
                (function() {{
                    let picker = document.querySelector({JsonConvert.SerializeObject(IePickerSelector)});
                    if (!picker) return false;
                    let inp = picker.querySelector('search-text-input[formcontrolname=""searchString""] input');
                    if (!inp) return false;
                    inp.focus(); inp.value = ''; return true;
                }})()
            ";
            if (!await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, clearScript)) return false;

            var searchValue = string.IsNullOrEmpty(creditor.OGRN) ? creditor.INN : creditor.OGRN;
            if (string.IsNullOrEmpty(searchValue)) return false;

            await EfrsbMessageCompositionHelper.CdpAsync(webView, "Input.insertText", new { text = searchValue });

            var clickSearchScript = $@"
                (function() {{
                    let picker = document.querySelector({JsonConvert.SerializeObject(IePickerSelector)});
                    if (!picker) return false;
                    let buttons = picker.querySelectorAll('.btn');
                    for (let b of buttons) {{
                        if (b.textContent.trim() === 'Найти') {{ b.click(); return true; }}
                    }}
                    return false;
                }})()
            ";
            if (!await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, clickSearchScript)) return false;

            var waitScript = $@"
                (function() {{
                    let picker = document.querySelector({JsonConvert.SerializeObject(IePickerSelector)});
                    if (!picker) return false;
                    if (picker.querySelector('.no-result-msg')) return true;
                    if (picker.querySelectorAll('.person-item').length > 0) return true;
                    return false;
                }})()
            ";
            // Results for this picker are .person-item elements, so the wait looks for those
            // instead of company items.
            if (!await EfrsbMessageCompositionHelper.WaitForConditionAsync(webView, waitScript, 5000, 500)) return false;

            var checkNoResultScript = $@"
                (function() {{
                    let picker = document.querySelector({JsonConvert.SerializeObject(IePickerSelector)});
                    return picker.querySelector('.no-result-msg') !== null;
                }})()
            ";
            // A no-result message ends the path with false, as for legal entities.
            if (await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, checkNoResultScript)) return false;

            var innJson = JsonConvert.SerializeObject(creditor.INN ?? string.Empty);
            var ogrnJson = JsonConvert.SerializeObject(creditor.OGRN ?? string.Empty);
            var selectItemScript = $@"
                (function() {{
                    let picker = document.querySelector({JsonConvert.SerializeObject(IePickerSelector)});
                    if (!picker) return false;
                    let items = picker.querySelectorAll('.person-item');
                    let inn = {innJson}; let ogrn = {ogrnJson};
                    for (let item of items) {{
                        let text = item.textContent.replace(/\s+/g, ' ');
                        if (ogrn && text.includes(ogrn)) {{ item.click(); return true; }}
                        if (inn && text.includes(inn)) {{ item.click(); return true; }}
                    }}
                    return false;
                }})()
            ";
            // True only when an item containing the OGRN or INN was clicked.
            return await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, selectItemScript);
        }

        private static async Task<bool> FillPhysicalPersonAsync(UCWebView2Container webView, CreditorModel creditor)
        {
            // The name is split on spaces with empty parts dropped: the first token is the last
            // name, the second the first name, the third the middle name, and further tokens are
            // ignored; for X Y, the middle name stays empty.
            var nameParts = (creditor.Name ?? string.Empty).Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            string lastName  = nameParts.Length > 0 ? nameParts[0] : string.Empty;
            string firstName = nameParts.Length > 1 ? nameParts[1] : string.Empty;
            string middleName = nameParts.Length > 2 ? nameParts[2] : string.Empty;

            Console.WriteLine($"[ФЛ] lastname='{lastName}', firstname='{firstName}', middlename='{middleName}', inn='{creditor.INN}'");

            // SetParticipantPickerFieldAsync treats an empty value as success, so a missing first
            // or last name does not stop this path.
            if (!await SetParticipantPickerFieldAsync(webView, "lastName", lastName))
            {
                Console.WriteLine("[ФЛ] не удалось ввести lastName");
                return false;
            }
            if (!await SetParticipantPickerFieldAsync(webView, "firstName", firstName))
            {
                Console.WriteLine("[ФЛ] не удалось ввести firstName");
                return false;
            }
            // The middle name is only typed when non-blank, and a failure here is logged without
            // failing the selection.
            bool middleOk = !string.IsNullOrWhiteSpace(middleName) ? await SetParticipantPickerFieldAsync(webView, "middleName", middleName) : true;
            if (!middleOk) Console.WriteLine("[ФЛ] не удалось ввести middleName");

            // An INN that is empty or made only of zeros is treated as unknown: the innIsUnknown
            // checkbox is ticked instead of typing a number.
            if (string.IsNullOrEmpty(creditor.INN) || creditor.INN.All(c => c == '0'))
            {
                var innUnknownLocator = EfrsbFieldLocator.BySelectors(
                    "publishers-office-person-picker search-checkbox[formcontrolname=\"innIsUnknown\"] .checkbox-rect");
                if (!await EfrsbMessageCompositionHelper.SetCheckboxAsync(webView, innUnknownLocator, true))
                {
                    Console.WriteLine("[ФЛ] не удалось поставить чекбокс innIsUnknown");
                    return false;
                }
            }
            else if (!await SetParticipantPickerFieldAsync(webView, "inn", creditor.INN))
            {
                Console.WriteLine("[ФЛ] не удалось ввести inn");
                return false;
            }

            // The SNILS-unknown checkbox is ticked in every physical-person case; the model
            // supplies no SNILS here.
            var snilsUnknownLocator = EfrsbFieldLocator.BySelectors(
                "publishers-office-person-picker search-checkbox[formcontrolname=\"snilsIsUnknown\"] .checkbox-rect");
            if (!await EfrsbMessageCompositionHelper.SetCheckboxAsync(webView, snilsUnknownLocator, true))
            {
                Console.WriteLine("[ФЛ] не удалось поставить чекбокс snilsIsUnknown");
                return false;
            }

            // Returns a string instead of a bool so that, when no «Добавить» button is found, the
            // log lists the bracketed texts of all buttons seen.
            var addScript = @"
                (function() {
                    let picker = document.querySelector('publishers-office-person-picker');
                    if (!picker) return 'no-picker';
                    let buttons = picker.querySelectorAll('.btn');
                    let texts = [];
                    for (let b of buttons) {
                        let t = b.textContent.trim().replace(/\s+/g, ' ');
                        texts.push('[' + t + ']');
                        if (t === 'Добавить') { b.click(); return 'ok'; }
                    }
                    return 'no-button: ' + texts.join(' ');
                })()
            ";
            var addClickResult = await EfrsbMessageCompositionHelper.ExecuteStringAsync(webView, addScript);
            Console.WriteLine($"[ФЛ] клик по «Добавить»: {addClickResult}");
            // Only the exact result ok counts as success.
            return addClickResult == "ok";
        }

        // ======================================================================
        // Методы для работы с participant-picker
        // ======================================================================

        /// <summary>
        /// Универсальный метод заполнения поля в форме publishers-office-person-picker
        /// </summary>
        private static async Task<bool> SetParticipantPickerFieldAsync(
            UCWebView2Container webView,
            string formControlName,
            string value)
        {
            // An empty value returns true without touching the page, which is why optional name
            // parts do not fail the caller.
            if (string.IsNullOrEmpty(value)) return true;

            // Фокусируем поле
            var formControlNameJson = JsonConvert.SerializeObject(formControlName);
            // The serialized name is quoted again with JSON.stringify inside the script, so
            // lastName yields the attribute selector formcontrolname="lastName".
            var focusScript = $@"
                (function() {{
                    let picker = document.querySelector('publishers-office-person-picker');
                    if (!picker) return false;
                    let inp = picker.querySelector('search-text-input[formcontrolname=' + JSON.stringify({formControlNameJson}) + '] input');
                    if (!inp) return false;
                    inp.focus(); inp.value = ''; return true;
                }})()
            ";
            // Focus and clearing must succeed first, because the inserted text goes to the focused
            // input.
            if (!await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, focusScript)) return false;
            // The insert result is not checked; true is returned once the field was focused.
            await EfrsbMessageCompositionHelper.CdpAsync(webView, "Input.insertText", new { text = value });
            return true;
        }

        /// <summary>
        /// Ждёт появления белой модалки «Выбор лица».
        /// </summary>
        private static async Task<bool> WaitForParticipantPickerModalAsync(UCWebView2Container webView)
        {
            // Any white box whose .header text, after trimming, starts with «Выбор лица» counts as
            // the modal.
            string checkScript = @"
                (function() {
                    let modals = document.querySelectorAll('div.white-box.box-shadow');
                    for (let m of modals) {
                        let header = m.querySelector('.header');
                        if (header && header.textContent.trim().startsWith('Выбор лица')) return true;
                    }
                    return false;
                })()
            ";
            return await EfrsbMessageCompositionHelper.WaitForConditionAsync(webView, checkScript, 5000, 500);
        }

        /// <summary>
        /// Нажимает на вкладку по её тексту.
        /// </summary>
        private static async Task<bool> SelectParticipantPickerTabAsync(UCWebView2Container webView, string tabName)
        {
            // The tab name is turned into a quoted string literal and joined into a plain verbatim
            // string, so braces here need no doubling.
            var tabNameJson = JsonConvert.SerializeObject(tabName);
            var script = @"
                (function() {
                    let tabs = document.querySelectorAll('publishers-office-radio-group .radio-item');
                    for (let t of tabs) {
                        let label = t.querySelector('.radio-label');
                        if (label && label.textContent.trim() === " + tabNameJson + @") {
                            t.click();
                            return true;
                        }
                    }
                    return false;
                })()
            ";
            // The click alone is not trusted: the method then waits until the clicked tab carries
            // the active class.
            if (!await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, script)) return false;

            var waitScript = @"
                (function() {
                    let tabs = document.querySelectorAll('publishers-office-radio-group .radio-item');
                    for (let t of tabs) {
                        if (!t.classList.contains('active')) continue;
                        let label = t.querySelector('.radio-label');
                        if (label && label.textContent.trim() === " + tabNameJson + @") return true;
                    }
                    return false;
                })()
            ";
            // True only when an active radio item's trimmed label equals the requested tab name.
            return await EfrsbMessageCompositionHelper.WaitForConditionAsync(webView, waitScript, 5000, 500);
        }

        /// <summary>
        /// Закрывает модалку «Выбор лица».
        /// </summary>
        private static async Task<bool> CloseParticipantPickerModalAsync(UCWebView2Container webView)
        {
            // Clicks the close button of the first «Выбор лица» modal that has one; false when no
            // such modal or button exists.
            var script = @"
                (function() {
                    let modals = document.querySelectorAll('div.white-box.box-shadow');
                    for (let m of modals) {
                        let header = m.querySelector('.header');
                        if (header && header.textContent.trim().startsWith('Выбор лица')) {
                            let close = m.querySelector('.close-button');
                            if (close) { close.click(); return true; }
                        }
                    }
                    return false;
                })()
            ";
            return await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, script);
        }
    }
}
