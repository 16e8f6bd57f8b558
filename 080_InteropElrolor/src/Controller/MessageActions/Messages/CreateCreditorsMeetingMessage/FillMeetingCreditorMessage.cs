/*
 * Fills in the creditors' meeting message form on a page hosted in a WebView2 container, using the
 * values of a MeetingCreditorMessageModel. RunAllAsync checks the model, waits for the form, and
 * dispatches on KindAssembly to one filler per meeting form. Each filler first makes sure the
 * matching radio option is active and its block is rendered, then fills the fields one by one
 * through EfrsbMessageCompositionHelper, awaiting every script in sequence on the same page. Each
 * filler keeps a per-field status list and a failure count and turns them into one
 * EfrsbActionResult with details, which RunAllAsync prints to the console and returns.
 */
namespace Interop.Elrolor.Controller.MessageActions.Messages.CreateCreditorsMeetingMessage
{
    using GARTARO.WebView2Adapter;
    using Newtonsoft.Json;
    using System;
    using System.Collections.Generic;
    using System.Reflection;
    using System.Text.RegularExpressions;
    using System.Threading.Tasks;

    /// <summary>
    /// Keeps no state of its own: everything lives in the page and in the local lists of each call.
    /// </summary>
    public static class FillMeetingCreditorMessage
    {
        /// <summary>
        /// Заполняет все данные формы «Сообщение о собрании кредиторов».
        /// </summary>
        /// <remarks>
        /// <list type="number">
        ///   <item>
        ///     <description>Ждёт загрузки формы по заголовку (<see cref="EfrsbMessageCompositionHelper.WaitForFormLoadedAsync"/>).</description>
        ///   </item>
        ///   <item>
        ///     <description>Закрытие формы во время заполнения обрабатывает
        ///     <see cref="EfrsbMessageCompositionHelper.HandleFormClosedAsync"/>.</description>
        ///   </item>
        ///   <item>
        ///     <description>По <see cref="MeetingCreditorMessageModel.KindAssembly"/> вызывает соответствующий
        ///     <c>FillMeeting...FormAsync</c>.</description>
        ///   </item>
        ///   <item>
        ///     <description>Выводит в консоль детали и итог заполнения.</description>
        ///   </item>
        /// </list>
        /// </remarks>
        public static async Task<EfrsbActionResult> RunAllAsync(UCWebView2Container webView, MeetingCreditorMessageModel model)
        {
            // The whole sequence goes to HandleFormClosedAsync as one delegate, so the null check
            // and the wait for the form run inside it as well as the field filling.
            return await EfrsbMessageCompositionHelper.HandleFormClosedAsync(async () =>
            {
                // Checked before the page is touched, so a null model never causes any script to
                // run.
                if (model == null)
                    return EfrsbActionResult.InvalidInput("Модель сообщения не задана");

                // On a timeout no field is filled and a Timeout result is returned at once.
                if (!await EfrsbMessageCompositionHelper.WaitForFormLoadedAsync(webView, "Сообщение о собрании кредиторов"))
                    return EfrsbActionResult.Timeout("Форма «Сообщение о собрании кредиторов» не загрузилась");

                Console.WriteLine($"[Собрание] Начинаем заполнение, форма проведения: {model.KindAssembly}");

                // Details of the result are the per-field status lines that the chosen filler
                // collected.
                var result = await SelectAndFillFormAsync(webView, model);

                // When the filler returned no detail lines, only the summary line below is
                // printed.
                if (result.Details.Count > 0)
                {
                    Console.WriteLine("[Собрание] Детали:");
                    foreach (var detail in result.Details)
                        Console.WriteLine($"  - {detail}");
                }

                Console.WriteLine($"[Собрание] Итог: {result.Status.GetCode()} — {result.Message}");

                return result;
            });
        }

