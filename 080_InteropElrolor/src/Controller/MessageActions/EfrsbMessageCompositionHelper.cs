/*
 * Drives web forms hosted in a WebView2 container by building JavaScript snippets, running them in
 * the page and reading back their string results as booleans, strings or integers. Field-level
 * actions take an EfrsbFieldLocator. BuildFindInputScript turns it into JS variables plus shared
 * finder functions that leave the located element in a variable named input. Each action wraps
 * that in an immediately invoked function and appends its own step. Actions such as ng-select
 * choice, radio selection and checkbox changes act once, then poll with WaitForConditionAsync
 * until the page shows the expected state. A closed or disposed browser surfaces as
 * ElrolorFormClosedException from ExecuteScriptAsync and CdpAsync, which HandleFormClosedAsync
 * turns into a failed EfrsbActionResult.
 */
using GARTARO.Common;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Interop.Elrolor.Controller.MessageActions
{
    /// <summary>
    /// Holds no fields besides constants: every method takes the container it works on, so calls
    /// share nothing but the page itself.
    /// </summary>
    public static class EfrsbMessageCompositionHelper
    {
        /// <summary>
        /// Default wait limit; with DefaultPollIntervalMs of 500 it allows 10 checks, at elapsed 0,
        /// 500, and so on up to 4500.
        /// </summary>
        public const int DefaultTimeoutMs = 5000;
        public const int DefaultPollIntervalMs = 500;

        /// <summary>
        /// Walks text nodes under root in document order and takes the first whose trimmed text
        /// equals the label exactly. From that node's parent it climbs at most 8 ancestors and
        /// returns the first visible input or textarea inside the nearest ancestor that has one. If
        /// a matching label yields nothing, the walk goes on to the next text node with the same
        /// text.
        /// </summary>
        private const string FindInputByLabelFunc = @"
            function findInputByLabel(root, text) {
                let walker = document.createTreeWalker(root, NodeFilter.SHOW_TEXT, null);
                let node;
                while (node = walker.nextNode()) {
                    if (node.textContent.trim() === text) {
                        let parent = node.parentElement;
                        for (let i = 0; i < 8 && parent; i++) {
                            let inp = parent.querySelector('input:not([type=hidden]), textarea');
                            if (inp) return inp;
                            parent = parent.parentElement;
                        }
                    }
                }
                return null;
            }
        ";

        /// <summary>
        /// Uses the same label walk as findInputByLabel, but searches each ancestor level for a
        /// div, span, a, button or li whose whole trimmed text equals target. querySelectorAll
        /// returns document order, so an outer wrapper whose text is exactly target is found before
        /// a nested span with the same text.
        /// </summary>
        private const string FindElementByLabelAndTextFunc = @"
            function findElementByLabelAndText(root, label, target) {
                let walker = document.createTreeWalker(root, NodeFilter.SHOW_TEXT, null);
                let node;
                while (node = walker.nextNode()) {
                    if (node.textContent.trim() === label) {
                        let parent = node.parentElement;
                        for (let i = 0; i < 8 && parent; i++) {
                            let candidates = parent.querySelectorAll('div, span, a, button, li');
                            for (let el of candidates) {
                                if (el.textContent.trim() === target) return el;
                            }
                            parent = parent.parentElement;
                        }
                    }
                }
                return null;
            }
        ";

        /// <summary>
        /// Selectors are tried in list order and the first one with a match wins, so order
        /// expresses priority; an empty or missing list yields null.
        /// </summary>
        private const string FindElementBySelectorsFunc = @"
            function findElementBySelectors(root, selectors) {
                if (!selectors || selectors.length === 0) return null;
                for (let s of selectors) {
                    let el = root.querySelector(s);
                    if (el) return el;
                }
                return null;
            }
        ";

        /// <summary>
        /// getRoot and findTarget read labelText, targetText, fallbackSelectors, blockSelector and
        /// blockIndex as free variables, so this text only works after the let declarations emitted
        /// by BuildFindInputScript. With no blockSelector or no blockIndex the root is the whole
        /// document. An index past the last block gives null and so no target, e.g. blockIndex 2
        /// with two matching blocks. findTarget tries label plus target text, then the label input,
        /// then the fallback selectors, stopping at the first hit.
        /// </summary>
        private const string GetRootFunc = @"
            function getRoot() {
                if (!blockSelector) return document;
                let blocks = document.querySelectorAll(blockSelector);
                if (blockIndex === null || blockIndex === undefined) return document;
                if (blockIndex >= blocks.length) return null;
                return blocks[blockIndex];
            }

            function findTarget() {
                let root = getRoot();
                if (!root) return null;
                if (labelText && targetText) {
                    let byLabelAndText = findElementByLabelAndText(root, labelText, targetText);
                    if (byLabelAndText) return byLabelAndText;
                }
                if (labelText) {
                    let byLabel = findInputByLabel(root, labelText);
                    if (byLabel) return byLabel;
                }
                return findElementBySelectors(root, fallbackSelectors);
            }

            let input = findTarget();
        ";

        // Универсальный обработчик закрытия формы пользователем
        public static async Task<EfrsbActionResult> HandleFormClosedAsync(Func<Task<EfrsbActionResult>> action)
        {
            // Only ElrolorFormClosedException is turned into a result; any other exception from
            // the action propagates to the caller.
            try
            {
                // The await must stay inside the try: returning the task unawaited would let its
                // exception escape after the method had already left the catch.
                return await action();
            }
            catch (ElrolorFormClosedException)
            {
                // Тихое завершение: форма закрыта пользователем.
                return EfrsbActionResult.Fail("Пользователь закрыл форму.");
            }
        }

        #region вспомогательные методы для просмотра страниц
        // Выполняет JS и возвращает true, если результат равен "true".
        public static async Task<bool> ExecuteBoolAsync(UCWebView2Container webView, string script)
        {
            var result = await ExecuteScriptAsync(webView, script);
            // Trimming the quotes lets both a bare true and a quoted "true" count; anything else,
            // including null, gives false.
            return result?.Trim('"') == "true";
        }

        // Выполняет JS и возвращает строку с удалёнными кавычками по краям.
        public static async Task<string> ExecuteStringAsync(UCWebView2Container webView, string script)
        {
            var result = await ExecuteScriptAsync(webView, script);
            // Only the outer quote characters are removed and nothing inside is unescaped; a null
            // result becomes an empty string.
            return result?.Trim('"') ?? string.Empty;
        }

        // Выполняет JS и конвертирует результат в целое или null, если это не число.
        public static async Task<int?> ExecuteIntAsync(UCWebView2Container webView, string script)
        {
            var result = await ExecuteScriptAsync(webView, script);
            // For example "3" or a quoted "3" parses to 3, while null or "2.5" give null.
            return int.TryParse(result?.Trim('"'), out var count) ? count : (int?)null;
        }
        
        // Вспомогательный метод, выполняющий JS-скрипт и возвращающий результат
        // Выбрасывает ElrolorFormClosedException, если окно браузера закрыто
        public static async Task<string> ExecuteScriptAsync(UCWebView2Container webView, string script)
        {
            // Checked before the call, so a closed view fails at once with the same exception type
            // that the catch blocks produce.
            if (webView == null || webView.IsDisposed || webView.CoreWebView2IsNull)
                throw new ElrolorFormClosedException("Окно браузера было закрыто.");

            try
            {
                // Disposal racing the call surfaces as one of the three exception types below; all
                // are mapped to ElrolorFormClosedException so HandleFormClosedAsync can catch a
                // single type.
                return await webView.ExecuteScriptAsync(script);
            }
            catch (ObjectDisposedException) { throw new ElrolorFormClosedException("Окно браузера было закрыто во время выполнения скрипта."); }
            catch (InvalidOperationException) { throw new ElrolorFormClosedException("Окно браузера было закрыто во время выполнения скрипта."); }
            catch (NullReferenceException) { throw new ElrolorFormClosedException("Окно браузера было закрыто во время выполнения скрипта."); }
        }

        // Выполняет CDP-команду и возвращает результат
        // Выбрасывает ElrolorFormClosedException, если окно браузера закрыто
        public static async Task<string> CdpAsync(UCWebView2Container webView, string method, object parameters)
        {
            // Uses the same guard and exception mapping as ExecuteScriptAsync, so a CDP call on a
            // closed form ends the action the same way.
            if (webView == null || webView.IsDisposed || webView.CoreWebView2IsNull)
                throw new ElrolorFormClosedException("Окно браузера было закрыто.");

            try
            {
                // parameters go through Json.NET, so an anonymous object such as new { text =
                // "abc" } becomes {"text":"abc"}; the raw JSON reply is returned unparsed.
                return await webView.CallDevToolsProtocolMethodAsync(
                    method,
                    JsonConvert.SerializeObject(parameters));
            }
            catch (ObjectDisposedException) { throw new ElrolorFormClosedException("Окно браузера было закрыто во время выполнения скрипта."); }
            catch (InvalidOperationException) { throw new ElrolorFormClosedException("Окно браузера было закрыто во время выполнения скрипта."); }
            catch (NullReferenceException) { throw new ElrolorFormClosedException("Окно браузера было закрыто во время выполнения скрипта."); }
        }

        // Строит фрагмент JS для поиска input по локатору
        private static string BuildFindInputScript(EfrsbFieldLocator locator)
        {
            // Strings are emitted as JSON literals so quotes, backslashes and line breaks in
            // locator text cannot break the script; null becomes the JS literal null, which the
            // finders treat as not given.
            string labelText = locator.LabelText == null ? "null" : JsonConvert.SerializeObject(locator.LabelText);
            string targetText = locator.TargetText == null ? "null" : JsonConvert.SerializeObject(locator.TargetText);
            // A null list becomes [], which findElementBySelectors answers with null.
            string fallbackSelectors = JsonConvert.SerializeObject(locator.FallbackSelectors ?? new List<string>());
            string blockSelector = locator.BlockSelector == null ? "null" : JsonConvert.SerializeObject(locator.BlockSelector);
            // No BlockIndex gives null, which getRoot reads as search the whole document even when
            // BlockSelector is set.
            string blockIndex = locator.BlockIndex.HasValue ? locator.BlockIndex.Value.ToString() : "null";

            // Declares its variables with let at the top level of the fragment, so every caller
            // wraps it in an immediately invoked function. That keeps the names local and lets the
            // fragment run again in the same page without redeclaring globals. The fragment ends
            // by assigning the located element to input.
            return $@"
                let labelText = {labelText};
                let targetText = {targetText};
                let fallbackSelectors = {fallbackSelectors};
                let blockSelector = {blockSelector};
                let blockIndex = {blockIndex};

                {FindInputByLabelFunc}
                {FindElementByLabelAndTextFunc}
                {FindElementBySelectorsFunc}
                {GetRootFunc}
            ";
        }
        #endregion

        #region вспомогательные методы ожиданий состояния страниц

        // Ожидает выполнения условия, проверяя его через заданный интервал
        public static async Task<bool> WaitForConditionAsync(
            UCWebView2Container webView,
            string conditionScript,
            int timeoutMs = DefaultTimeoutMs,
            int pollIntervalMs = DefaultPollIntervalMs)
        {
            // elapsed counts only the delays, not the time each script takes, so the real wait can
            // exceed timeoutMs. A timeoutMs of 0 or less returns false without a single check.
            for (int elapsed = 0; elapsed < timeoutMs; elapsed += pollIntervalMs)
            {
                // A closed browser throws ElrolorFormClosedException from here, ending the wait
                // instead of returning false.
                if (await ExecuteBoolAsync(webView, conditionScript))
                    return true;

                // The delay comes after a failed check, so a condition that already holds returns
                // at once.
                await Task.Delay(pollIntervalMs);
            }

            // False means the condition never held at any check; the page is left as it is.
            return false;
        }

        // Ожидает появления хотя бы одного элемента по CSS-селектору
        public static Task<bool> WaitForSelectorAsync(UCWebView2Container webView, string selector, int timeoutMs = DefaultTimeoutMs)
        {
            // The selector is JSON-escaped into a JS string, and the default poll interval is
            // used.
            string condition = $"document.querySelectorAll({JsonConvert.SerializeObject(selector)}).length > 0";
            return WaitForConditionAsync(webView, condition, timeoutMs);
        }

        // Ожидает, что текст элемента(ов) по селектору содержит указанную строку
        public static Task<bool> WaitForTextAsync(UCWebView2Container webView, string selector, string text, int timeoutMs = DefaultTimeoutMs)
        {
            string escapedSelector = JsonConvert.SerializeObject(selector);
            string escapedText = JsonConvert.SerializeObject(text);

            // Any matching element counts if its trimmed text contains the string; this is a
            // case-sensitive substring test, not a whole-text match.
            string condition = $@"
                (function() {{
                    let els = document.querySelectorAll({escapedSelector});
                    for (let el of els) {{
                        if (el.textContent.trim().includes({escapedText})) return true;
                    }}
                    return false;
                }})()
            ";
            return WaitForConditionAsync(webView, condition, timeoutMs);
        }

        // ожидает загрузку формы
        public static Task<bool> WaitForFormLoadedAsync(UCWebView2Container webView, params string[] markers)
        {
            string markersJson = JsonConvert.SerializeObject(markers);
            // Unlike WaitForTextAsync, a marker must equal a whole trimmed text node, and any one
            // marker suffices. With no markers the condition never holds and the wait runs to
            // DefaultTimeoutMs, which is always used here.
            string condition = $@"
                (function() {{
                    let markers = {markersJson};
                    let walker = document.createTreeWalker(document.body, NodeFilter.SHOW_TEXT, null);
                    let node;
                    while (node = walker.nextNode()) {{
                        let text = node.textContent.trim();
                        if (markers.indexOf(text) !== -1) return true;
                    }}
                    return false;
                }})()
            ";
            return WaitForConditionAsync(webView, condition, DefaultTimeoutMs);
        }
        #endregion

        #region вспомогательные методы работы на странице

        // Возвращает количество найденных элементов
        public static Task<int?> GetCountAsync(UCWebView2Container webView, string selector)
        {
            // length is a number, so ExecuteIntAsync parses it directly.
            string count = $"document.querySelectorAll({JsonConvert.SerializeObject(selector)}).length";
            return ExecuteIntAsync(webView, count);
        }

        // Проверяет, есть ли по указанному селектору хотя бы один элемент
        public static async Task<bool> ExistsAsync(UCWebView2Container webView, string selector)
        {
            var count = await GetCountAsync(webView, selector);
            // A null count, which comes from an unparsable result, is treated as absent.
            return count.HasValue && count.Value > 0;
        }

        // Проверяет, есть ли поле ввода по локатору
        public static Task<bool> FieldExistsAsync(UCWebView2Container webView, EfrsbFieldLocator locator)
        {
            // True when any of the three finder strategies locates an element, which need not be
            // an input when label and target text are both set.
            string script = $@"
                (function() {{
                    {BuildFindInputScript(locator)}
                    return input !== null;
                }})()
            ";

            return ExecuteBoolAsync(webView, script);
        }

        // Считывает значение поля ввода по локатору
        public static async Task<string> ReadValueAsync(UCWebView2Container webView, EfrsbFieldLocator locator)
        {
            // Form controls report value. Other elements, such as a div found by label and target
            // text, have no value property and fall back to trimmed text. A missing element also
            // gives an empty string, so callers cannot tell it from an empty field without
            // FieldExistsAsync.
            string script = $@"
                (function() {{
                    {BuildFindInputScript(locator)}
                    if (!input) return '';
                    return input.value !== undefined ? input.value : input.textContent.trim();
                }})()
            ";

            return await ExecuteStringAsync(webView, script);
        }

        // Устанавливает фокус на поле ввода и очищает его
        public static Task<bool> FocusAndClearAsync(UCWebView2Container webView, EfrsbFieldLocator locator)
        {
            // Only the DOM value is cleared; no input or change event is dispatched here, so
            // framework bindings on the field may still hold the old value until later typing.
            string script = $@"
                (function() {{
                    {BuildFindInputScript(locator)}
                    if (!input) return false;
                    input.focus();
                    input.value = '';
                    return true;
                }})()
            ";

            return ExecuteBoolAsync(webView, script);
        }

        // Вводит текст в поле ввода по локатору
        public static async Task<bool> TypeTextAsync(UCWebView2Container webView, EfrsbFieldLocator locator, string text, bool clearFirst = true)
        {
            // With clearFirst, a missing field stops here with false before any text is sent.
            if (clearFirst && !await FocusAndClearAsync(webView, locator))
                return false;

            // This script only relocates the field and focuses it; the text itself goes in through
            // CDP.
            string setValueScript = $@"
                (function() {{
                    {BuildFindInputScript(locator)}
                    if (!input) return false;
                    input.focus();
                    return true;
                }})()
            ";

            // Focus matters because CDP Input.insertText inserts into whatever element has focus.
            if (!await ExecuteBoolAsync(webView, setValueScript))
                return false;

            // Input.insertText delivers the text as real input, so page listeners see it. Its
            // reply is ignored, and the method returns true once the call completes without
            // throwing.
            await CdpAsync(webView, "Input.insertText", new { text = text });
            return true;
        }

        // Выбирает опцию из выпадающего списка ng-select по тексту
        // и ждёт, пока выбранное значение отобразится в нём.
        public static async Task<bool> SelectNgOptionAsync(UCWebView2Container webView, string ngSelectSelector, string optionText)
        {
            // Если выбор уже сделан, то покидаем
            string escSelector = JsonConvert.SerializeObject(ngSelectSelector);
            // Both values become JSON string literals for the scripts below.
            string escText = JsonConvert.SerializeObject(optionText);

            // Runs of whitespace in the shown value are collapsed to single spaces before
            // comparing.
            string checkScript = $@"
                (function() {{
                    function normalize(s) {{ return s.replace(/\s+/g, ' ').trim(); }}
                    let ngSelect = document.querySelector({escSelector});
                    if (!ngSelect) return '';
                    let value = ngSelect.querySelector('.ng-value');
                    return value ? normalize(value.textContent) : '';
                }})()
            ";
            string currentValue = await ExecuteStringAsync(webView, checkScript);
            // An existing selection whose text contains optionText counts as done, so nothing is
            // reopened or reselected; optionText itself is not normalized here.
            if (!string.IsNullOrEmpty(currentValue) && currentValue.Contains(optionText))
                return true;

            // Открываем dropdown, эмулируя mousedown/mouseup/click по контейнеру
            string openScript = $@"
                (function() {{
                    let ngSelect = document.querySelector({escSelector});
                    if (!ngSelect) return false;
                    let container = ngSelect.querySelector('.ng-select-container');
                    if (!container) return false;
                    let r = container.getBoundingClientRect();
                    let opts = {{ bubbles: true, cancelable: true, view: window,
                                clientX: r.left + r.width / 2, clientY: r.top + r.height / 2, buttons: 1 }};
                    container.dispatchEvent(new MouseEvent('mousedown', opts));
                    container.dispatchEvent(new MouseEvent('mouseup', opts));
                    container.dispatchEvent(new MouseEvent('click', opts));
                    return true;
                }})()
            ";
            // The open script fires mousedown, mouseup and click at the centre of
            // .ng-select-container, so whichever of these the control listens for is covered.
            // False here means the ng-select or its container was not found.
            if (!await ExecuteBoolAsync(webView, openScript))
                return false;

            // Ждём появления опций в выпадающей панели
            string waitOpenScript = $@"
                (function() {{
                    let ngSelect = document.querySelector({escSelector});
                    if (!ngSelect) return false;
                    return ngSelect.querySelectorAll('.ng-dropdown-panel .ng-option').length > 0;
                }})()
            ";
            // The options panel is looked for inside the ng-select element; if no option appears
            // within the default timeout, nothing is clicked.
            if (!await WaitForConditionAsync(webView, waitOpenScript))
                return false;

            // Выбираем нужную опцию
            string selectScript = $@"
                (function() {{
                    function normalize(s) {{ return s.replace(/\s+/g, ' ').trim(); }}
                    let target = normalize({escText});
                    let ngSelect = document.querySelector({escSelector});
                    if (!ngSelect) return false;
                    let options = ngSelect.querySelectorAll('.ng-dropdown-panel .ng-option');
                    let fallback = null;
                    for (let opt of options) {{
                        let t = normalize(opt.textContent);
                        if (t === target) {{ opt.click(); return true; }}
                        if (!fallback && t.includes(target)) fallback = opt;
                    }}
                    if (fallback) {{ fallback.click(); return true; }}
                    return false;
                }})()
            ";
            // The select script prefers an exact normalized match anywhere in the list and only
            // then takes the first option containing the text. For target "A" with options "AB"
            // then "A", "AB" is held as fallback and "A" is clicked.
            if (!await ExecuteBoolAsync(webView, selectScript))
                return false;

            // Ждём, пока в container появится ng-value с нужным текстом
            string waitSvalScript = $@"
                (function() {{
                    function normalize(s) {{ return s.replace(/\s+/g, ' ').trim(); }}
                    let ngSelect = document.querySelector({escSelector});
                    if (!ngSelect) return false;
                    let value = ngSelect.querySelector('.ng-value');
                    if (!value) return false;
                    return normalize(value.textContent).includes(normalize({escText}));
                }})()
            ";
            // Success is decided by the shown value, not by the click: the wait ends true once the
            // .ng-value text contains the normalized option text.
            return await WaitForConditionAsync(webView, waitSvalScript);
        }

        // Выбирает радиокнопку из группы по тексту (например, "Текстовая" или "XML документ")
        public static async Task<bool> SelectRadioAsync(UCWebView2Container webView, string radioGroupSelector, string optionText)
        {
            string escGroup = JsonConvert.SerializeObject(radioGroupSelector);
            string escText = JsonConvert.SerializeObject(optionText);

            // Labels are compared as whole normalized strings. An item that already has the active
            // class is not clicked again, since a second click could change its state; the script
            // still returns true for it.
            string selectScript = $@"
                (function() {{
                    function normalize(s) {{ return s.replace(/\s+/g, ' ').trim(); }}
                    let group = document.querySelector({escGroup});
                    if (!group) return false;
                    let items = group.querySelectorAll('.radio-item');
                    for (let item of items) {{
                        let label = item.querySelector('.radio-label');
                        if (label && normalize(label.textContent) === normalize({escText})) {{
                            if (!item.classList.contains('active')) item.click();
                            return true;
                        }}
                    }}
                    return false;
                }})()
            ";
            // False means the group or a matching label was missing.
            if (!await ExecuteBoolAsync(webView, selectScript))
                return false;

            // Проверка обратной связи: ждём, пока нужный пункт станет активным
            string verifyScript = $@"
                (function() {{
                    function normalize(s) {{ return s.replace(/\s+/g, ' ').trim(); }}
                    let group = document.querySelector({escGroup});
                    if (!group) return false;
                    let items = group.querySelectorAll('.radio-item');
                    for (let item of items) {{
                        if (!item.classList.contains('active')) continue;
                        let label = item.querySelector('.radio-label');
                        if (label && normalize(label.textContent) === normalize({escText})) return true;
                    }}
                    return false;
                }})()
            ";
            // Verification looks only at active items, so it succeeds only when the item with the
            // wanted label is the active one.
            return await WaitForConditionAsync(webView, verifyScript);
        }

        // Кликает по элементу, найденному локатором
        public static Task<bool> ClickByLocatorAsync(UCWebView2Container webView, EfrsbFieldLocator locator)
        {
            // input may be any element the locator finds, for example a button reached through
            // label and target text.
            string script = $@"
                (function() {{
                    {BuildFindInputScript(locator)}
                    if (!input) return false;
                    input.click();
                    return true;
                }})()
            ";

            return ExecuteBoolAsync(webView, script);
        }

        // Кликает по первому элементу по селектору, в тексте которого есть переданный параметр text
        public static Task<bool> ClickByTextAsync(UCWebView2Container webView, string selector, string text, bool exactMatch = false)
        {
            string escapedSelector = JsonConvert.SerializeObject(selector);
            string escapedText = JsonConvert.SerializeObject(text);
            // In both modes only the page text is whitespace-collapsed. text is used as given, so
            // a value with double spaces or edge spaces cannot match exactly.
            string comparison = exactMatch ? $"t === {escapedText}" : $"t.includes({escapedText})";
            // Elements are checked in document order and only the first match is clicked.
            string script = $@"
                (function() {{
                    let items = document.querySelectorAll({escapedSelector});
                    for (let item of items) {{
                        let t = item.textContent.trim().replace(/\s+/g, ' ');
                        if ({comparison}) {{ item.click(); return true; }}
                    }}
                    return false;
                }})()
            ";

            return ExecuteBoolAsync(webView, script);
        }

        // Открывает/закрывает выпадающий список, найденный локатором
        public static Task<bool> OpenDropdownAsync(UCWebView2Container webView, EfrsbFieldLocator locator)
        {
            // From the located element it climbs to the nearest .input-container and clicks the
            // first of the three arrow classes present, in that order. The click toggles, so
            // calling this on an open list closes it.
            string script = $@"
                (function() {{
                    {BuildFindInputScript(locator)}
                    if (!input) return false;
                    let container = input.closest('.input-container');
                    if (!container) return false;
                    let selectors = ['.arrow-wrapper', '.arrow', '.dropdown-arrow'];
                    for (let s of selectors) {{
                        let arrow = container.querySelector(s);
                        if (arrow) {{ arrow.click(); return true; }}
                    }}
                    return false;
                }})()
            ";

            return ExecuteBoolAsync(webView, script);
        }

        // убирает фокус с активного элемента и кликает по body
        public static Task<bool> BlurAndCloseAsync(UCWebView2Container webView)
        {
            // Blurs the focused element and sends a click to body, giving document-level click
            // handlers a click outside the control; returns true whenever the script runs.
            string script = $@"
                (function() {{
                    if (document.activeElement && document.activeElement.blur) {{
                        document.activeElement.blur();
                    }}
                    document.body.click();
                    return true;
                }})()
            ";

            return ExecuteBoolAsync(webView, script);
        }

        // Устанавливает состояние чекбокса, найденного локатором
        public static async Task<bool> SetCheckboxAsync(UCWebView2Container webView, EfrsbFieldLocator locator, bool value)
        {
            // Emitted as a JS boolean literal for the strict comparisons below.
            string targetState = value ? "true" : "false";

            // State is read from the checkbox-rect-checked class rather than a checked property.
            // The element is clicked only when that class disagrees with the target, so a box
            // already in the wanted state is left alone.
            string script = $@"
                (function() {{
                    {BuildFindInputScript(locator)}
                    if (!input) return false;
                    let isChecked = input.classList.contains('checkbox-rect-checked');
                    if (isChecked !== {targetState}) {{
                        input.click();
                    }}
                    return true;
                }})()
            ";

            // False only when the locator finds nothing.
            if (!await ExecuteBoolAsync(webView, script))
                return false;

            // Проверка обратной связи: ждём, пока класс чекбокса соответствует targetState
            string verifyScript = $@"
                (function() {{
                    {BuildFindInputScript(locator)}
                    if (!input) return false;
                    let isChecked = input.classList.contains('checkbox-rect-checked');
                    return isChecked === {targetState};
                }})()
            ";
            // Polls until the class reflects the target, so a click the page ignores ends as false
            // after the default timeout.
            return await WaitForConditionAsync(webView, verifyScript);
        }

        // Эмулирует нажатие клавиши Escape
        public static Task<bool> PressEscapeAsync(UCWebView2Container webView)
        {
            // Blurs first, then sends Escape keydown and keyup on document with key, code and the
            // older keyCode and which fields set to 27, then clicks body. These are synthetic
            // events, so their isTrusted is false; the result is always true when the script runs.
            string fallbackScript = @"
                (function() {
                    let active = document.activeElement;
                    if (active && active.blur) active.blur();

                    document.dispatchEvent(new KeyboardEvent('keydown', {
                        key: 'Escape', code: 'Escape', keyCode: 27, which: 27, bubbles: true
                    }));
                    document.dispatchEvent(new KeyboardEvent('keyup', {
                        key: 'Escape', code: 'Escape', keyCode: 27, which: 27, bubbles: true
                    }));

                    document.body.click();
                    return true;
                })()
            ";

            return ExecuteBoolAsync(webView, fallbackScript);
        }
        #endregion
    }
}
