/*
 * Fills the message-text textarea of a message composition form in a WebView2 page through shared
 * composition helpers. RunAllAsync waits for the form to load, calls FillTextAsync, logs its
 * result to the console, and runs all of this inside HandleFormClosedAsync. FillTextAsync checks
 * that the field exists, leaves non-blank existing text as it is, and only then types the given
 * text.
 */
using GARTARO.WebView2Adapter;
using System;
using System.Threading.Tasks;

namespace Interop.Elrolor.Controller.MessageActions.Bases
{
    /// <summary>
    /// Заполнение поля «Текст сообщения».
    /// Поле находится в search-text-input[formcontrolname="text"]. Тип: textarea.
    /// </summary>
    public static class FillMessageText
    {
        /// <summary>
        /// The locator combines the field label with two CSS selectors, the first narrowed to a
        /// textarea with the searchtext-input-field class.
        /// </summary>
        private static readonly EfrsbFieldLocator MessageTextField = EfrsbFieldLocator.ByLabelOrSelectors(
            "Текст сообщения",
            "search-text-input[formcontrolname=\"text\"] textarea.searchtext-input-field",
            "search-text-input[formcontrolname=\"text\"] textarea");

        public static async Task<EfrsbActionResult> FillTextAsync(UCWebView2Container webView, string messageText)
        {
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, MessageTextField))
                return EfrsbActionResult.NotFound("Поле «Текст сообщения» не найдено");

            string current = await EfrsbMessageCompositionHelper.ReadValueAsync(webView, MessageTextField);
            // Whitespace-only content counts as empty, so typing goes ahead; existing text of 120
            // characters instead returns AlreadyFilled reporting 120 characters.
            if (!string.IsNullOrWhiteSpace(current))
                return EfrsbActionResult.AlreadyFilled($"Текст уже заполнен: {current.Length} символов");

            bool typed = await EfrsbMessageCompositionHelper.TypeTextAsync(webView, MessageTextField, messageText, true);
            return typed
                ? EfrsbActionResult.Ok($"Текст введён: {messageText.Length} символов")
                : EfrsbActionResult.Fail("Не удалось ввести текст сообщения");
        }

        public static async Task<EfrsbActionResult> RunAllAsync(UCWebView2Container webView, string messageText)
        {
            return await EfrsbMessageCompositionHelper.HandleFormClosedAsync(async () =>
            {
                bool ok = await EfrsbMessageCompositionHelper.WaitForFormLoadedAsync(webView, "Текст сообщения");
                if (!ok) return EfrsbActionResult.Timeout("Форма «Текст сообщения» не загрузилась");

                var result = await FillTextAsync(webView, messageText);
                Console.WriteLine(result.ToLogString("Текст"));
                // Any success is turned into one generic Ok message, so the detailed text reaches
                // only the console log; a failure passes its message on.
                return result.Success ? EfrsbActionResult.Ok("Текст сообщения заполнен") : EfrsbActionResult.Fail(result.Message);
            });
        }
    }
}