        private static async Task<EfrsbActionResult> SelectAndFillFormAsync(UCWebView2Container webView, MeetingCreditorMessageModel model)
        {
            // Each named enum value maps to one filler; the electronic absentee kind goes to a
            // method that only returns Skipped.
            switch (model.KindAssembly)
            {
                case MeetingFormKind.Absentee:
                    return await FillMeetingAbsenteeFormAsync(webView, model);

                case MeetingFormKind.AbsenteeElectronic:
                    return await FillMeetingAbsenteeElectronicFormAsync(webView, model);

                case MeetingFormKind.InPerson:
                    return await FillMeetingInPersonFormAsync(webView, model);

                // Reached for any KindAssembly value not named above, for example a number cast to
                // the enum that has no member.
                default:
                    return EfrsbActionResult.InvalidInput(
                        $"Неизвестная форма проведения: {model.KindAssembly}");
            }
        }

        /// <summary>
        /// Выбирает в группе переключателей «Форма проведения собрания» значение, соответствующее
        /// <paramref name="formKind"/>, и дожидается активации нужного пункта.
        /// </summary>
        private static async Task<EfrsbActionResult> SelectMeetingFormAsync(UCWebView2Container webView, MeetingFormKind formKind)
        {
            // The radio labels are matched by their visible text, so the enum value is turned into
            // the text from its MeetingForm attribute.
            string formName = GetFormNameFromEnum(formKind);
            // Serializing to JSON gives a quoted, escaped string literal that can be pasted
            // straight into the script, so quotes or backslashes in the label cannot break the
            // JavaScript.
            string escaped = JsonConvert.SerializeObject(formName);

            // In this interpolated verbatim string, doubled braces become single JavaScript braces
            // and doubled quotes become one quote. The script clicks the matching item only when
            // it lacks the active class, and returns true as soon as the label matches, whether or
            // not a click was needed; false means the group or the label was not found.
            string clickJs = $@"
                (function() {{
                    let group = document.querySelector('publishers-office-radio-group[formcontrolname=""meetingForm""]');
                    if (!group) return false;
                    let items = group.querySelectorAll('.radio-item');
                    for (let item of items) {{
                        let label = item.querySelector('.radio-label');
                        if (label && label.textContent.trim() === {escaped}) {{
                            if (!item.classList.contains('active')) item.click();
                            return true;
                        }}
                    }}
                    return false;
                }})()
            ";

            bool clicked = await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, clickJs);
            // A false from the script means no click happened, so there is nothing to wait for.
            if (!clicked)
                return EfrsbActionResult.NotFound($"Не найдена форма проведения «{formName}»");

            // A separate check is polled because the active class may be set after the click
            // returns; it looks only at items that already carry the class.
            string activeJs = $@"
                (function() {{
                    let group = document.querySelector('publishers-office-radio-group[formcontrolname=""meetingForm""]');
                    if (!group) return false;
                    let items = group.querySelectorAll('.radio-item');
                    for (let item of items) {{
                        if (!item.classList.contains('active')) continue;
                        let label = item.querySelector('.radio-label');
                        if (label && label.textContent.trim() === {escaped}) return true;
                    }}
                    return false;
                }})()
            ";

            // If the option never turns active within the limits passed to the helper, the result
            // is NotAppeared rather than NotFound, which keeps the two failures apart.
            bool ok = await EfrsbMessageCompositionHelper.WaitForConditionAsync(webView, activeJs, 5000, 500);
            return ok
                ? EfrsbActionResult.Ok($"Выбрана форма «{formName}»")
                : EfrsbActionResult.NotAppeared($"Форма «{formName}» не активировалась");
        }

