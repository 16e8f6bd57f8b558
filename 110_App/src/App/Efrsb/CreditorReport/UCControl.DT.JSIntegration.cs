using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using GARTARO.WebView2Adapter;
using App.Lists;
using App.Resources;
using Newtonsoft.Json;

namespace App.Efrsb.CreditorReport
{
    /// <summary>
    /// JavaScript integration utilities for WebView2 automation.
    /// Provides JS execution, DevTools Protocol support and form field manipulation.
    /// </summary>
    public static class WebViewScripts
    {
        // ==================== CONSTANTS ====================

        /// <summary>
        /// Default timeout in milliseconds (5 seconds) for wait operations.
        /// </summary>
        public const int DefaultTimeoutMs = 5000;

        /// <summary>
        /// Interval in milliseconds (500ms) between polling checks during wait operations.
        /// </summary>
        public const int DefaultPollMs = 500;

        // ==================== FIELD NAME GENERATION HELPERS ====================

        private const string ReactWalkAndFindInputByLabel =
            "\r\n" +
            "            function findInputByLabel(root, text) {\r\n" +
            "                let walker = document.createTreeWalker(root, NodeFilter.SHOW_TEXT, null);\r\n" +
            "                let node;\r\n" +
            "                while (node = walker.nextNode()) {\r\n" +
            "                    if (node.textContent.trim() === text) {\r\n" +
            "                        let parent = node.parentElement;\r\n" +
            "                        for (let i = 0; i < 8 && parent; i++) {\r\n" +
            "                            let inp = parent.querySelector('input:not([type=hidden]), textarea');\r\n" +
            "                            if (inp) return inp;\r\n" +
            "                            parent = parent.parentElement;\r\n" +
            "                        }\r\n" +
            "                    }\r\n" +
            "                }\r\n" +
            "                return null;\r\n" +
            "            }\r\n" +
            "        ";
        /// <summary>
        /// A label matches only when its trimmed text equals `label` exactly. From the label's
        /// parent it climbs at most 8 ancestors and returns the first div, span, a, button or li
        /// whose trimmed text equals `target`. That match can be a wrapper whose only text is the
        /// target, not the innermost element. The first matching label in document order wins.
        /// </summary>
        private const string ReactWalkAndFindElementByLabelAndText =
            "\r\n" +
            "            function findElementByLabelAndText(root, label, target) {\r\n" +
            "                let walker = document.createTreeWalker(root, NodeFilter.SHOW_TEXT, null);\r\n" +
            "                let node;\r\n" +
            "                while (node = walker.nextNode()) {\r\n" +
            "                    if (node.textContent.trim() === label) {\r\n" +
            "                        let parent = node.parentElement;\r\n" +
            "                        for (let i = 0; i < 8 && parent; i++) {\r\n" +
            "                            let candidates = parent.querySelectorAll('div, span, a, button, li');\r\n" +
            "                            for (let el of candidates) {\r\n" +
            "                                if (el.textContent.trim() === target) return el;\r\n" +
            "                            }\r\n" +
            "                            parent = parent.parentElement;\r\n" +
            "                        }\r\n" +
            "                    }\r\n" +
            "                }\r\n" +
            "                return null;\r\n" +
            "            }\r\n" +
            "        ";
        /// <summary>
        /// Selectors are tried in array order, and the first one matching anything in `root` wins.
        /// A null or empty list yields null.
        /// </summary>
        private const string ReactWalkAndFindElementBySelectors =
            "\r\n" +
            "            function findElementBySelectors(root, selectors) {\r\n" +
            "                if (!selectors || selectors.length === 0) return null;\r\n" +
            "                for (let s of selectors) {\r\n" +
            "                    let el = root.querySelector(s);\r\n" +
            "                    if (el) return el;\r\n" +
            "                }\r\n" +
            "                return null;\r\n" +
            "            }\r\n" +
            "        ";
        /// <summary>
        /// Body shared by the target-locating scripts. It relies on blockSelector, blockIndex,
        /// labelText, targetText and fallbackSelectors being declared earlier in the same script,
        /// and it leaves the result in `input`. With no block selector, or a null or undefined
        /// index, the whole document is searched. An index at or beyond the block count gives no
        /// root, so nothing is found rather than the search falling back to the document.
        /// </summary>
        private const string ReactExecuteJsQueryRoot =
            "\r\n" +
            "            function getRoot() {\r\n" +
            "                if (!blockSelector) return document;\r\n" +
            "                let blocks = document.querySelectorAll(blockSelector);\r\n" +
            "                if (blockIndex === null || blockIndex === undefined) return document;\r\n" +
            "                if (blockIndex >= blocks.length) return null;\r\n" +
            "                return blocks[blockIndex];\r\n" +
            "            }\r\n" +
            "\r\n" +
            "            function findTarget() {\r\n" +
            "                let root = getRoot();\r\n" +
            "                if (!root) return null;\r\n" +
            "                if (labelText && targetText) {\r\n" +
            "                    let byLabelAndText = findElementByLabelAndText(root, labelText, targetText);\r\n" +
            "                    if (byLabelAndText) return byLabelAndText;\r\n" +
            "                }\r\n" +
            "                if (labelText) {\r\n" +
            "                    let byLabel = findInputByLabel(root, labelText);\r\n" +
            "                    if (byLabel) return byLabel;\r\n" +
            "                }\r\n" +
            "                return findElementBySelectors(root, fallbackSelectors);\r\n" +
            "            }\r\n" +
            "\r\n" +
            "            let input = findTarget();\r\n" +
            "        ";

