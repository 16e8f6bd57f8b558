/*
 * Fills the correspondence-address and e-mail fields of a contacts form in a WebView2 page, using
 * shared helper calls that locate, read, click and type into page elements. RunAllAsync drives the
 * sequence: it waits for the form, clicks each "fill from profile" link, pauses, then types the
 * given address and e-mail only into fields that are still blank. Each step returns an
 * EfrsbActionResult (NotFound, AlreadyFilled, Fail, Timeout or Ok), and callers branch on that
 * result. All calls share the four static read-only locators.
 */
using System;
using System.Threading.Tasks;
using GARTARO.WebView2Adapter;

namespace Interop.Elrolor.Controller.MessageActions.Bases
{
    /// <summary>
    /// Заполнение контактных данных АУ.
    /// </summary>
    public static class FillManagerInfo
    {
        // Адрес для корреспонденции
        private static readonly EfrsbFieldLocator AddressInput = EfrsbFieldLocator.ByLabelOrSelectors(
            "Адрес для корреспонденции",
            "am-contacts search-text-input[formcontrolname=\"legalCaseAddress\"] input.searchtext-input-field",
            "search-text-input[formcontrolname=\"legalCaseAddress\"] input"
        );

        // Эл. почта
        private static readonly EfrsbFieldLocator EmailInput = EfrsbFieldLocator.ByLabelOrSelectors(
            "Эл. почта",
            "am-contacts search-text-input[formcontrolname=\"email\"] input.searchtext-input-field",
            "search-text-input[formcontrolname=\"email\"] input"
        );

        // «Заполнить из профиля» — ссылка под полем адреса
        private static readonly EfrsbFieldLocator FillFromProfileAddress = EfrsbFieldLocator.ByLabelAndTextOrSelectors(
            "Адрес для корреспонденции",
            "Заполнить из профиля",
            "am-contacts search-text-input[formcontrolname=\"legalCaseAddress\"] ~ div.underlined"
        );

        /// <summary>
        /// Follows the same pattern as the address link: the label text, the link text, and a CSS
        /// general-sibling selector (~) that picks a div.underlined after the e-mail input
        /// component.
        /// </summary>
        private static readonly EfrsbFieldLocator FillFromProfileEmail = EfrsbFieldLocator.ByLabelAndTextOrSelectors(
            "Эл. почта",
            "Заполнить из профиля",
            "am-contacts search-text-input[formcontrolname=\"email\"] ~ div.underlined"
        );

        /// <summary>
        /// Клик на ссылку «Заполнить из профиля» под полем адреса.
        /// </summary>
        public static async Task<EfrsbActionResult> ApplyProfileToAddressAsync(UCWebView2Container webView)
        {
            // Checking existence first means a missing link is reported as NotFound, while a link
            // that is present but cannot be clicked is reported as Fail.
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, FillFromProfileAddress))
                return EfrsbActionResult.NotFound("Ссылка «Заполнить из профиля» под адресом не найдена");

            if (!await EfrsbMessageCompositionHelper.ClickByLocatorAsync(webView, FillFromProfileAddress))
                return EfrsbActionResult.Fail("Не удалось нажать на ссылку «Заполнить из профиля» под адресом");