        /// <summary>
        /// Гарантирует, что выбранная форма проведения действительно отрисована:
        /// при необходимости переключает радио на нужную форму и ждёт первый контрол
        /// её содержимого (<c>meetingSite</c>/<c>fuMailAddress</c>).
        /// </summary>
        private static async Task<EfrsbActionResult> EnsureMeetingFormRenderedAsync(UCWebView2Container webView, MeetingFormKind formKind)
        {
            string expected = GetFormNameFromEnum(formKind);

            // A plain verbatim string, not interpolated, so the braces stay single. It returns the
            // trimmed text of the active label, or an empty string when the group or an active
            // item is missing.
            string activeLabelJs = @"
                (function() {
                    let group = document.querySelector('publishers-office-radio-group[formcontrolname=""meetingForm""]');
                    if (!group) return '';
                    let active = group.querySelector('.radio-item.active .radio-label');
                    return active ? active.textContent.trim() : '';
                })()
            ";

            string current = await EfrsbMessageCompositionHelper.ExecuteStringAsync(webView, activeLabelJs);
            // An empty current value never equals a real label, so a missing group leads to a
            // select attempt, which then reports NotFound.
            bool needSelect = current != expected;
            Console.WriteLine($"[Собрание] Текущая форма: '{current}', требуется: '{expected}', нужно переключение: {needSelect}");

            // When the form is already active the click is skipped; either way the content check
            // below still runs.
            if (needSelect)
            {
                var selectResult = await SelectMeetingFormAsync(webView, formKind);
                if (!selectResult.Success)
                    return selectResult;
            }

            // An active radio is not enough, because the fillers need the block's own controls, so
            // a marker field is awaited as well.
            bool contentReady = await WaitForMeetingFormContentAsync(webView, formKind);
            return contentReady
                ? EfrsbActionResult.Ok($"Форма «{expected}» готова")
                : EfrsbActionResult.NotAppeared($"Содержимое формы «{expected}» не отрисовалось");
        }

        /// <summary>
        /// Ждёт появления контрола заполнения, характерного для блока нужной формы.
        /// </summary>
        private static async Task<bool> WaitForMeetingFormContentAsync(UCWebView2Container webView, MeetingFormKind formKind)
        {
            // Each form is recognised by a control that only its block contains: the meeting site
            // field for in-person, the mail address field for absentee.
            string selector;
            switch (formKind)
            {
                case MeetingFormKind.InPerson:
                    selector = "search-text-input[formcontrolname=\"meetingSite\"]";
                    break;
                case MeetingFormKind.Absentee:
                    selector = "search-text-input[formcontrolname=\"fuMailAddress\"]";
                    break;
                // The electronic absentee kind has no marker and gets false here; the only callers
                // pass InPerson or Absentee.
                default:
                    return false;
            }

            // The result says only whether the selector appeared within the limit; no text is
            // checked.
            return await EfrsbMessageCompositionHelper.WaitForSelectorAsync(webView, selector, 5000);
        }

        /// <summary>
        /// Возвращает понятное пользователю описание формы проведения из
        /// <see cref="MeetingFormAttribute.UiText"/>.
        /// </summary>
        private static string GetFormNameFromEnum(MeetingFormKind formKind)
        {
            // Falls back to the enum member name when the member has no MeetingForm attribute or
            // no field is found, so the result is never null.
            return GetMeetingFormAttribute(formKind)?.UiText
                ?? formKind.ToString();
        }

        private static MeetingFormAttribute GetMeetingFormAttribute(MeetingFormKind formKind)
        {
            // Enum members are public static fields, so the field is looked up by the member name;
            // a value with no member of its own matches no field.
            FieldInfo field = formKind.GetType().GetField(formKind.ToString());
            if (field == null)
                return null;

            return field.GetCustomAttribute<MeetingFormAttribute>();
        }