        // ==================== SCRIPT EXECUTION ====================

        /// <summary>
        /// Runs an operation and turns a rule violation into a critical notification.
        /// </summary>
        public static async Task<Notification> InvokeOrFail(Func<Task<Notification>> invoker)
        {
            // Only RuleException is converted. Other exceptions still reach the caller.
            try
            {
                return await invoker();
            }
            catch (RuleException)
            {
                return Notification.CreateCritical(StringTable.dpM());
            }
        }

        /// <summary>
        /// Executes a script and reports whether its result is true.
        /// </summary>
        public static async Task<bool> EvaluateIsTrue(UCWebView2Container container, string script)
        {
            // ExecuteScriptAsync returns the result as JSON, so string results arrive wrapped in
            // double quotes. They are stripped before comparing. A null result never counts as
            // true.
            string result = await ExecuteScript(container, script);
            return result?.Trim('"') == StringTable.o();
        }

        /// <summary>
        /// Executes a script and returns its result without surrounding quotes, or an empty string.
        /// </summary>
        public static async Task<string> EvaluateString(UCWebView2Container container, string script)
        {
            string result = await ExecuteScript(container, script);
            // A null script result becomes an empty string, so callers never receive null.
            return result?.Trim('"') ?? string.Empty;
        }

        /// <summary>
        /// Executes a script and parses its result as an integer; null if it is not a number.
        /// </summary>
        public static async Task<int?> EvaluateInt(UCWebView2Container container, string script)
        {
            string result = await ExecuteScript(container, script);
            // A JSON `null` or any non-numeric result fails to parse and gives null instead of
            // throwing.
            if (!int.TryParse(result?.Trim('"'), out int elementsCountReults))
            {
                return default(int?);
            }

            return elementsCountReults;
        }

        // ==================== DEVTOOLS PROTOCOL SUPPORT ====================

        /// <summary>
        /// Executes JavaScript code in WebView2 context.
        /// Validates container state and turns browser failures into a rule exception.
        /// </summary>
        /// <param name="container">WebView2 container instance</param>
        /// <param name="jsCode">JavaScript code to execute</param>
        /// <returns>JSON result from script execution</returns>
        public static async Task<string> ExecuteScript(UCWebView2Container container, string jsCode)
        {
            // The container state is checked before the call. A missing, disposed or uninitialised
            // browser surfaces as a RuleException, which InvokeOrFail turns into a critical
            // notification.
            if (container == null || container.IsDisposed || container.CoreWebView2IsNull)
            {
                throw new RuleException(StringTable.dpm());
            }

            try
            {
                return await container.ExecuteScriptAsync(jsCode);
            }
            catch (Exception ex) when (ex is ObjectDisposedException ||
                                      ex is InvalidOperationException ||
                                      ex is NullReferenceException)
            {
                throw new RuleException(StringTable.dpN());
            }
        }

        /// <summary>
        /// Executes a DevTools Protocol command.
        /// Calls DevTools Protocol commands through WebView2's CallDevToolsProtocolMethod.
        /// </summary>
        /// <param name="container">WebView2 container instance</param>
        /// <param name="protocolMethod">DevTools Protocol method to call (e.g., "Browser.getVersion")</param>
        /// <param name="parameters">Parameters object to pass to the DevTools Protocol method</param>
        /// <returns>JSON result from DevTools Protocol execution</returns>
        public static async Task<string> CallDevToolsMethod(
            UCWebView2Container container,
            string protocolMethod,
            object parameters)
        {
            if (container == null || container.IsDisposed || container.CoreWebView2IsNull)
            {
                throw new RuleException(StringTable.dpm());
            }