            return EfrsbActionResult.Ok("Данные профиля применены к адресу");
        }

        /// <summary>
        /// Mirrors ApplyProfileToAddressAsync for the e-mail link; only the locator and the message
        /// texts differ.
        /// </summary>
        public static async Task<EfrsbActionResult> ApplyProfileToEmailAsync(UCWebView2Container webView)
        {
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, FillFromProfileEmail))
                return EfrsbActionResult.NotFound("Ссылка «Заполнить из профиля» под e-mail не найдена");

            if (!await EfrsbMessageCompositionHelper.ClickByLocatorAsync(webView, FillFromProfileEmail))
                return EfrsbActionResult.Fail("Не удалось нажать на ссылку «Заполнить из профиля» под e-mail");

            return EfrsbActionResult.Ok("Данные профиля применены к e-mail");
        }

        public static async Task<EfrsbActionResult> FillAddressAsync(UCWebView2Container webView, string address)
        {
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, AddressInput))
                return EfrsbActionResult.NotFound("Поле «Адрес для корреспонденции» не найдено");

            // A value made only of whitespace counts as empty, so such a field is still typed
            // into.
            var existing = await EfrsbMessageCompositionHelper.ReadValueAsync(webView, AddressInput);
            // Any non-blank value, whether it came from the profile link or from the user, stops
            // the method here and is echoed in the AlreadyFilled message, so existing input is
            // never overwritten.
            if (!string.IsNullOrWhiteSpace(existing))
                return EfrsbActionResult.AlreadyFilled("Адрес уже заполнен: " + existing);

            if (!await EfrsbMessageCompositionHelper.TypeTextAsync(webView, AddressInput, address, true))
                return EfrsbActionResult.Fail("Не удалось ввести адрес");

            return EfrsbActionResult.Ok("Адрес введён: " + address);
        }

        /// <summary>
        /// Uses the same steps as FillAddressAsync, applied to the e-mail input.
        /// </summary>
        public static async Task<EfrsbActionResult> FillEmailAsync(UCWebView2Container webView, string email)
        {
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, EmailInput))
                return EfrsbActionResult.NotFound("Поле «Эл. почта» не найдено");

            var existing = await EfrsbMessageCompositionHelper.ReadValueAsync(webView, EmailInput);
            if (!string.IsNullOrWhiteSpace(existing))
                return EfrsbActionResult.AlreadyFilled("E-mail уже заполнен: " + existing);

            if (!await EfrsbMessageCompositionHelper.TypeTextAsync(webView, EmailInput, email, true))
                return EfrsbActionResult.Fail("Не удалось ввести e-mail");

            return EfrsbActionResult.Ok("E-mail введён: " + email);
        }

        /// <summary>
        /// Сначала по очереди нажимает «Заполнить из профиля» для адреса и e-mail,
        /// затем вводит адрес и e-mail вручную, если поля остались пустыми.
        /// </summary>
        public static async Task<EfrsbActionResult> RunAllAsync(UCWebView2Container webView, string address, string email)
        {
            // The whole sequence runs as a delegate handed to HandleFormClosedAsync, and that
            // call's result becomes this method's result.
            return await EfrsbMessageCompositionHelper.HandleFormClosedAsync(async () =>
            {
                // The form title and the address label are passed to the wait. If the wait returns
                // false, nothing is clicked or typed and Timeout is returned.
                if (!await EfrsbMessageCompositionHelper.WaitForFormLoadedAsync(webView, "Контактные данные АУ", "Адрес для корреспонденции"))
                    return EfrsbActionResult.Timeout("Форма «Контактные данные АУ» не загрузилась");

                // The profile-link outcomes are only written to the console, so a NotFound or Fail
                // here neither stops the run nor changes the final result.
                Console.WriteLine((await ApplyProfileToAddressAsync(webView)).ToLogString("Профиль→Адрес"));
                Console.WriteLine((await ApplyProfileToEmailAsync(webView)).ToLogString("Профиль→Почта"));
                // Gives the page one second after the profile clicks so that the values they fill
                // can appear before FillAddressAsync and FillEmailAsync read the fields.
                await Task.Delay(1000);

                // The address is filled before the e-mail, and both run even if the first fails,
                // so both outcomes are logged.
                var addressResult = await FillAddressAsync(webView, address);
                Console.WriteLine(addressResult.ToLogString("Адрес"));

                var emailResult = await FillEmailAsync(webView, email);
                Console.WriteLine(emailResult.ToLogString("Почта"));

                // If either fill result has Success false, one generic Fail replaces their
                // individual messages, which were already logged above.
                if (!addressResult.Success || !emailResult.Success)
                    return EfrsbActionResult.Fail("Не все поля удалось заполнить");

                return EfrsbActionResult.Ok("Контактные данные АУ заполнены");
            });
        }
    }
}