        /// <summary>
        /// Заполняет форму проведения «Очное».
        /// Поля: часовой пояс, дата/время собрания, место проведения, регистрация, ознакомление, повестка.
        /// </summary>
        private static async Task<EfrsbActionResult> FillMeetingInPersonFormAsync(
            UCWebView2Container webView, MeetingCreditorMessageModel model)
        {
            // Despite its name, this list holds one line per field for successes and failures
            // alike; issues counts only the failures.
            var errors = new List<string>();
            int issues = 0;

            // Must come first: the fields below sit inside the in-person block and are not on the
            // page until that block is shown.
            var formReady = await EnsureMeetingFormRenderedAsync(webView, MeetingFormKind.InPerson);
            Console.WriteLine($"[Собрание] Форма проведения: {formReady.Status.GetCode()} — {formReady.Message}");
            // A form that is not ready ends the fill with that result, and no field is attempted.
            if (!formReady.Success) return formReady;

            // An empty or blank RegionTimeZone counts as success, so the line below then prints
            // that empty value after the colon.
            var timeZone = await FillMeetingTimeZoneAsync(webView, model.RegionTimeZone);
            errors.Add($"часовой пояс: {(timeZone ? model.RegionTimeZone : "не установлен")}");
            if (!timeZone) issues++;

            // A missing meeting date and time is recorded as skipped and is not counted as an
            // issue; both fields are filled from the one value, as day.month.four-digit year and
            // as 24-hour hours:minutes.
            if (model.MeetingDateTime.HasValue)
            {
                var sd = await FillMeetingDateAsync(webView, "Дата начала собрания",
                    "date-picker[formcontrolname=\"meetingDate\"] input",
                    model.MeetingDateTime.Value.ToString("dd.MM.yyyy"));
                errors.Add(sd
                    ? $"дата собрания: {model.MeetingDateTime.Value:dd.MM.yyyy}"
                    : "дата собрания: не заполнена");
                if (!sd) issues++;

                var st = await FillMeetingTimeAsync(webView, "Время начала собрания",
                    "time-picker[formcontrolname=\"meetingTime\"] input",
                    model.MeetingDateTime.Value.ToString("HH:mm"));
                errors.Add(st
                    ? $"время собрания: {model.MeetingDateTime.Value:HH:mm}"
                    : "время собрания: не заполнено");
                if (!st) issues++;
            }
            else
            {
                errors.Add("дата/время собрания: пропущены (null)");
            }

            // Empty or blank text counts as success without touching the field, so the detail line
            // says filled even when nothing was typed.
            var place = await FillMeetingStringAsync(webView, "Место проведения",
                "search-text-input[formcontrolname=\"meetingSite\"] textarea", model.MeetingPlace);
            errors.Add(place ? "место проведения: заполнено" : "место проведения: не заполнено");
            if (!place) issues++;

            // The registration block adds at most one issue however many of its five fields fail;
            // its own message lists them.
            var reg = await FillMeetingRegistrationAsync(webView, model);
            errors.Add(reg.Success ? "регистрация: OK" : "регистрация: " + reg.Message);
            if (!reg.Success) issues++;

            // The same rule holds for review: one issue here whether the date, the place or both
            // failed.
            var rev = await FillMeetingReviewAsync(webView, model);
            errors.Add(rev.Success ? "ознакомление: OK" : "ознакомление: " + rev.Message);
            if (!rev.Success) issues++;

            var notice = await FillMeetingStringAsync(webView, "Повестка",
                "search-text-input[formcontrolname=\"notice\"] textarea", model.MeetingAgenda);
            errors.Add(notice ? "повестка: заполнена" : "повестка: не заполнена");
            if (!notice) issues++;

            // Example: if the place and the agenda fail and all else succeeds, issues is 2 and the
            // message carries that count, while Details still lists all seven lines, successes
            // included.
            if (issues > 0)
                return EfrsbActionResult.Fail($"Не заполнено полей: {issues}").WithDetails(errors);
            return EfrsbActionResult.Ok("Заполнено").WithDetails(errors);
        }

