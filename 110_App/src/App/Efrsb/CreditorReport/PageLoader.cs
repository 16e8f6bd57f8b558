/*
 * Drives a page hosted in a WebView2 control so that the values of one DataRecord are entered into
 * a web form, and reports the outcome as a Notification. RunReportAsync checks its input and waits
 * for a page marker, then DispatchAsync picks a collector by the record's Owner() value. Each
 * collector first makes sure the matching study form is active through EnsureStudyFormAsync, then
 * fills fields one at a time through SelectRegionAsync and the Set*FieldAsync helpers. The helpers
 * return only a bool or a Notification and share no state, so every step reads the page again by
 * evaluating scripts. Collectors keep going after a failed field, counting failures and attaching
 * one message per step as tags on the final notification.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Threading.Tasks;
using GARTARO.WebView2Adapter;
using App.Resources;
using Newtonsoft.Json;

namespace App.Efrsb.CreditorReport
{
    /// <summary>
    /// Holds no state: every method receives the WebView2 container as a parameter, so concurrent
    /// calls that pass the same control drive the same page.
    /// </summary>
    public static class PageLoader
    {
        /// <summary>
        /// Entry point. Returns a debug notification for a null record and a notice when the page
        /// marker never appears. Otherwise it returns whatever DispatchAsync produced, after
        /// writing that result's tags and kind to the console. The whole body is handed to
        /// WebViewScripts.InvokeOrFail as a delegate, and the task that call produces is what gets
        /// awaited.
        /// </summary>
        public static async Task<Notification> RunReportAsync(UCWebView2Container webView, DataRecord pageType)
        {
            return await WebViewScripts.InvokeOrFail(async () =>
            {
                // Checked before any page work, because both the console line and DispatchAsync
                // below call pageType.Owner().
                if (pageType == null)
                {
                    return Notification.CreateDebug(StringTable.GetString23536());
                }

                // Waits for a single marker string before any field is touched, so the collectors
                // do not start on a page that has not shown it yet.
                if (!await WebViewScripts.WaitForMarkers(webView, new[] { StringTable.LocalText616() }))
                {
                    return Notification.CreateNotice(StringTable.GetString23537());
                }

                Console.WriteLine(string.Format(StringTable.GetString23538(), pageType.Owner()));

                var result = await DispatchAsync(webView, pageType);

                // Tags are the per-step messages the collectors attach with WithTags; each one is
                // printed on its own line before the summary line.
                if (result.GetTags().Count > 0)
                {
                    Console.WriteLine(StringTable.GetString23539());
                    foreach (string tag in result.GetTags())
                    {
                        Console.WriteLine(StringTable.GetString23540() + tag);
                    }
                }

                // The summary line joins the label for the notification's kind, a separator and
                // the notification's text.
                Console.WriteLine(StringTable.GetString23541() + NotificationLabels.GetLabel(result.GetKind()) + StringTable.LabelSeparator() + result.GetText());
                return result;
            });
        }

        /// <summary>
        /// Switches the page to the given study form by running a script built around the form's
        /// label, then waits for a second script to confirm the switch. Each of the three outcomes
        /// gets its own notification. The caller, EnsureStudyFormAsync, continues only when
        /// IsHidden() is true on the result and otherwise returns the result unchanged.
        /// </summary>
        private static async Task<Notification> SwitchStudyFormAsync(UCWebView2Container webView, StudyForm form)
        {
            string label = GetStudyFormLabel(form);
            // Serializing the label produces a quoted JSON string literal with quotes and
            // backslashes escaped, so it can be spliced between the script fragments as a
            // JavaScript string. For example, a label Ab"c is inserted as "Ab\"c".
            string labelJson = JsonConvert.SerializeObject(label);

            string switchScript = StringTable.SwitchFormScriptStart() + labelJson + StringTable.SwitchFormScriptEnd();
            // If the switch script does not evaluate to true, the confirmation wait is skipped
            // entirely.
            if (!await WebViewScripts.EvaluateIsTrue(webView, switchScript))
            {
                return Notification.CreateSuccess(StringTable.SwitchFormFailedPrefix() + label + StringTable.MessageSuffix());
            }

            // The same JSON-encoded label is reused here, so the switch script and the check
            // script compare against identical text.
            string checkScript = StringTable.FormSwitchedScriptStart() + labelJson + StringTable.FormSwitchedScriptEnd();
            if (!await WebViewScripts.WaitForCondition(webView, checkScript, 5000, 500))
            {
                return Notification.CreateAlert(StringTable.StudyFormPrefix() + label + StringTable.FormNotSwitchedSuffix());
            }

            return Notification.CreateInfo(StringTable.FormSwitchedPrefix() + label + StringTable.MessageSuffix());
        }

        /// <summary>
        /// Chooses the collector from the record's Owner() value. Any StudyForm value outside the
        /// three cases gets a debug notification whose text includes that value.
        /// </summary>
        private static async Task<Notification> DispatchAsync(UCWebView2Container webView, DataRecord record)
        {
            switch (record.Owner())
            {
                case StudyForm.FullTime:
                    return await CollectFullTimeReportAsync(webView, record);

                case StudyForm.PartTime:
                    return await CollectPartTimeReportAsync(webView, record);

                case StudyForm.Electronic:
                    return await CollectElectronicReportAsync(webView, record);

                default:
                    return Notification.CreateDebug(string.Format(StringTable.UnknownFormFormat(), record.Owner()));
            }
        }

        /// <summary>
        /// Reads the current form label from the page and compares it with the wanted label,
        /// switching only when they differ. The form-specific ready script is still awaited when no
        /// switch was needed, so a matching label alone is not enough to proceed. Returns an info
        /// notification when the form reports ready and an alert when it does not.
        /// </summary>
        private static async Task<Notification> EnsureStudyFormAsync(UCWebView2Container webView, StudyForm form)
        {
            string label = GetStudyFormLabel(form);
            string currentScript = StringTable.CurrentFormScript();
            string current = await WebViewScripts.EvaluateString(webView, currentScript);
            // This is an exact, case-sensitive comparison: a null reply, or a label that differs
            // only by case or spacing, sets changed to true and triggers a switch attempt.
            bool changed = current != label;
            Console.WriteLine(string.Format(StringTable.FormCheckFormat(), current, label, changed));

            if (changed)
            {
                var switchResult = await SwitchStudyFormAsync(webView, form);
                // Any switch result that is not hidden, whether it reports a failure or a
                // confirmation, ends this method with that result. Only a hidden result falls
                // through to the readiness wait.
                if (!switchResult.IsHidden())
                {
                    return switchResult;
                }
            }

            // For the electronic form, WaitForStudyFormAsync returns false at once, so this check
            // always produces the not-ready alert for it.
            if (!await WaitForStudyFormAsync(webView, form))
            {
                return Notification.CreateAlert(StringTable.FormNotReadyPrefix() + label + StringTable.FormNotReadySuffix());
            }

            return Notification.CreateInfo(StringTable.StudyFormPrefix() + label + StringTable.FormReadySuffix());
        }

        /// <summary>
        /// Fills the full-time form in a fixed order: region, start date and time, title, the
        /// report-dates group, the summary group and finally the label. A failing step adds its
        /// message and increments failures but does not stop later steps, so the page may end up
        /// partly filled. For example, if the region and the title fail, failures is 2 and the
        /// result is a critical notification built from the failure-count format, carrying every
        /// step's message as tags.
        /// </summary>
        private static async Task<Notification> CollectFullTimeReportAsync(UCWebView2Container webView, DataRecord record)
        {
            var messages = new List<string>();
            var failures = 0;

            var formResult = await EnsureStudyFormAsync(webView, StudyForm.FullTime);
            Console.WriteLine(StringTable.FormResultPrefix() + NotificationLabels.GetLabel(formResult.GetKind()) + StringTable.LabelSeparator() + formResult.GetText());
            // The form check is the only step that aborts the collector; work continues only when
            // IsHidden() is true on its result.
            if (!formResult.IsHidden())
            {
                return formResult;
            }

            // On success the message includes the region text from the record, so the tags show
            // which value was picked.
            if (await SelectRegionAsync(webView, record.Region()))
            {
                messages.Add(StringTable.RegionSetPrefix() + record.Region());
            }
            else
            {
                messages.Add(StringTable.RegionNotSet());
                failures++;
            }

            // A missing start date is recorded as a message but not counted as a failure, and both
            // the date field and the time field are skipped.
            if (record.StartDate().HasValue)
            {
                // The same DateTime value is formatted twice: once with the date format for the
                // date field, and once with the time format for the time field below.
                if (await SetDateFieldAsync(webView, StringTable.StartDateKey(), StringTable.StartDateValue(), record.StartDate().Value.ToString(StringTable.DateFormat())))
                {
                    messages.Add(string.Format(StringTable.StartDateSetFormat(), record.StartDate().Value));
                }
                else
                {
                    messages.Add(StringTable.StartDateNotSet());
                    failures++;
                }

                if (await SetTimeFieldAsync(webView, StringTable.StartTimeKey(), StringTable.StartTimeValue(), record.StartDate().Value.ToString(StringTable.TimeFormat())))
                {
                    messages.Add(string.Format(StringTable.StartTimeSetFormat(), record.StartDate().Value));
                }
                else
                {
                    messages.Add(StringTable.StartTimeNotSet());
                    failures++;
                }
            }
            else
            {
                messages.Add(StringTable.StartDateMissing());
            }

            if (await SetTextFieldAsync(webView, StringTable.TitleKey(), StringTable.TitleValue(), record.Title()))
            {
                messages.Add(StringTable.TitleSet());
            }
            else
            {
                messages.Add(StringTable.TitleNotSet());
                failures++;
            }

            // The dates group and the summary group return their own notifications, and only
            // IsHidden() decides whether they succeeded. On failure their text, which joins their
            // own step messages, is appended to a single message here so the inner detail is kept.
            var datesResult = await FillReportDatesAsync(webView, record);
            if (datesResult.IsHidden())
            {
                messages.Add(StringTable.DatesFilled());
            }
            else
            {
                messages.Add(StringTable.DatesFailedPrefix() + datesResult.GetText());
                failures++;
            }

            var summaryResult = await FillSummaryAsync(webView, record);
            if (summaryResult.IsHidden())
            {
                messages.Add(StringTable.SummaryFilled());
            }
            else
            {
                messages.Add(StringTable.SummaryFailedPrefix() + summaryResult.GetText());
                failures++;
            }

            if (await SetTextFieldAsync(webView, StringTable.LabelKey(), StringTable.LabelValue(), record.Label()))
            {
                messages.Add(StringTable.LabelSet());
            }
            else
            {
                messages.Add(StringTable.LabelNotSet());
                failures++;
            }

            // The failure count decides the kind. Any failure gives a critical notification whose
            // text carries the count, while zero gives the completed info notification; tags are
            // attached in both cases.
            if (failures > 0)
            {
                return Notification.CreateCritical(string.Format(StringTable.FailureCountFormat(), failures)).WithTags(messages);
            }

            return Notification.CreateInfo(StringTable.ReportCompleted()).WithTags(messages);
        }

        /// <summary>
        /// Enters created-on and updated-on as separate date and time fields, followed by the code
        /// text field. Unlike StartDate, these values are formatted directly, with no HasValue
        /// check. Each failed field counts once, so failures ranges from 0 to 5.
        /// </summary>
        private static async Task<Notification> FillReportDatesAsync(UCWebView2Container webView, DataRecord record)
        {
            var messages = new List<string>();
            var failures = 0;

            if (await SetDateFieldAsync(webView, StringTable.CreatedDateKey(), StringTable.CreatedDateValue(), record.CreatedOn().ToString(StringTable.DateFormat())))
            {
                messages.Add(StringTable.CreatedDateSet());
            }
            else
            {
                messages.Add(StringTable.CreatedDateNotSet());
                failures++;
            }

            if (await SetTimeFieldAsync(webView, StringTable.CreatedTimeKey(), StringTable.CreatedTimeValue(), record.CreatedOn().ToString(StringTable.TimeFormat())))
            {
                messages.Add(StringTable.CreatedTimeSet());
            }
            else
            {
                messages.Add(StringTable.CreatedTimeNotSet());
                failures++;
            }

            if (await SetDateFieldAsync(webView, StringTable.UpdatedDateKey(), StringTable.UpdatedDateValue(), record.UpdatedOn().ToString(StringTable.DateFormat())))
            {
                messages.Add(StringTable.UpdatedDateSet());
            }
            else
            {
                messages.Add(StringTable.UpdatedDateNotSet());
                failures++;
            }

            if (await SetTimeFieldAsync(webView, StringTable.UpdatedTimeKey(), StringTable.UpdatedTimeValue(), record.UpdatedOn().ToString(StringTable.TimeFormat())))
            {
                messages.Add(StringTable.UpdatedTimeSet());
            }
            else
            {
                messages.Add(StringTable.UpdatedTimeNotSet());
                failures++;
            }

            if (await SetTextFieldAsync(webView, StringTable.CodeKey(), StringTable.CodeValue(), record.Code()))
            {
                messages.Add(StringTable.TextFieldSet());
            }
            else
            {
                messages.Add(StringTable.TextFieldNotSet());
                failures++;
            }

            if (failures > 0)
            {
                // On failure the text joins every step message with the same separator, successes
                // included, and the same list is also attached as tags.
                return Notification.CreateCritical(string.Join(StringTable.LocalText487(), messages)).WithTags(messages);
            }

            return Notification.CreateInfo(StringTable.StepCompleted()).WithTags(messages);
        }

        /// <summary>
        /// Enters the expiry date when present and then the notes text field. A missing expiry date
        /// is noted but not counted, so failures ranges from 0 to 2.
        /// </summary>
        private static async Task<Notification> FillSummaryAsync(UCWebView2Container webView, DataRecord record)
        {
            var messages = new List<string>();
            var failures = 0;

            if (record.ExpiresOn().HasValue)
            {
                if (await SetDateFieldAsync(webView, StringTable.ExpiryDateKey(), StringTable.ExpiryDateValue(), record.ExpiresOn().Value.ToString(StringTable.DateFormat())))
                {
                    messages.Add(string.Format(StringTable.ExpiryDateSetFormat(), record.ExpiresOn().Value));
                }
                else
                {
                    messages.Add(StringTable.ExpiryDateNotSet());
                    failures++;
                }
            }
            else
            {
                messages.Add(StringTable.ExpiryDateMissing());
            }

            if (await SetTextFieldAsync(webView, StringTable.NotesKey(), StringTable.NotesValue(), record.Notes()))
            {
                messages.Add(StringTable.TextFieldSet());
            }
            else
            {
                messages.Add(StringTable.TextFieldNotSet());
                failures++;
            }

            if (failures > 0)
            {
                return Notification.CreateCritical(string.Join(StringTable.LocalText487(), messages)).WithTags(messages);
            }

            return Notification.CreateInfo(StringTable.StepCompleted()).WithTags(messages);
        }

        /// <summary>
        /// Part-time order: form check, region, start date and time, expiry date, notes, title and
        /// label. This path shares its field keys with the full-time path for start time, expiry,
        /// notes and label, but uses its own keys for the start date and the title. It does not
        /// fill the created/updated dates or the code field.
        /// </summary>
        private static async Task<Notification> CollectPartTimeReportAsync(UCWebView2Container webView, DataRecord record)
        {
            var messages = new List<string>();
            var failures = 0;

            var formResult = await EnsureStudyFormAsync(webView, StudyForm.PartTime);
            Console.WriteLine(StringTable.FormResultPrefix() + NotificationLabels.GetLabel(formResult.GetKind()) + StringTable.LabelSeparator() + formResult.GetText());
            if (!formResult.IsHidden())
            {
                return formResult;
            }

            if (await SelectRegionAsync(webView, record.Region()))
            {
                messages.Add(StringTable.RegionSetPrefix() + record.Region());
            }
            else
            {
                messages.Add(StringTable.RegionNotSet());
                failures++;
            }

            if (record.StartDate().HasValue)
            {
                // The start date uses the part-time key, while the time field below uses the
                // shared StartTimeKey.
                if (await SetDateFieldAsync(webView, StringTable.PartTimeStartDateKey(), StringTable.StartDateValue(), record.StartDate().Value.ToString(StringTable.DateFormat())))
                {
                    messages.Add(string.Format(StringTable.StartDateSetFormat(), record.StartDate().Value));
                }
                else
                {
                    messages.Add(StringTable.StartDateNotSet());
                    failures++;
                }

                if (await SetTimeFieldAsync(webView, StringTable.StartTimeKey(), StringTable.StartTimeValue(), record.StartDate().Value.ToString(StringTable.TimeFormat())))
                {
                    messages.Add(string.Format(StringTable.StartTimeSetFormat(), record.StartDate().Value));
                }
                else
                {
                    messages.Add(StringTable.StartTimeNotSet());
                    failures++;
                }
            }
            else
            {
                messages.Add(StringTable.StartDateMissing());
            }

            // The expiry step here uses part-time message texts, unlike the one in
            // FillSummaryAsync; the same rule holds that a missing value is noted but not counted.
            if (record.ExpiresOn().HasValue)
            {
                if (await SetDateFieldAsync(webView, StringTable.ExpiryDateKey(), StringTable.ExpiryDateValue(), record.ExpiresOn().Value.ToString(StringTable.DateFormat())))
                {
                    messages.Add(string.Format(StringTable.PartTimeExpiryDateSetFormat(), record.ExpiresOn().Value));
                }
                else
                {
                    messages.Add(StringTable.PartTimeExpiryDateNotSet());
                    failures++;
                }
            }
            else
            {
                messages.Add(StringTable.PartTimeExpiryDateMissing());
            }

            if (await SetTextFieldAsync(webView, StringTable.NotesKey(), StringTable.NotesValue(), record.Notes()))
            {
                messages.Add(StringTable.NotesSet());
            }
            else
            {
                messages.Add(StringTable.NotesNotSet());
                failures++;
            }

            if (await SetTextFieldAsync(webView, StringTable.PartTimeTitleKey(), StringTable.PartTimeTitleValue(), record.Title()))
            {
                messages.Add(StringTable.PartTimeTitleSet());
            }
            else
            {
                messages.Add(StringTable.PartTimeTitleNotSet());
                failures++;
            }

            if (await SetTextFieldAsync(webView, StringTable.LabelKey(), StringTable.LabelValue(), record.Label()))
            {
                messages.Add(StringTable.LabelSet());
            }
            else
            {
                messages.Add(StringTable.LabelNotSet());
                failures++;
            }

            // Same outcome rule as the full-time collector: any counted failure gives a critical
            // notification with the count, and all messages are attached as tags.
            if (failures > 0)
            {
                return Notification.CreateCritical(string.Format(StringTable.FailureCountFormat(), failures)).WithTags(messages);
            }

            return Notification.CreateInfo(StringTable.ReportCompleted()).WithTags(messages);
        }

        private static Task<Notification> CollectElectronicReportAsync(UCWebView2Container webView, DataRecord record)
        {
            return Task.FromResult(Notification.CreateError(StringTable.ElectronicFormUnsupported()));
        }

        /// <summary>
        /// Picks the ready script for the form and waits for it, passing 5000. Electronic, and any
        /// value not listed, returns a completed false without running a script.
        /// </summary>
        private static Task<bool> WaitForStudyFormAsync(UCWebView2Container webView, StudyForm form)
        {
            string script;
            switch (form)
            {
                case StudyForm.FullTime:
                    script = StringTable.FullTimeFormReadyScript();
                    break;
                case StudyForm.PartTime:
                    script = StringTable.PartTimeFormReadyScript();
                    break;
                case StudyForm.Electronic:
                default:
                    return Task.FromResult(false);
            }
            return WebViewScripts.WaitForScriptCondition(webView, script, 5000);
        }

        /// <summary>
        /// All three setters follow the same pattern. Blank text means there is nothing to enter
        /// and counts as success, so an empty record field never fails its step. Otherwise a target
        /// is built from the key and the single value, the method waits for that target to appear,
        /// and then passes the text to ClickTarget. Only this date setter also awaits
        /// CheckDocumentComplete afterwards; the value it returns is the click result.
        /// </summary>
        private static async Task<bool> SetDateFieldAsync(UCWebView2Container webView, string key, string value, string text)
        {
            // Whitespace-only text counts as blank; for example, "  " returns true without any
            // call to the page.
            if (string.IsNullOrWhiteSpace(text))
            {
                return true;
            }

            var target = ReportBuilder.CreateWithTitleAndColumns(key, new[] { value });
            if (!await WebViewScripts.WaitForTarget(webView, target))
            {
                return false;
            }

            bool clicked = await WebViewScripts.ClickTarget(webView, target, text, true);
            await WebViewScripts.CheckDocumentComplete(webView);
            return clicked;
        }

        /// <summary>
        /// Same steps as SetDateFieldAsync, but with no document-complete check after the click.
        /// </summary>
        private static async Task<bool> SetTimeFieldAsync(UCWebView2Container webView, string key, string value, string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return true;
            }

            var target = ReportBuilder.CreateWithTitleAndColumns(key, new[] { value });
            if (!await WebViewScripts.WaitForTarget(webView, target))
            {
                return false;
            }

            return await WebViewScripts.ClickTarget(webView, target, text, true);
        }

        /// <summary>
        /// Same steps again, for free text. Values such as Title(), Label(), Code() and Notes() are
        /// passed through unchanged; unlike the region, they are not normalized.
        /// </summary>
        private static async Task<bool> SetTextFieldAsync(UCWebView2Container webView, string key, string value, string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return true;
            }

            var target = ReportBuilder.CreateWithTitleAndColumns(key, new[] { value });
            if (!await WebViewScripts.WaitForTarget(webView, target))
            {
                return false;
            }

            return await WebViewScripts.ClickTarget(webView, target, text, true);
        }

        /// <summary>
        /// Applies a regex replacement, then a plain string replacement, then a trim, with every
        /// pattern taken from StringTable. Null or empty input returns an empty string without
        /// reaching Regex.Replace.
        /// </summary>
        private static string NormalizeText(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return string.Empty;
            }

            return System.Text.RegularExpressions.Regex.Replace(text, StringTable.NormalizePattern(), StringTable.NormalizeReplacement())
                .Replace(StringTable.NormalizeSearch(), StringTable.NormalizeSubstitute())
                .Trim();
        }

        /// <summary>
        /// Selects the region in four scripted steps: open the list, wait for it to be ready,
        /// select the entry by text, and wait until the selection reads back. Any failing step
        /// returns false and skips the rest. A blank region counts as success with no page call, in
        /// the same way as the field setters.
        /// </summary>
        private static async Task<bool> SelectRegionAsync(UCWebView2Container webView, string region)
        {
            if (string.IsNullOrWhiteSpace(region))
            {
                return true;
            }

            // The region is normalized before it is JSON-encoded, so the select and check scripts
            // match against the normalized text rather than the raw record value.
            string regionJson = JsonConvert.SerializeObject(NormalizeText(region));

            string openScript = StringTable.RegionOpenScript();
            if (!await WebViewScripts.EvaluateIsTrue(webView, openScript))
            {
                return false;
            }

            string readyScript = StringTable.RegionListReadyScript();
            if (!await WebViewScripts.WaitForCondition(webView, readyScript, 5000, 500))
            {
                return false;
            }

            string selectScript = StringTable.RegionSelectScriptStart() + regionJson + StringTable.RegionSelectScriptEnd();
            if (!await WebViewScripts.EvaluateIsTrue(webView, selectScript))
            {
                return false;
            }

            string selectedScript = StringTable.RegionSelectedScriptStart() + regionJson + StringTable.RegionSelectedScriptEnd();
            return await WebViewScripts.WaitForCondition(webView, selectedScript, 5000, 500);
        }

        /// <summary>
        /// Looks up the enum member's field by name through reflection and reads its label
        /// attribute. An undefined value, for example (StudyForm)7, has ToString() equal to "7",
        /// GetField finds no such field, and the method returns null.
        /// </summary>
        private static global::App.Calendar2.LabelAttribute GetLabelAttribute(StudyForm form)
        {
            FieldInfo field = form.GetType().GetField(form.ToString());
            if (field == null)
            {
                return null;
            }

            return field.GetCustomAttribute<global::App.Calendar2.LabelAttribute>();
        }

        private static string GetStudyFormLabel(StudyForm form)
        {
            // Takes the label from the attribute's GroupName() and falls back to the enum name
            // when there is no attribute. The undefined value 7 above therefore gets the label
            // "7".
            return GetLabelAttribute(form)?.GroupName() ?? form.ToString();
        }
    }
}
