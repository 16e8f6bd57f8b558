/*
 * Drives a page hosted in a WebView2 control to add entries to a form array and fill each one from
 * a ReportSummary. FillOfficeRecords walks the records and calls FillOfficeRecord for each one.
 * That method counts the array's elements, clicks an add control, waits for the count to grow by
 * one and fills the new element, using the old count as its index. FillEntryFields writes a date,
 * a contractor, an amount and a label, logging every step and counting failures. The contractor
 * step opens a picker dialog, picks a tab from the contractor's kind, and fills it either by
 * search or by typing name parts.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;

using App.Lists;
using App.Resources;

namespace App.Efrsb.CreditorReport
{
    /// <summary>
    /// Заполнение формы публикации требований кредиторов в браузере
    /// </summary>
    public static class OfficeFormAutomation
    {
        private const string DemandsDividerSelector = "[formarrayname=\"demands\"] > .bottom-divider";
        private const string AddButtonSelector = ".btn.add-btn.btn-black";
        private const string CompanyPickerTag = "publishers-office-company-picker";
        private const string EntrepreneurPickerTag = "publishers-office-ie-picker";

        /// <summary>
        /// Добавляет новое требование и заполняет его поля
        /// </summary>
        public static async Task<Notification> FillOfficeRecord(UCWebView2Container webview, ReportSummary record)
        {
            // A null record is reported as a debug-level notification before any page interaction,
            // so the form array is left untouched.
            if (record == null)
            {
                return Notification.CreateDebug(StringTable.dpy());
            }
            // Шаг 1: Получить текущий размер массива
            var arrayResult = await WebViewScripts.CountMatches(webview, StringTable.bDd());
            // Without a count, the index of the new element can't be derived, so the method stops
            // with a critical notification.
            if (!arrayResult.HasValue)
            {
                return Notification.CreateCritical(StringTable.dpZ());
            }
            // The old size is also the zero-based index of the element the add click creates: with
            // 3 existing entries, the new one sits at index 3 and the wait below expects 4.
            int oldArraySize = arrayResult.Value;
            // Шаг 2: Кликнуть "Добавить"
            if (!await WebViewScripts.SelectOption(webview, StringTable.dpz(), StringTable.kg(), false))
            {
                return Notification.CreateSuccess(StringTable.dQA());
            }
            // Шаг 3: Дождаться появления нового элемента массива
            if (!await WaitForNewEntry(webview, oldArraySize + 1))
            {
                return Notification.CreateAlert(StringTable.dQa());
            }
            // Fields are filled only after the new element exists. Filling earlier would target an
            // index the page hasn't rendered yet.
            var result = await FillEntryFields(webview, oldArraySize, record);
            return result;
        }

        /// <summary>
        /// Последовательно добавляет и заполняет все требования
        /// </summary>
        public static async Task<Notification> FillOfficeRecords(UCWebView2Container webview, List<ReportSummary> records)
        {
            // InvokeOrFail wraps the whole batch, and the notification returned by the lambda
            // becomes the method's result.
            return await WebViewScripts.InvokeOrFail(async () =>
            {
                // A null or empty list ends the batch with a debug notification, before any page
                // wait.
                if (records == null || records.Count == 0)
                {
                    return Notification.CreateDebug(StringTable.GetString23527());
                }
                // The page must show the marker before any record is added; otherwise no record is
                // attempted.
                if (!await WebViewScripts.WaitForMarkers(webview, new string[] { StringTable.GetString23528() }))
                {
                    return Notification.CreateNotice(StringTable.GetString23529());
                }

                Console.WriteLine(string.Format(StringTable.GetString23530(), records.Count));

                var successCount = 0;
                var resultMessages = new List<string>();
                // Records are processed strictly one after another, because each FillOfficeRecord
                // reads the array size that the previous iteration changed.
                for (int index = 0; index < records.Count; index++)
                {
                    var result = await FillOfficeRecord(webview, records[index]);

                    // A record counts as succeeded only when its notification reports IsHidden().
                    // Every other outcome still produces a status line but lowers the final count.
                    if (result.IsHidden()) successCount++;

                    // The status line holds the one-based position, the notification's kind label
                    // and its text. When tags exist, they are joined and appended between two
                    // fixed strings.
                    var statusMessage = string.Format(StringTable.GetString23531(), index + 1, NotificationLabels.GetLabel(result.GetKind()), result.GetText());
                    if (result.GetTags().Count > 0)
                    {
                        statusMessage = statusMessage + StringTable.VK() + string.Join(StringTable.LocalText487(), (IEnumerable<string>)result.GetTags()) + StringTable.aB();
                    }
                    resultMessages.Add(statusMessage);

                    Console.WriteLine(StringTable.GetString23532() + statusMessage);
                }

                Console.WriteLine(string.Format(StringTable.GetString23533(), records.Count));
                // Any shortfall makes the batch result critical, for example 4 of 5 succeeded. The
                // per-record lines are attached as tags in both outcomes.
                if (successCount != records.Count)
                {
                    return Notification.CreateCritical(string.Format(StringTable.GetString23534(), successCount, records.Count)).WithTags(resultMessages);
                }
                return Notification.CreateInfo(string.Format(StringTable.GetString23535(), successCount, records.Count)).WithTags(resultMessages);
            });
        }

        /// <summary>
        /// Polls a script built from the JSON-quoted array name and the expected count every 500 ms
        /// for up to 5000 ms. It yields false if the condition never holds in that time.
        /// </summary>
        private static Task<bool> WaitForNewEntry(UCWebView2Container webview, int expectedSize)
        {
            string arrayName = JsonConvert.SerializeObject(StringTable.bDd());
            string script = string.Format(StringTable.bDE(), arrayName, expectedSize);
            return WebViewScripts.WaitForCondition(webview, script, 5000, 500);
        }

        /// <summary>
        /// Fills four parts of the element at arrayIndex independently: a failed step adds a log
        /// line and increments errorCount but does not stop later steps. The result is critical
        /// with the error count if any step failed, otherwise info, and the log is attached as tags
        /// either way.
        /// </summary>
        private static async Task<Notification> FillEntryFields(UCWebView2Container webview, int arrayIndex, ReportSummary record)
        {
            var log = new List<string>();
            int errorCount = 0;

            // A missing ValidFrom is logged but not counted as an error, so the date field stays
            // untouched.
            if (record.ValidFrom.HasValue)
            {
                // Each field is located by the array name, the element index and a field-specific
                // key. The target must appear before text is written into it.
                ReportBuilder dateTarget = ReportBuilder.CreateWithFooterAndPageSize(StringTable.bDd(), arrayIndex, StringTable.dQB(), new string[] { StringTable.dQb() });
                if (await WebViewScripts.WaitForTarget(webview, dateTarget))
                {
                    string dateText = record.ValidFrom.Value.ToString(StringTable.ci());
                    if (await WebViewScripts.ClickTarget(webview, dateTarget, dateText, true))
                    {
                        log.Add(StringTable.dQC() + dateText);
                    }
                    else
                    {
                        log.Add(StringTable.dQc());
                        errorCount++;
                    }
                }
                else
                {
                    log.Add(StringTable.dQD());
                    errorCount++;
                }
            }
            else
            {
                log.Add(StringTable.dQd());
            }

            // GetCategory supplies the contractor. A null contractor makes SubmitContractor return
            // false, which counts as one error.
            if (await SubmitContractor(webview, arrayIndex, record.GetCategory()))
            {
                log.Add(StringTable.dQE());
            }
            else
            {
                log.Add(StringTable.dQe());
                errorCount++;
            }

            ReportBuilder amountTarget = ReportBuilder.CreateWithFooterAndPageSize(StringTable.bDd(), arrayIndex, StringTable.dQF(), new string[] { StringTable.dQf() });
            if (await WebViewScripts.WaitForTarget(webview, amountTarget))
            {
                // The amount is formatted with the invariant culture and then one substring is
                // replaced by another, so the text doesn't depend on the machine's regional
                // settings.
                string amountText = record.Amount.ToString(StringTable.bLq(), CultureInfo.InvariantCulture).Replace(StringTable.BJ(), StringTable.Pf());
                if (await WebViewScripts.ClickTarget(webview, amountTarget, amountText, true))
                {
                    log.Add(StringTable.dQG() + amountText);
                }
                else
                {
                    log.Add(StringTable.dQg());
                    errorCount++;
                }
            }
            else
            {
                log.Add(StringTable.dQH());
                errorCount++;
            }

            // A null, empty or whitespace label falls back to a fixed string, so the label field
            // always gets a value when its target is found.
            string label = string.IsNullOrWhiteSpace(record.GetLabel()) ? StringTable.CW() : record.GetLabel();
            ReportBuilder labelTarget = ReportBuilder.CreateWithFooterAndPageSize(StringTable.bDd(), arrayIndex, StringTable.BPp(), new string[] { StringTable.dQh() });
            if (!await WebViewScripts.WaitForTarget(webview, labelTarget))
            {
                log.Add(StringTable.dQI());
                errorCount++;
            }
            else if (!await WebViewScripts.ClickTarget(webview, labelTarget, label, true))
            {
                log.Add(StringTable.dQi());
                errorCount++;
            }
            else
            {
                log.Add(StringTable.dQJ());
            }

            if (errorCount > 0)
            {
                return Notification.CreateCritical(string.Format(StringTable.dQj(), errorCount)).WithTags(log);
            }
            return Notification.CreateInfo(StringTable.dQK()).WithTags(log);
        }

        /// <summary>
        /// Maps a contractor to a picker mode: a non-physical one gets Default, a physical one with
        /// non-empty DialogHelper gets Alternate, and a physical one without it gets Extra.
        /// </summary>
        private static ChoiceOption GetChoiceOption(Contractor contractor)
        {
            if (!contractor.IsPhysical)
            {
                return ChoiceOption.Default;
            }
            if (!string.IsNullOrEmpty(contractor.DialogHelper))
            {
                return ChoiceOption.Alternate;
            }
            return ChoiceOption.Extra;
        }

        /// <summary>
        /// Each mode has its own tab name. Any value other than Default or Alternate, including
        /// Extra, falls to the last branch.
        /// </summary>
        private static string GetPickerName(ChoiceOption option)
        {
            switch (option)
            {
                case ChoiceOption.Default:
                    return StringTable.BiL();
                case ChoiceOption.Alternate:
                    return StringTable.bDe();
                default:
                    return StringTable.aie();
            }
        }

        /// <summary>
        /// Alternate and Default both use search-based filling with different picker parameters.
        /// Every other mode types the person's name parts instead.
        /// </summary>
        private static async Task<bool> FillContractor(UCWebView2Container webview, ChoiceOption option, Contractor contractor)
        {
            switch (option)
            {
                case ChoiceOption.Alternate:
                    return await FillCompanyContact(webview, contractor);
                case ChoiceOption.Default:
                    return await FillCompany(webview, contractor);
                default:
                    return await FillContactName(webview, contractor);
            }
        }

        /// <summary>
        /// Opens the picker for the element at arrayIndex, selects the tab, fills it, then waits
        /// for the element to reflect the choice. The dialog is closed explicitly only when tab
        /// selection or filling fails; earlier failures return before the dialog is confirmed open.
        /// </summary>
        private static async Task<bool> SubmitContractor(UCWebView2Container webview, int arrayIndex, Contractor contractor)
        {
            if (contractor == null)
            {
                Console.WriteLine(StringTable.dQk());
                return false;
            }

            Console.WriteLine(string.Format(StringTable.dQL(), contractor.IsPhysical, contractor.Inn, contractor.DialogHelper));
            ChoiceOption option = GetChoiceOption(contractor);
            string pickerName = GetPickerName(option);
            Console.WriteLine(string.Format(StringTable.dQl(), option, pickerName));

            // The picker target has a null field key and is identified only by its column entry.
            ReportBuilder pickerTarget = ReportBuilder.CreateWithFooterAndPageSize(StringTable.bDd(), arrayIndex, (string)null, new string[] { StringTable.dQM() });
            // The picker control must become enabled before waiting for the dialog.
            if (!await WebViewScripts.WaitForTargetEnabled(webview, pickerTarget))
            {
                Console.WriteLine(StringTable.dQm());
                return false;
            }

            if (!await WaitForPickerDialog(webview))
            {
                Console.WriteLine(StringTable.dQN());
                return false;
            }
            Console.WriteLine(StringTable.dQn());

            // The tab must match the mode chosen above, because FillContractor assumes that tab's
            // layout.
            if (!await SelectPickerTab(webview, pickerName))
            {
                Console.WriteLine(StringTable.dQO() + pickerName + StringTable.rY());
                await ClosePickerDialog(webview);
                return false;
            }
            Console.WriteLine(StringTable.dQo());

            if (!await FillContractor(webview, option, contractor))
            {
                Console.WriteLine(StringTable.dQP());
                await ClosePickerDialog(webview);
                return false;
            }
            Console.WriteLine(StringTable.dQp());

            // The final check script takes the array name and the index twice. It counts as filled
            // only if the condition becomes true within 5000 ms.
            string arrayName = JsonConvert.SerializeObject(StringTable.bDd());
            string script = string.Format(StringTable.dQQ(), arrayName, arrayIndex, arrayIndex);
            bool filled = await WebViewScripts.WaitForCondition(webview, script, 5000, 500);
            Console.WriteLine(string.Format(StringTable.dQq(), filled));
            return filled;
        }

        private static Task<bool> WaitForPickerDialog(UCWebView2Container webview)
        {
            string script = StringTable.bDF();
            return WebViewScripts.WaitForCondition(webview, script, 5000, 500);
        }

        /// <summary>
        /// Works in two steps. The click script must evaluate true, then a second script with the
        /// same term is polled until the tab is active. The term is JSON-serialised, so quotes
        /// inside it can't break the script text.
        /// </summary>
        private static async Task<bool> SelectPickerTab(UCWebView2Container webview, string term)
        {
            string termJson = JsonConvert.SerializeObject(term);
            string clickScript = StringTable.dQR() + termJson + StringTable.dQr();
            if (!await WebViewScripts.EvaluateIsTrue(webview, clickScript))
            {
                return false;
            }
            string waitScript = StringTable.dQS() + termJson + StringTable.dQs();
            return await WebViewScripts.WaitForCondition(webview, waitScript, 5000, 500);
        }

        private static Task<bool> FillCompany(UCWebView2Container webview, Contractor contractor)
        {
            return FillPickerBySearch(webview, contractor, StringTable.dQT(), StringTable.dQt(), StringTable.dQv(), StringTable.dQw());
        }

        private static Task<bool> FillCompanyContact(UCWebView2Container webview, Contractor contractor)
        {
            return FillPickerBySearch(webview, contractor, StringTable.dQY(), StringTable.dQy(), StringTable.dQZ(), StringTable.dQz());
        }

        /// <summary>
        /// The order matters: a switch is set unchecked, the picker is prepared, the search text is
        /// typed through a DevTools call, a search is triggered, results are awaited, a check
        /// script can abort, and finally a row is selected by INN and DialogHelper. Any false step
        /// returns false at once.
        /// </summary>
        private static async Task<bool> FillPickerBySearch(UCWebView2Container webview, Contractor contractor, string pickerName, string switchColumn, string waitSuffix, string selectSuffix)
        {
            string pickerJson = JsonConvert.SerializeObject(pickerName);
            ReportBuilder switchTarget = ReportBuilder.CreateWithColumns(new string[] { switchColumn });
            if (!await WebViewScripts.SetCheckedState(webview, switchTarget, false))
            {
                return false;
            }

            if (!await WebViewScripts.EvaluateIsTrue(webview, StringTable.dQU() + pickerJson + StringTable.dQu()))
            {
                return false;
            }

            // DialogHelper takes priority over Inn as the search text. If both are null or empty,
            // nothing is typed and the fill fails.
            string searchText = string.IsNullOrEmpty(contractor.DialogHelper) ? contractor.Inn : contractor.DialogHelper;
            if (string.IsNullOrEmpty(searchText))
            {
                return false;
            }
            await WebViewScripts.CallDevToolsMethod(webview, StringTable.dpP(), new Wrapper<string>(searchText));

            if (!await WebViewScripts.EvaluateIsTrue(webview, StringTable.dQU() + pickerJson + StringTable.dQV()))
            {
                return false;
            }

            if (!await WebViewScripts.WaitForCondition(webview, StringTable.dQU() + pickerJson + waitSuffix, 5000, 500))
            {
                return false;
            }

            // Here a true result means failure: when this script's condition holds, selection is
            // abandoned and false is returned.
            if (await WebViewScripts.EvaluateIsTrue(webview, StringTable.dQU() + pickerJson + StringTable.dQW()))
            {
                return false;
            }

            // A null Inn or DialogHelper is serialised as an empty JSON string, so the select
            // script stays well-formed.
            string innJson = JsonConvert.SerializeObject(contractor.Inn ?? string.Empty);
            string extraJson = JsonConvert.SerializeObject(contractor.DialogHelper ?? string.Empty);
            string selectScript = StringTable.dQU() + pickerJson + selectSuffix + innJson + StringTable.dQX() + extraJson + StringTable.dQx();
            return await WebViewScripts.EvaluateIsTrue(webview, selectScript);
        }

        /// <summary>
        /// Splits Name on spaces and drops empty entries. The first word becomes the last name, the
        /// second the first name and the third the middle name; further words are ignored. For
        /// example, "A  B C D" gives A, B and C.
        /// </summary>
        private static async Task<bool> FillContactName(UCWebView2Container webview, Contractor contractor)
        {
            string[] parts = (contractor.Name ?? string.Empty).Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            string lastName = parts.Length != 0 ? parts[0] : string.Empty;
            string firstName = parts.Length > 1 ? parts[1] : string.Empty;
            string middleName = parts.Length > 2 ? parts[2] : string.Empty;

            Console.WriteLine(StringTable.dqA() + lastName + StringTable.dqa() + firstName + StringTable.dqB() + middleName + StringTable.dqb() + contractor.Inn + StringTable.Kn());

            // SetFieldValue returns true for an empty value, so a one-word name still passes this
            // step and the next.
            if (!await SetFieldValue(webview, StringTable.bqR(), lastName))
            {
                Console.WriteLine(StringTable.dqC());
                return false;
            }

            if (!await SetFieldValue(webview, StringTable.bqr(), firstName))
            {
                Console.WriteLine(StringTable.dqc());
                return false;
            }

            // A failure to set the middle name is only logged, and the method carries on.
            if (!string.IsNullOrWhiteSpace(middleName) && !await SetFieldValue(webview, StringTable.bqS(), middleName))
            {
                Console.WriteLine(StringTable.dqD());
            }

            // An empty Inn, or one made only of '0' characters such as "0" or "000000000000", sets
            // the checkbox for a person without an INN.
            if (string.IsNullOrEmpty(contractor.Inn) || contractor.Inn.All(c => c == '0'))
            {
                ReportBuilder noInnTarget = ReportBuilder.CreateWithColumns(new string[] { StringTable.dqd() });
                if (!await WebViewScripts.SetCheckedState(webview, noInnTarget, true))
                {
                    Console.WriteLine(StringTable.dqE());
                    return false;
                }
            }

            // The confirmation checkbox must be checked in every case before the final check.
            ReportBuilder confirmTarget = ReportBuilder.CreateWithColumns(new string[] { StringTable.dqe() });
            if (!await WebViewScripts.SetCheckedState(webview, confirmTarget, true))
            {
                Console.WriteLine(StringTable.dqF());
                return false;
            }

            // The outcome depends on the string the check script returns, compared exactly with a
            // fixed value. Any other value, including null, gives false.
            string checkScript = StringTable.dqf();
            string checkResult = await WebViewScripts.EvaluateString(webview, checkScript);
            Console.WriteLine(StringTable.dqG() + checkResult);
            return checkResult == StringTable.ajl();
        }

        /// <summary>
        /// An empty value returns true without touching the page. Otherwise the field is focused by
        /// a script, and the value is typed with the same DevTools call used for search text.
        /// </summary>
        private static async Task<bool> SetFieldValue(UCWebView2Container webview, string fieldName, string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return true;
            }

            string fieldJson = JsonConvert.SerializeObject(fieldName);
            string focusScript = StringTable.dqg() + fieldJson + StringTable.dqH();
            if (!await WebViewScripts.EvaluateIsTrue(webview, focusScript))
            {
                return false;
            }

            await WebViewScripts.CallDevToolsMethod(webview, StringTable.dpP(), new Wrapper<string>(value));
            return true;
        }

        /// <summary>
        /// Returns whether the close script evaluated true. Both callers ignore this value because
        /// they return false right afterwards.
        /// </summary>
        private static async Task<bool> ClosePickerDialog(UCWebView2Container webview)
        {
            string script = StringTable.dqh();
            return await WebViewScripts.EvaluateIsTrue(webview, script);
        }
    }
}