        /// <summary>Заполняет регистрационные поля формы «Очное» (даты/время + место).</summary>
        private static async Task<EfrsbActionResult> FillMeetingRegistrationAsync(
            UCWebView2Container webView, MeetingCreditorMessageModel model)
        {
            // Holds all five status lines; on failure the message is built from all of them, OK
            // lines included.
            var failures = new List<string>();
            int issues = 0;

            // Unlike the meeting and review dates, registration begin and end are formatted with
            // no HasValue check, so their date and time are always typed.
            var beginDate = await FillMeetingDateAsync(webView, "Дата начала регистрации",
                "date-picker[formcontrolname=\"registrationDateBegin\"] input",
                model.RegistrationBegin.ToString("dd.MM.yyyy"));
            failures.Add(beginDate ? "дата начала: OK" : "дата начала: FAIL");
            if (!beginDate) issues++;

            var beginTime = await FillMeetingTimeAsync(webView, "Время начала регистрации",
                "time-picker[formcontrolname=\"registrationTimeBegin\"] input",
                model.RegistrationBegin.ToString("HH:mm"));
            failures.Add(beginTime ? "время начала: OK" : "время начала: FAIL");
            if (!beginTime) issues++;

            var endDate = await FillMeetingDateAsync(webView, "Дата окончания регистрации",
                "date-picker[formcontrolname=\"registrationDateEnd\"] input",
                model.RegistrationEnd.ToString("dd.MM.yyyy"));
            failures.Add(endDate ? "дата окончания: OK" : "дата окончания: FAIL");
            if (!endDate) issues++;

            var endTime = await FillMeetingTimeAsync(webView, "Время окончания регистрации",
                "time-picker[formcontrolname=\"registrationTimeEnd\"] input",
                model.RegistrationEnd.ToString("HH:mm"));
            failures.Add(endTime ? "время окончания: OK" : "время окончания: FAIL");
            if (!endTime) issues++;

            var place = await FillMeetingStringAsync(webView, "Место регистрации",
                "search-text-input[formcontrolname=\"registrationSite\"] textarea", model.RegistrationPlace);
            failures.Add(place ? "место: OK" : "место: FAIL");
            if (!place) issues++;

            // Example: if only the end time fails, the message is the five lines joined with
            // commas: "дата начала: OK, время начала: OK, дата окончания: OK, время окончания:
            // FAIL, место: OK".
            return issues == 0
                ? EfrsbActionResult.Ok("OK").WithDetails(failures)
                : EfrsbActionResult.Fail(string.Join(", ", failures)).WithDetails(failures);
        }

        /// <summary>Заполняет поля ознакомления формы «Очное» (дата + место).</summary>
        private static async Task<EfrsbActionResult> FillMeetingReviewAsync(
            UCWebView2Container webView, MeetingCreditorMessageModel model)
        {
            var failures = new List<string>();
            int issues = 0;

            // A null review date is noted and skipped without counting as an issue; only the place
            // can then make this block fail.
            if (model.ExaminationDate.HasValue)
            {
                var filled = await FillMeetingDateAsync(webView, "Дата ознакомления",
                    "date-picker[formcontrolname=\"examinationDate\"] input",
                    model.ExaminationDate.Value.ToString("dd.MM.yyyy"));
                failures.Add(filled
                    ? $"дата: {model.ExaminationDate.Value:dd.MM.yyyy}"
                    : "дата: FAIL");
                if (!filled) issues++;
            }
            else
            {
                failures.Add("дата: пропущена (null)");
            }

            var place = await FillMeetingStringAsync(webView, "Место и порядок ознакомления",
                "search-text-input[formcontrolname=\"examinationSite\"] textarea", model.ExaminationPlace);
            failures.Add(place ? "место: OK" : "место: FAIL");
            if (!place) issues++;

            return issues == 0
                ? EfrsbActionResult.Ok("OK").WithDetails(failures)
                : EfrsbActionResult.Fail(string.Join(", ", failures)).WithDetails(failures);
        }

