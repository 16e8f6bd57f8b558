/*
 * Fills in the first step of a message form shown in a WebView2 control: it picks the debtor by
 * INN, then the case number, then the message type, and finally presses the "Далее" button. Each
 * Select method follows the same chain. It checks that the field exists, returns early when the
 * field needs no input, types text or opens a dropdown, waits for items and clicks one through
 * injected JavaScript. RunAllAsync runs these steps in order and logs each result to the console.
 * It clicks "Далее" only when all three selections report Success.
 */
using GARTARO.Common;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using System;
using System.Threading.Tasks;

namespace Interop.Elrolor.Controller.MessageActions.Bases
{
    /// <summary>
    /// Each step reports its outcome through the EfrsbActionResult factory it picks, such as
    /// NotFound for a missing field, AlreadyFilled when no input is needed, and NotAppeared or
    /// Timeout when the page does not react.
    /// </summary>
    public static class MessageTypeChoose
    {
        /// <summary>
        /// Built from the label text and two alternative CSS selectors; every helper call that
        /// touches the debtor input receives this object.
        /// </summary>
        private static readonly EfrsbFieldLocator _debtorField = EfrsbFieldLocator
            .ByLabelOrSelectors(
                labelText: "Должник",
                selectors: new[]
                {
                "input[_ngcontent-ng-c878296396]",
                "input.custom-textbox"
                }
            );

        private static readonly EfrsbFieldLocator _caseNumberField = EfrsbFieldLocator
            .ByLabelOrSelectors(
                labelText: "Номер дела",
                selectors: new[]
                {
                "input[_ngcontent-ng-c496029508]",
                "input.input-field"
                }
            );

        /// <summary>
        /// Unlike the other two locators, the second selector excludes readonly inputs.
        /// </summary>
        private static readonly EfrsbFieldLocator _messageTypeField = EfrsbFieldLocator
            .ByLabelOrSelectors(
                labelText: "Тип сообщения",
                selectors: new[]
                {
                "input[_ngcontent-ng-c1797279698]",
                "input.input-field:not([readonly])"
                }
            );

        /// <summary>
        /// A comma-joined CSS selector list, so one querySelectorAll call returns rows of either
        /// result element type.
        /// </summary>
        private const string DEBTOR_DROPDOWN_SELECTOR =
            "publishers-office-bankrupt-select-company-select-item, " +
            "publishers-office-bankrupt-select-person-select-item";

        private const string CASE_DROPDOWN_SELECTOR = "div.search-item";
        private const string MESSAGE_TYPE_ITEM_SELECTOR = "li.cursor-pointer.user-select-none";
        private const string MESSAGE_TYPE_GROUP_SELECTOR = "div.group-name";
        /// <summary>
        /// Passed to WaitForTextAsync once for each group expanded in SelectMessageTypeAsync.
        /// </summary>
        private static readonly int _delaySelectOptionMs = 1000;

        /// <summary>
        /// Any non-blank existing value counts as AlreadyFilled, even if it belongs to a different
        /// INN, because the current value is never compared with inn.
        /// </summary>
        public static async Task<EfrsbActionResult> SelectDebtorAsync(UCWebView2Container webView, string inn)
        {
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, _debtorField))
                return EfrsbActionResult.NotFound("Поле Должник не найдено");

            var current = await EfrsbMessageCompositionHelper.ReadValueAsync(webView, _debtorField);
            if (!string.IsNullOrWhiteSpace(current))
                return EfrsbActionResult.AlreadyFilled($"Должник уже выбран: {current}");

            if (!await EfrsbMessageCompositionHelper.TypeTextAsync(webView, _debtorField, inn))
                return EfrsbActionResult.Fail("Не удалось ввести ИНН в поле Должник");

            // 3. Ждём появления списка
            if (!await EfrsbMessageCompositionHelper.WaitForSelectorAsync(webView, DEBTOR_DROPDOWN_SELECTOR))
                return EfrsbActionResult.NotAppeared("Список должников не появился");

            // SerializeObject turns the selector into a quoted, escaped JavaScript string literal,
            // so it can be pasted directly into the scripts below.
            string selDialog = JsonConvert.SerializeObject(DEBTOR_DROPDOWN_SELECTOR);
            // Returns false while no dropdown exists or while it still shows the recent-selections
            // text. It returns true once the empty-result marker appears or at least one result
            // row is present, so the wait ends on either search outcome.
            string readyScript = $@"
                (function() {{
                    let dd = document.querySelector('.dropdown');
                    if (!dd) return false;
                    if (dd.textContent.includes('Последние выбранные')) return false;
                    if (dd.querySelector('.empty-contragent') || dd.textContent.includes('Ничего не найдено')) return true;

                    let items = dd.querySelectorAll({selDialog});
                    return items.length > 0;
                }})()
            ";

            if (!await EfrsbMessageCompositionHelper.WaitForConditionAsync(webView, readyScript))
                return EfrsbActionResult.Timeout("Поиск должника не завершился за отведённое время");