            try
            {
                // The parameters object is serialized with default settings, so its property names
                // become the DevTools parameter names as written.
                var parametersJson = JsonConvert.SerializeObject(parameters);
                return await container.CallDevToolsProtocolMethodAsync(protocolMethod, parametersJson);
            }
            catch (Exception ex) when (ex is ObjectDisposedException ||
                                      ex is InvalidOperationException ||
                                      ex is NullReferenceException)
            {
                throw new RuleException(StringTable.dpN());
            }
        }

        // ==================== SCRIPT GENERATION HELPERS ====================

        /// <summary>
        /// Generates the script header that declares the target's field name, value, labels, target text and block index.
        /// </summary>
        private static string GenerateWalkAndFillInputScript(ReportBuilder infoAndValue)
        {
            // Escape values for JavaScript safety
            string fieldNameJson = JsonConvert.SerializeObject(infoAndValue.Title());
            string valueJson = JsonConvert.SerializeObject(infoAndValue.Subtitle());
            string labelsJson = JsonConvert.SerializeObject(infoAndValue.Columns() ?? new List<string>());
            string targetJson = JsonConvert.SerializeObject(infoAndValue.Footer());
            // A set PageSize is written as a bare JS number literal. Otherwise a fixed literal
            // from the string table is written, so the header stays valid JS in both cases.
            string blockIndexJson = infoAndValue.PageSize() is int i ? i.ToString() : StringTable.bcK();

            // The values are JSON-serialized so they become quoted JS literals. Quotes or line
            // breaks in labels or values cannot break out of the generated script.
            return StringTable.bck() + fieldNameJson + StringTable.bcL() + valueJson + StringTable.bcl() + labelsJson + StringTable.bcM() + targetJson + StringTable.bcm() + blockIndexJson + StringTable.bcN();
        }

        // ==================== GENERIC WAIT METHODS ====================

        /// <summary>
        /// Polls a script until it evaluates to true or the timeout elapses.
        /// </summary>
        public static async Task<bool> WaitForCondition(
            UCWebView2Container container,
            string script,
            int timeoutMs = DefaultTimeoutMs,
            int pollIntervalMs = DefaultPollMs)
        {
            int elapsedMs = 0;

            // Only the delays are counted toward the timeout, not the time spent running the
            // script. The real wait can therefore exceed timeoutMs. With 5000 and 500 the script
            // runs at most 10 times. A timeoutMs of 0 or less returns false without evaluating at
            // all.
            while (elapsedMs < timeoutMs)
            {
                if (await EvaluateIsTrue(container, script))
                {
                    return true;
                }

                await Task.Delay(pollIntervalMs);
                elapsedMs += pollIntervalMs;
            }

            return false; // Timeout
        }

        /// <summary>
        /// Waits for a condition on the element matching a CSS selector.
        /// </summary>
        public static Task<bool> WaitForScriptCondition(
            UCWebView2Container container,
            string selector,
            int timeoutMs = DefaultTimeoutMs)
        {
            // The selector is JSON-quoted before being embedded, so it reaches querySelector as a
            // string literal.
            string jsScript = StringTable.bcn() + JsonConvert.SerializeObject(selector) + StringTable.bcO();
            return WaitForCondition(container, jsScript, timeoutMs, DefaultPollMs);
        }

        /// <summary>
        /// Waits for a condition built from two script arguments.
        /// </summary>
        public static Task<bool> WaitForFunctionCall(
            UCWebView2Container container,
            string firstArgument,
            string secondArgument,
            int timeoutMs = DefaultTimeoutMs)
        {
            string firstJson = JsonConvert.SerializeObject(firstArgument);
            string secondJson = JsonConvert.SerializeObject(secondArgument);
            string jsScript = StringTable.bco() + firstJson + StringTable.bcP() + secondJson + StringTable.bcp();
            return WaitForCondition(container, jsScript, timeoutMs, DefaultPollMs);
        }