        /// <summary>
        /// Заполняет форму проведения «Заочное».
        /// Поля: часовой пояс, дата/время собрания (окончания приема бюллетеней), ознакомление,
        /// почтовый адрес для бюллетеней, повестка.
        /// </summary>
        private static async Task<EfrsbActionResult> FillMeetingAbsenteeFormAsync(
            UCWebView2Container webView, MeetingCreditorMessageModel model)
        {
            // Same collection rules as the in-person filler, but with different fields and no
            // registration block.
            var errors = new List<string>();
            int issues = 0;

            // Waits for the absentee block, recognised by its mail address field, before any value
            // is typed.
            var formReady = await EnsureMeetingFormRenderedAsync(webView, MeetingFormKind.Absentee);
            Console.WriteLine($"[Собрание] Форма проведения: {formReady.Status.GetCode()} — {formReady.Message}");
            if (!formReady.Success) return formReady;

            var timeZone = await FillMeetingTimeZoneAsync(webView, model.RegionTimeZone);
            errors.Add($"часовой пояс: {(timeZone ? model.RegionTimeZone : "не установлен")}");
            if (!timeZone) issues++;

            if (model.MeetingDateTime.HasValue)
            {
                var sd = await FillMeetingDateAsync(webView, "Дата начала собрания / Дата окончания приема бюллетеней",
                    "date-picker[formcontrolname=\"meetingDate\"] input",
                    model.MeetingDateTime.Value.ToString("dd.MM.yyyy"));
                errors.Add(sd
                    ? $"дата собрания: {model.MeetingDateTime.Value:dd.MM.yyyy}"
                    : "дата собрания: не заполнена");
                if (!sd) issues++;

                var st = await FillMeetingTimeAsync(webView, "Время начала собрания",
                    "time-picker[formcontrolname=\"meetingTime\"] input",
                    model.MeetingDateTime.Value.ToString("HH:mm"));
                errors.Add(st
                    ? $"время собрания: {model.MeetingDateTime.Value:HH:mm}"
                    : "время собрания: не заполнено");
                if (!st) issues++;
            }
            else
            {
                errors.Add("дата/время собрания: пропущены (null)");
            }

            // Review date and place are filled inline here rather than through
            // FillMeetingReviewAsync, so each counts as its own issue.
            if (model.ExaminationDate.HasValue)
            {
                var ed = await FillMeetingDateAsync(webView, "Дата ознакомления",
                    "date-picker[formcontrolname=\"examinationDate\"] input",
                    model.ExaminationDate.Value.ToString("dd.MM.yyyy"));
                errors.Add(ed
                    ? $"дата ознакомления: {model.ExaminationDate.Value:dd.MM.yyyy}"
                    : "дата ознакомления: не заполнена");
                if (!ed) issues++;
            }
            else
            {
                errors.Add("дата ознакомления: пропущена (null)");
            }

            var place = await FillMeetingStringAsync(webView, "Место и порядок ознакомления",
                "search-text-input[formcontrolname=\"examinationSite\"] textarea", model.ExaminationPlace);
            errors.Add(place ? "место ознакомления: заполнено" : "место ознакомления: не заполнено");
            if (!place) issues++;

            // The mail address field receives MeetingPlace.
            var addr = await FillMeetingStringAsync(webView, "Почтовый адрес финансового управляющего для направления заполненных бюллетеней",
                "search-text-input[formcontrolname=\"fuMailAddress\"] textarea", model.MeetingPlace);
            errors.Add(addr ? "адрес для бюллетеней: заполнено" : "адрес для бюллетеней: не заполнено");
            if (!addr) issues++;

            var notice = await FillMeetingStringAsync(webView, "Повестка",
                "search-text-input[formcontrolname=\"notice\"] textarea", model.MeetingAgenda);
            errors.Add(notice ? "повестка: заполнена" : "повестка: не заполнена");
            if (!notice) issues++;

            // Up to seven lines appear in Details here: time zone, date, time, review date, review
            // place, address and agenda; a null meeting date replaces the date and time lines with
            // one.
            if (issues > 0)
                return EfrsbActionResult.Fail($"Не заполнено полей: {issues}").WithDetails(errors);
            return EfrsbActionResult.Ok("Заполнено").WithDetails(errors);
        }