            // Needed because the readiness check is true for both outcomes; this script separates
            // the empty result from the case with rows.
            string noResultScript = @"
                (function() {
                    let dd = document.querySelector('.dropdown');
                    if (!dd) return false;
                    return dd.querySelector('.empty-contragent') !== null || dd.textContent.includes('Ничего не найдено');
                })()
            ";

            if (await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, noResultScript))
                return EfrsbActionResult.NotFound($"Должник с ИНН {inn} не найден (сервер вернул пустой результат)");

            // Clicks the first matching row in DOM order, so when the search returns several rows
            // the topmost one is chosen.
            string clickScript = $@"
                (function() {{
                    let dd = document.querySelector('.dropdown');
                    if (!dd) return false;
            
                    let items = dd.querySelectorAll({selDialog});
                    if (items.length > 0) {{
                        items[0].click();
                        return true;
                    }}
                    return false;
                }})()
            ";

            if (await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, clickScript))
                return EfrsbActionResult.Ok($"Должник ИНН {inn} выбран");

            return EfrsbActionResult.Fail($"Не удалось кликнуть по найденному должнику {inn}");
        }

        /// <summary>
        /// AlreadyFilled is returned only when the current value equals caseNumber exactly; any
        /// other existing value goes on to TypeTextAsync.
        /// </summary>
        public static async Task<EfrsbActionResult> SelectCaseNumberAsync(UCWebView2Container webView, string caseNumber)
        {
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, _caseNumberField))
                return EfrsbActionResult.NotFound("Поле Номер дела не найдено");

            if (await EfrsbMessageCompositionHelper.ReadValueAsync(webView, _caseNumberField) == caseNumber)
                return EfrsbActionResult.AlreadyFilled($"Номер дела уже подставлен: {caseNumber}");

            if (!await EfrsbMessageCompositionHelper.TypeTextAsync(webView, _caseNumberField, caseNumber))
                return EfrsbActionResult.Fail("Не удалось ввести номер дела");

            if (!await EfrsbMessageCompositionHelper.WaitForSelectorAsync(webView, CASE_DROPDOWN_SELECTOR))
                return EfrsbActionResult.NotAppeared("Список дел не появился");

            string selCaseNumber = JsonConvert.SerializeObject(caseNumber);
            string selCaseItem = JsonConvert.SerializeObject(CASE_DROPDOWN_SELECTOR);

            // Whitespace is collapsed on both sides before comparing. An exact match is clicked at
            // once. Otherwise the first row whose text and the search are prefixes of one another
            // is kept as the fallback. For example, search "A40-12" and row "A40-12/2023" match
            // through startsWith. Rows without a .legal-case-number element are skipped. An empty
            // search returns false, which ends in Fail.
            string clickScript = $@"
                (function() {{
                    let search = {selCaseNumber}.replace(/\s+/g, ' ').trim();
                    if (!search) return false;
                    let items = document.querySelectorAll({selCaseItem});
                    let fallback = null;
                    for (let item of items) {{
                        let numberDiv = item.querySelector('.legal-case-number');
                        if (!numberDiv) continue;
                        let text = numberDiv.textContent.replace(/\s+/g, ' ').trim();
                        if (text === search) {{
                            item.click();
                        return true;
                        }}
                        if (!fallback && (text.startsWith(search) || search.startsWith(text))) {{
                            fallback = item;
                        }}
                    }}
                    if (fallback) {{
                        fallback.click();
                        return true;
                    }}
                    return false;
                }})()
            ";

            if (await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, clickScript))
                return EfrsbActionResult.Ok($"Дело {caseNumber} выбрано");

            return EfrsbActionResult.Fail($"Дело {caseNumber} не найдено");
        }

        /// <summary>
        /// Searches the top-level items first and only then expands the groups one at a time.
        /// </summary>
        public static async Task<EfrsbActionResult> SelectMessageTypeAsync(UCWebView2Container webView, string messageTitle)
        {
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, _messageTypeField))
                return EfrsbActionResult.NotFound("Поле Тип сообщения не найдено");

            if (await EfrsbMessageCompositionHelper.ReadValueAsync(webView, _messageTypeField) == messageTitle)
                return EfrsbActionResult.AlreadyFilled($"Тип сообщения уже выбран: {messageTitle}");

            if (!await EfrsbMessageCompositionHelper.OpenDropdownAsync(webView, _messageTypeField))
                return EfrsbActionResult.NotAppeared("Не удалось открыть список типов сообщений");

            if (!await EfrsbMessageCompositionHelper.WaitForSelectorAsync(webView, MESSAGE_TYPE_ITEM_SELECTOR))
                return EfrsbActionResult.NotAppeared("Список типов сообщений пуст");

            // A false result here is not final; the search falls through to the grouped items.
            if (await EfrsbMessageCompositionHelper.ClickByTextAsync(webView, MESSAGE_TYPE_ITEM_SELECTOR, messageTitle))
                return EfrsbActionResult.Ok($"Тип \"{messageTitle}\" выбран (верхний уровень)");

            // null means the count could not be read and is reported as Fail, while 0 means there
            // are no groups and is reported as NotFound.
            int? groupCount = await EfrsbMessageCompositionHelper.GetCountAsync(webView, MESSAGE_TYPE_GROUP_SELECTOR);
            if (groupCount == null)
                return EfrsbActionResult.Fail("Не удалось получить количество групп в списке типов сообщений");

            if (groupCount == 0)
                return EfrsbActionResult.NotFound($"Тип \"{messageTitle}\" не найден (групп нет)");

            // The index g is embedded into the script, and the group list is queried anew on each
            // pass instead of keeping element references between calls.
            for (int g = 0; g < groupCount; g++)
            {
                // Returns the "__none__" sentinel when there is no group at this index anymore.
                // Otherwise it clicks the group and returns its whitespace-normalized name, which
                // is used only in the success message.
                string expandScript = $@"
                    (function() {{
                        let groups = document.querySelectorAll({JsonConvert.SerializeObject(MESSAGE_TYPE_GROUP_SELECTOR)});
                        let g = groups[{g}];
                        if (!g) return '__none__';
                        g.click();
                        return g.textContent.trim().replace(/\s+/g, ' ');
                    }})()
                ";

                string groupName = await EfrsbMessageCompositionHelper.ExecuteStringAsync(webView, expandScript);
                if (groupName == "__none__")
                    continue;

                // If the title does not show up after expanding this group, the loop moves on to
                // the next group without collapsing this one.
                if (!await EfrsbMessageCompositionHelper.WaitForTextAsync(webView, MESSAGE_TYPE_ITEM_SELECTOR, messageTitle, _delaySelectOptionMs))
                    continue;

                if (await EfrsbMessageCompositionHelper.ClickByTextAsync(webView, MESSAGE_TYPE_ITEM_SELECTOR, messageTitle))
                    return EfrsbActionResult.Ok($"Тип \"{messageTitle}\" выбран в группе \"{groupName}\"");
            }
            return EfrsbActionResult.NotFound($"Тип \"{messageTitle}\" не найден ни в верхнем уровне, ни в группах");
        }

        /// <summary>
        /// Finds the button by its visible text among div.btn elements rather than by a dedicated
        /// selector.
        /// </summary>
        public static async Task<EfrsbActionResult> ClickNextAsync(UCWebView2Container webView)
        {
            if (await EfrsbMessageCompositionHelper.ClickByTextAsync(webView, "div.btn", "Далее"))
                return EfrsbActionResult.Ok("Кнопка Далее нажата");

            return EfrsbActionResult.Fail("Кнопка Далее не найдена");
        }

        /// <summary>
        /// Order matters: the case number is tried only after a successful debtor step, and "Далее"
        /// is pressed only when all three steps succeed.
        /// </summary>
        public static async Task<EfrsbActionResult> RunAllAsync(UCWebView2Container webView, string caseNumber, string inn, string messageTitle)
        {
            return await EfrsbMessageCompositionHelper.HandleFormClosedAsync(async () =>
            {
                // A fixed 2000 ms pause runs before polling. WaitForFormLoadedAsync then receives
                // the form title and two more texts expected on the form.
                await Task.Delay(2000);
                if (!await EfrsbMessageCompositionHelper.WaitForFormLoadedAsync(webView, "Данные процедуры", "Выберите тип сообщения", "Тип сообщения"))
                    return EfrsbActionResult.Timeout("Форма «Данные процедуры» не загрузилась");

                // Called once before the first field is touched.
                await EfrsbMessageCompositionHelper.BlurAndCloseAsync(webView);

                var debtorResult = await SelectDebtorAsync(webView, inn);
                Console.WriteLine(debtorResult.ToLogString("Должник"));

                // When the debtor step fails, a Fail result is created without touching the case
                // field, so it gets logged and makes the check below fail.
                EfrsbActionResult caseResult;
                if (debtorResult.Success)
                {
                    caseResult = await SelectCaseNumberAsync(webView, caseNumber);
                }
                else
                {
                    caseResult = EfrsbActionResult.Fail("Пропущено: должник не выбран");
                }
                Console.WriteLine(caseResult.ToLogString("Номер дела"));

                // Attempted regardless of the earlier results, so its outcome is logged on every
                // run that reaches this point.
                var msgResult = await SelectMessageTypeAsync(webView, messageTitle);
                Console.WriteLine(msgResult.ToLogString("Тип сообщения"));

                // Returns a generic Fail without pressing "Далее"; the reasons for each step
                // appear only in the console output above.
                if (!debtorResult.Success || !caseResult.Success || !msgResult.Success)
                    return EfrsbActionResult.Fail("Не все шаги выполнены успешно");

                var nextResult = await ClickNextAsync(webView);
                Console.WriteLine(nextResult.ToLogString("Далее"));
                return nextResult;
            });
        }
    }
}