        /// <summary>
        /// Waits for any of the specified text markers to appear on the page.
        /// Useful when different outcomes are possible (e.g., success vs error message).
        /// </summary>
        public static Task<bool> WaitForMarkers(
            UCWebView2Container container,
            params string[] markers)
        {
            // A null params array serializes to `null`, so the script receives null rather than an
            // empty array.
            string markerArrayJson = JsonConvert.SerializeObject(markers);
            string jsScript = StringTable.bcQ() + markerArrayJson + StringTable.bcq();
            return WaitForCondition(container, jsScript, DefaultTimeoutMs, DefaultPollMs);
        }

        /// <summary>
        /// Counts elements matching a CSS selector.
        /// Returns null if the result is not a number.
        /// </summary>
        public static Task<int?> CountMatches(UCWebView2Container container, string selector)
        {
            var js = StringTable.bcn() + JsonConvert.SerializeObject(selector) + StringTable.bcR();
            return EvaluateInt(container, js);
        }

        /// <summary>
        /// Checks whether at least one element matches a CSS selector.
        /// </summary>
        public static async Task<bool> HasPositiveCount(UCWebView2Container container, string selector)
        {
            int? count = await CountMatches(container, selector);
            // A non-numeric count is treated the same as zero matches.
            return count.HasValue && count.Value > 0;
        }

        // ==================== FIELD LOCATION ====================

        /// <summary>
        /// Checks the target element located by label, text or selectors.
        /// </summary>
        public static Task<bool> WaitForTarget(UCWebView2Container container, ReportBuilder infoAndValue)
        {
            var js = StringTable.bcr() + GenerateWalkAndFillInputScript(infoAndValue) + StringTable.bcS();
            return EvaluateIsTrue(container, js);
        }

        /// <summary>
        /// Locates the target element and returns the script's result.
        /// </summary>
        public static async Task<string> LocateTarget(UCWebView2Container container, ReportBuilder infoAndValue)
        {
            var js = StringTable.bcr() + GenerateWalkAndFillInputScript(infoAndValue) + StringTable.dpn();
            return await EvaluateString(container, js);
        }

        /// <summary>
        /// Checks whether the target element is ready.
        /// </summary>
        public static Task<bool> WaitForTargetReady(UCWebView2Container container, ReportBuilder infoAndValue)
        {
            var js = StringTable.bcr() + GenerateWalkAndFillInputScript(infoAndValue) + StringTable.bcs();
            return EvaluateIsTrue(container, js);
        }

        // ==================== FIELD MANIPULATION (FORM INTERACTION) ====================

        /// <summary>
        /// Clicks the target element and sends the value through the DevTools Protocol.
        /// When required, first checks that the target is ready.
        /// </summary>
        public static async Task<bool> ClickTarget(
            UCWebView2Container container,
            ReportBuilder infoAndValue,
            string value,
            bool required = true)
        {
            // When required is false, the readiness check is skipped and the click script runs
            // straight away.
            if (required && !await WaitForTargetReady(container, infoAndValue))
            {
                return false;
            }

            string jsCode = StringTable.dpO() + GenerateWalkAndFillInputScript(infoAndValue) + StringTable.dpo();
            // The DevTools command is sent only after the click script reports success. This keeps
            // the value from going to whatever element currently has focus.
            if (!await EvaluateIsTrue(container, jsCode))
            {
                return false;
            }

            // The DevTools result is ignored. A browser failure here throws a RuleException rather
            // than returning false.
            await CallDevToolsMethod(container, StringTable.dpP(), new Wrapper<string>(value));
            return true;
        }

        /// <summary>
        /// Sets the value of an input field and waits until the field shows it.
        /// </summary>
        public static async Task<bool> SetInputValue(
            UCWebView2Container container,
            string fieldName, string value)
        {
            string fieldNameJson = JsonConvert.SerializeObject(fieldName);
            string valueJson = JsonConvert.SerializeObject(value);

            string currentValue = await EvaluateString(container, StringTable.dpp() + fieldNameJson + StringTable.dpQ());
            // This is a substring test, so a field that already contains the value, even among
            // other text, is treated as done and left untouched.
            if (!string.IsNullOrEmpty(currentValue) && currentValue.Contains(value))
            {
                return true;
            }

            // The field is first checked once, then waited on until the second condition holds.
            // The value is only written after both pass, and any failure returns false without
            // writing.
            if (!await EvaluateIsTrue(container, StringTable.dpq() + fieldNameJson + StringTable.dpR()))
            {
                return false;
            }

            if (!await WaitForCondition(container, StringTable.dpq() + fieldNameJson + StringTable.dpr(), DefaultTimeoutMs, DefaultPollMs))
            {
                return false;
            }

            if (!await EvaluateIsTrue(container, StringTable.dpS() + valueJson + StringTable.dps() + fieldNameJson + StringTable.dpT()))
            {
                return false;
            }

            // Success means the field shows the value within the timeout, not only that the write
            // script returned true.
            return await WaitForCondition(container, StringTable.dpp() + fieldNameJson + StringTable.dpt() + valueJson + StringTable.dpU(), DefaultTimeoutMs, DefaultPollMs);
        }