        /// <summary>
        /// Форма проведения «Заочное электронное» пока не заполняется — возвращается пропуск.
        /// </summary>
        private static Task<EfrsbActionResult> FillMeetingAbsenteeElectronicFormAsync(
            UCWebView2Container webView, MeetingCreditorMessageModel model)
        {
            // Returns an already finished task, so the page is not touched for this kind.
            return Task.FromResult(EfrsbActionResult.Skipped("Заполнение заочной электронной формы пока не реализовано"));
        }

        /// <summary>
        /// Заполняет поле даты через <see cref="EfrsbMessageCompositionHelper.TypeTextAsync"/>
        /// и закрывает календарь нажатием Escape.
        /// Если <paramref name="value"/> пустой — возвращается <c>true</c>.
        /// </summary>
        private static async Task<bool> FillMeetingDateAsync(
            UCWebView2Container webView, string label, string selector, string value)
        {
            // Empty input is treated as an optional field and reported as success without looking
            // for the field.
            if (string.IsNullOrWhiteSpace(value)) return true;

            // The locator gets both the visible label and a CSS selector for the helper to find
            // the input by.
            var locator = EfrsbFieldLocator.ByLabelOrSelectors(label, selector);
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, locator))
                return false;

            bool filled = await EfrsbMessageCompositionHelper.TypeTextAsync(webView, locator, value, clearFirst: true);
            // Escape is pressed even when typing failed, so an open calendar popup does not stay
            // over later fields; only the typing result decides the return value.
            await EfrsbMessageCompositionHelper.PressEscapeAsync(webView);
            return filled;
        }

        /// <summary>
        /// Заполняет поле времени через <see cref="EfrsbMessageCompositionHelper.TypeTextAsync"/>.
        /// Если <paramref name="value"/> пустой — возвращается <c>true</c>.
        /// </summary>
        private static async Task<bool> FillMeetingTimeAsync(
            UCWebView2Container webView, string label, string selector, string value)
        {
            // Unlike the date filler, no Escape is pressed afterwards.
            if (string.IsNullOrWhiteSpace(value)) return true;

            var locator = EfrsbFieldLocator.ByLabelOrSelectors(label, selector);
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, locator))
                return false;

            return await EfrsbMessageCompositionHelper.TypeTextAsync(webView, locator, value, clearFirst: true);
        }

        /// <summary>
        /// Заполняет текстовое поле формы через <see cref="EfrsbMessageCompositionHelper.TypeTextAsync"/>.
        /// Если <paramref name="text"/> пустой — возвращается <c>true</c>
        /// (поле считается необязательным); если поле не найдено — <c>false</c>.
        /// </summary>
        private static async Task<bool> FillMeetingStringAsync(
            UCWebView2Container webView, string label, string selector, string text)
        {
            // Returns false only when the field cannot be found or typing fails; clearFirst makes
            // the new text replace any earlier text.
            if (string.IsNullOrWhiteSpace(text)) return true;

            var locator = EfrsbFieldLocator.ByLabelOrSelectors(label, selector);
            if (!await EfrsbMessageCompositionHelper.FieldExistsAsync(webView, locator))
                return false;

            return await EfrsbMessageCompositionHelper.TypeTextAsync(webView, locator, text, clearFirst: true);
        }

        /// <summary>
        /// Used only for the time zone value before it is embedded in the scripts.
        /// </summary>
        private static string NormalizeSpaces(string value)
        {
            if (string.IsNullOrEmpty(value))
                return string.Empty;

            // Removes whitespace around plus and minus signs, turns each double space into one,
            // and trims. Example: "GMT + 03:00" becomes "GMT+03:00"; four spaces in a row become
            // two, which the script's own normalize later collapses to one.
            return Regex.Replace(value, "\\s*([+\\-])\\s*", "$1").Replace("  ", " ").Trim();
        }

        /// <summary>
        /// Выбирает на сайте часовой пояс, соответствующий <paramref name="timeZone"/>.
        /// Пустое значение считается необязательным — возвращается <c>true</c>.
        /// </summary>
        private static async Task<bool> FillMeetingTimeZoneAsync(UCWebView2Container webView, string timeZone)
        {
            // An empty value is treated as optional, and nothing on the page is touched.
            if (string.IsNullOrWhiteSpace(timeZone))
                return true;

            // Normalized and JSON-quoted once here, then embedded in both scripts below, so the
            // selection and the final check compare against the same text.
            string targetJs = JsonConvert.SerializeObject(NormalizeSpaces(timeZone));

            // Sends mousedown, mouseup and click at the centre of the select container, reaching
            // handlers bound to any of the three; a plain element click would send only the last.
            // Returns false when the wrapper or the container is missing.
            string openJs = @"
                (function() {
                    let wrap = document.querySelector('publishers-office-time-zone-select[formcontrolname=""mskTimeZoneOffset""]');
                    if (!wrap) return false;
                    let container = wrap.querySelector('.ng-select-container');
                    if (!container) return false;

                    let r = container.getBoundingClientRect();
                    let opts = { bubbles: true, cancelable: true, view: window,
                                clientX: r.left + r.width / 2, clientY: r.top + r.height / 2, buttons: 1 };

                    container.dispatchEvent(new MouseEvent('mousedown', opts));
                    container.dispatchEvent(new MouseEvent('mouseup', opts));
                    container.dispatchEvent(new MouseEvent('click', opts));
                    return true;
                })()
            ";
            if (!await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, openJs))
                return false;

            // Looks for any option anywhere in the document, not only under the time zone wrapper.
            string optionsOpenJs = @"
                (function() {
                    return document.querySelectorAll('.ng-option').length > 0;
                })()
            ";
            // If no option list shows up within the limits, the fill fails without trying to
            // select.
            if (!await EfrsbMessageCompositionHelper.WaitForConditionAsync(webView, optionsOpenJs, 5000, 500))
                return false;

            // Both sides are normalized the same way, collapsing every whitespace run and removing
            // spaces around signs, so option text with line breaks or extra spaces still matches.
            // Only an exact match is clicked, and the first one wins.
            string selectJs = $@"
                (function() {{
                    function normalize(s) {{
                        return s.replace(/\s*([+\-])\s*/g, '$1').replace(/\s+/g, ' ').trim();
                    }}
                    let target = normalize({targetJs});
                    let options = document.querySelectorAll('.ng-option');
                    for (let opt of options) {{
                        let text = normalize(opt.textContent);
                        if (text === target) {{
                            opt.click();
                            return true;
                        }}
                    }}
                    return false;
                }})()
            ";
            // False here means that no option text matched the target.
            if (!await EfrsbMessageCompositionHelper.ExecuteBoolAsync(webView, selectJs))
                return false;

            // The click alone is not trusted: the shown value of the select is polled until it
            // equals the target, and that is the method's final result.
            string chosenJs = $@"
                (function() {{
                    function normalize(s) {{
                        return s.replace(/\s*([+\-])\s*/g, '$1').replace(/\s+/g, ' ').trim();
                    }}
                    let wrap = document.querySelector('publishers-office-time-zone-select[formcontrolname=""mskTimeZoneOffset""]');
                    if (!wrap) return false;
                    let value = wrap.querySelector('.ng-value');
                    if (!value) return false;
                    return normalize(value.textContent) === normalize({targetJs});
                }})()
            ";
            return await EfrsbMessageCompositionHelper.WaitForConditionAsync(webView, chosenJs, 5000, 500);
        }
    }
}