        /// <summary>
        /// Sets a value on a field and waits until the change is confirmed.
        /// </summary>
        public static async Task<bool> SetValueChecked(
            UCWebView2Container container,
            string fieldName, string value)
        {
            string fieldNameJson = JsonConvert.SerializeObject(fieldName);
            string valueJson = JsonConvert.SerializeObject(value);

            // The write and the verification use the same field and value literals. The
            // verification is polled, so a change applied asynchronously by the page still counts.
            string jsCode = StringTable.dpu() + fieldNameJson + StringTable.dpV() + valueJson + StringTable.dpv();
            if (!await EvaluateIsTrue(container, jsCode))
            {
                return false;
            }

            string verifyCode = StringTable.dpu() + fieldNameJson + StringTable.dpW() + valueJson + StringTable.bcp();
            return await WaitForCondition(container, verifyCode, DefaultTimeoutMs, DefaultPollMs);
        }

        /// <summary>
        /// Checks whether the target element is enabled.
        /// </summary>
        public static Task<bool> WaitForTargetEnabled(UCWebView2Container container, ReportBuilder infoAndValue)
        {
            var js = StringTable.bcr() + GenerateWalkAndFillInputScript(infoAndValue) + StringTable.bcT();
            return EvaluateIsTrue(container, js);
        }

        /// <summary>
        /// Selects an option in a dropdown, either by visible text or by value.
        /// </summary>
        public static Task<bool> SelectOption(UCWebView2Container container, string fieldName, string value, bool isByText = false)
        {
            string fieldNameJson = JsonConvert.SerializeObject(fieldName);
            string valueJson = JsonConvert.SerializeObject(value);

            // By text, the value is appended directly to the script prefix. By value, it is
            // wrapped between two fragments. Either way it is a JSON-quoted literal.
            string js = isByText
                ? StringTable.bcU() + valueJson
                : StringTable.bct() + valueJson + StringTable.aB();

            string fullJs = StringTable.bcu() + fieldNameJson + StringTable.bcV() + js + StringTable.bcv();

            return EvaluateIsTrue(container, fullJs);
        }

        /// <summary>
        /// Checks whether the target element is hidden.
        /// </summary>
        public static Task<bool> WaitForTargetHidden(UCWebView2Container container, ReportBuilder infoAndValue)
        {
            var js = StringTable.bcr() + GenerateWalkAndFillInputScript(infoAndValue) + StringTable.bcW();
            return EvaluateIsTrue(container, js);
        }

        /// <summary>
        /// Checks whether the page is ready.
        /// </summary>
        public static Task<bool> CheckPageReady(UCWebView2Container container)
        {
            string js = StringTable.bcw();
            return EvaluateIsTrue(container, js);
        }

        /// <summary>
        /// Sets the checked state of a radio button or checkbox and waits until it is applied.
        /// </summary>
        public static async Task<bool> SetCheckedState(UCWebView2Container container,
            ReportBuilder infoAndValue, bool isChecked)
        {
            // The same literal is used in both the set script and the verify script, so the state
            // checked is always the state that was requested.
            string checkedCommand = isChecked
                ? StringTable.o()
                : StringTable.mz();

            string js =
                StringTable.bcr() + GenerateWalkAndFillInputScript(infoAndValue) + StringTable.dpw() + checkedCommand +
                StringTable.dpX();
            // Verification is skipped when the set script itself reports failure.
            if (!await EvaluateIsTrue(container, js))
            {
                return false;
            }

            string verifyJs =
                StringTable.bcr() + GenerateWalkAndFillInputScript(infoAndValue) + StringTable.dpx() + checkedCommand +
                StringTable.dpY();
            return await WaitForCondition(container, verifyJs, DefaultTimeoutMs, DefaultPollMs);
        }

        /// <summary>
        /// Checks whether the document has finished loading.
        /// </summary>
        public static Task<bool> CheckDocumentComplete(UCWebView2Container container)
        {
            string js = StringTable.bcX();
            return EvaluateIsTrue(container, js);
        }
    }
}
