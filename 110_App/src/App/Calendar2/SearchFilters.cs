/*
 * Fills a web search form inside a WebView2 container from a Shipment filter and reports how it
 * went as a Notification. RunSearchAsync waits for the page, sets the kind, reference and shipped
 * date itself, then calls ApplyKindFiltersAsync, which picks kind-specific helpers. Every helper
 * appends a line to one shared message list and returns 0 or 1, and these counts are summed into a
 * failure total. The two SetField helpers wrap the wait-then-click sequence for fields located by
 * a title and a column label.
 */
namespace App.Calendar2 {
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Threading.Tasks;
    using App.Efrsb.CreditorReport;
    using App.Resources;

    public static class SearchFilters {

        /// <summary>
        /// Runs inside WebViewScripts.InvokeOrFail, so every page step below happens within that
        /// wrapper. The result has one of three levels: debug when the filter is null, notice when
        /// the page markers never appear, and otherwise critical or info depending on the failure
        /// count.
        /// </summary>
        public static async Task<Notification> RunSearchAsync(GARTARO.WebView2Adapter.UCWebView2Container webView, Shipment filter) {
            return await (WebViewScripts.InvokeOrFail(async () => {
                if (filter == null) {
                    return Notification.CreateDebug(StringTable.GetString23536());
                }
                // Both markers must be present before any input is touched; otherwise the method
                // returns early with an empty message list.
                if (!await WebViewScripts.WaitForMarkers(webView, new[] { StringTable.GetString5983(), StringTable.GetString23542() })) {
                    return Notification.CreateNotice(StringTable.GetString23543());
                }
                // list gathers one human-readable line per field, and num counts the fields that
                // could not be applied.
                var list = new List<string>();
                var num = 0;
                // Selecting the Any kind writes nothing to the page, but it still adds to num, so
                // an Any search always ends with a failure count of at least one.
                if (filter.Kind() == NoticeKind.Any) {
                    list.Add(StringTable.GetString23544());
                    num++;
                } else {
                    // Other kinds are entered into the form by their enum description, not by
                    // their name.
                    var a = EnumDescriptionExtensions.GetDescription(filter.Kind());
                    if (await WebViewScripts.SetInputValue(webView, StringTable.GetString23545(), a)) {
                        list.Add(StringTable.GetString23546() + a);
                    } else {
                        list.Add(StringTable.GetString23547());
                        num++;
                    }
                }
                // A blank reference is only noted in the list. It is not counted as a failure,
                // unlike a reference that the page refused.
                if (!string.IsNullOrWhiteSpace(filter.Reference())) {
                    if (await WebViewScripts.SetInputValue(webView, StringTable.GetString23548(), filter.Reference())) {
                        list.Add(StringTable.GetString23549() + filter.Reference());
                    } else {
                        list.Add(StringTable.GetString23550());
                        num++;
                    }
                } else {
                    list.Add(StringTable.GetString23551());
                }
                if (filter.ShippedOn().HasValue) {
                    // The date is formatted with the same shared format string that the date
                    // helpers further down use.
                    var a2 = filter.ShippedOn().Value.ToString(StringTable.CachedString277());
                    if (await SetFieldValueAsync(webView, StringTable.GetString23552(), StringTable.GetString23553(), a2)) {
                        list.Add(StringTable.GetString23554() + a2);
                    } else {
                        list.Add(StringTable.GetString23555());
                        num++;
                    }
                } else {
                    list.Add(StringTable.GetString23556());
                }
                // The count is kept in num2 before the await so that the kind-specific failures
                // returned in num3 are added to it; for example, 1 from above plus 2 from the
                // helpers gives 3.
                var num2 = num;
                var num3 = await ApplyKindFiltersAsync(webView, filter, list);
                num = num2 + num3;
                // Both outcomes carry the full message list as tags; the critical text is
                // formatted with the failure count.
                return num > 0 ? Notification.CreateCritical(string.Format(StringTable.GetString20611(), num)).WithTags(list) : Notification.CreateInfo(StringTable.GetString20612()).WithTags(list);
            }));
        }

        /// <summary>
        /// Chooses which extra fields to fill from the filter kind. The C# overload chosen depends
        /// on the static type of each Shipment getter (ManagerRole, DateTime?, string, decimal? or
        /// bool?), and the return value is the number of failures.
        /// </summary>
        private static async Task<int> ApplyKindFiltersAsync(GARTARO.WebView2Adapter.UCWebView2Container webView, Shipment filter, List<string> messages) {
            switch (filter.Kind()) {
                case NoticeKind.DecisionNotice:
                    return await ApplyFilterAsync(webView, filter.DeliveredOn(), messages);
                case NoticeKind.CourtNotice:
                    return await ApplyFilterAsync(webView, filter.Carrier(), messages);
                case NoticeKind.CaseNotice:
                    return await ApplyCaseNumberFilterAsync(webView, filter.TrackingNumber(), messages);
                case NoticeKind.ClaimNotice:
                    return await ApplyFilterAsync(webView, filter.Weight(), messages);
                case NoticeKind.Initiation:
                case NoticeKind.Supervision:
                case NoticeKind.Rehabilitation:
                case NoticeKind.Administration:
                case NoticeKind.Realization:
                    return await ApplyFilterAsync(webView, filter.Status(), messages);
                // The flagged period kind adds up three helpers: status, the date-from field and
                // the checkbox flag.
                case NoticeKind.FlaggedPeriodNotice:
                    var num = await ApplyFilterAsync(webView, filter.Status(), messages);
                    num += await ApplyDateFromFilterAsync(webView, filter.PromisedOn(), messages);
                    num += await ApplyFilterAsync(webView, filter.IsInsured(), messages);
                    return num;
                // The plain period kind uses the same first two steps but leaves the checkbox
                // alone.
                case NoticeKind.PeriodNotice:
                    var num3 = await ApplyFilterAsync(webView, filter.Status(), messages);
                    var num4 = num3 + await ApplyDateFromFilterAsync(webView, filter.PromisedOn(), messages);
                    return num4;
                case NoticeKind.TextNotice:
                    return await ApplyTextFilterAsync(webView, filter.Comment(), messages);
                // Any and any unlisted kind only add a message here and add no failures.
                default:
                    messages.Add(StringTable.GetString20739());
                    return 0;
            }
        }

        /// <summary>
        /// When the role is the enum default, the field is skipped, a note is added and nothing is
        /// counted. Otherwise the role's enum name is typed into a single input.
        /// </summary>
        private static async Task<int> ApplyFilterAsync(GARTARO.WebView2Adapter.UCWebView2Container webView, ManagerRole court, List<string> messages) {
            if (court == default(ManagerRole)) {
                messages.Add(StringTable.GetString20740());
                return 0;
            }
            var a = EnumNameExtensions.GetName(court);
            if (await WebViewScripts.SetInputValue(webView, StringTable.GetString20741(), a)) {
                messages.Add(StringTable.GetString20742() + a);
                return 0;
            }
            messages.Add(StringTable.GetString20743());
            return 1;
        }

        /// <summary>
        /// A missing date counts as one failure, whereas the date-from helper below treats a
        /// missing date as zero.
        /// </summary>
        private static async Task<int> ApplyFilterAsync(GARTARO.WebView2Adapter.UCWebView2Container webView, DateTime? decisionDate, List<string> messages) {
            if (!decisionDate.HasValue) {
                messages.Add(StringTable.GetString20744());
                return 1;
            }
            var a = decisionDate.Value.ToString(StringTable.CachedString277());
            if (await SetFieldValueAsync(webView, StringTable.GetString20745(), StringTable.GetString20746(), a)) {
                messages.Add(StringTable.GetString20747() + a);
                return 0;
            }
            messages.Add(StringTable.GetString20748());
            return 1;
        }

        /// <summary>
        /// Used for the carrier value. A blank value counts as a failure. On success the message
        /// records only the text length, not the text itself.
        /// </summary>
        private static async Task<int> ApplyFilterAsync(GARTARO.WebView2Adapter.UCWebView2Container webView,
                string text, List<string> messages) {
            if (string.IsNullOrWhiteSpace(text)) {
                messages.Add(StringTable.GetString20749());
                return 1;
            }
            if (await SetFieldValueIfPresentAsync(webView, StringTable.GetString20750(), StringTable.GetString20751(), text)) {
                messages.Add(string.Format(StringTable.GetString20752(), text.Length));
                return 0;
            }
            messages.Add(StringTable.GetString20753());
            return 1;
        }

        /// <summary>
        /// Enters the tracking number into a plain input; a blank number counts as one failure.
        /// </summary>
        private static async Task<int> ApplyCaseNumberFilterAsync(GARTARO.WebView2Adapter.UCWebView2Container webView, string text,
                List<string> messages) {
            if (string.IsNullOrWhiteSpace(text)) {
                messages.Add(StringTable.GetString20754());
                return 1;
            }
            if (await WebViewScripts.SetInputValue(webView, StringTable.GetString20755(), text)) {
                messages.Add(StringTable.GetString20756() + text);
                return 0;
            }
            messages.Add(StringTable.GetString20757());
            return 1;
        }

        /// <summary>
        /// Formats the amount before entering it. The field counts as applied if it already shows a
        /// value, because of the helper it calls.
        /// </summary>
        private static async Task<int> ApplyFilterAsync(GARTARO.WebView2Adapter.UCWebView2Container webView, decimal? amount,
                List<string> messages) {
            if (!amount.HasValue) {
                messages.Add(StringTable.GetString20758());
                return 1;
            }
            var a = FormatAmount(amount.Value);
            if (await SetFieldValueIfPresentAsync(webView, StringTable.GetString20759(), StringTable.GetString20760(), a)) {
                messages.Add(StringTable.GetString20761() + a);
                return 0;
            }
            messages.Add(StringTable.GetString20762());
            return 1;
        }

        /// <summary>
        /// The date-from field is optional: a missing date is noted with no failure, and only a
        /// value the page rejects adds one.
        /// </summary>
        private static async Task<int> ApplyDateFromFilterAsync(GARTARO.WebView2Adapter.UCWebView2Container webView,
                DateTime? dateFrom,
                List<string> messages) {
            if (!dateFrom.HasValue) {
                messages.Add(StringTable.GetString20763());
                return 0;
            }
            var a = dateFrom.Value.ToString(StringTable.CachedString277());
            if (await SetFieldValueAsync(webView, StringTable.GetString20764(), StringTable.GetString20765(), a)) {
                messages.Add(StringTable.GetString20766() + a);
                return 0;
            }
            messages.Add(StringTable.GetString20767());
            return 1;
        }

        /// <summary>
        /// Without a value the checkbox is left as it is. Otherwise the method waits for the target
        /// built from a single column label and then sets its checked state to the flag.
        /// </summary>
        private static async Task<int> ApplyFilterAsync(GARTARO.WebView2Adapter.UCWebView2Container webView, bool? flag,
                List<string> messages) {
            if (!flag.HasValue) {
                messages.Add(StringTable.GetString20768());
                return 0;
            }
            var ad = ReportBuilder.CreateWithColumns(new[] { StringTable.GetString20769() });
            if (!await WebViewScripts.WaitForTarget(webView, ad)) {
                messages.Add(StringTable.GetString20770());
                return 1;
            }
            if (await WebViewScripts.SetCheckedState(webView, ad, flag.Value)) {
                // The success message adds one of two fixed strings, chosen by the flag's value.
                messages.Add(StringTable.GetString20771() + (flag.Value ? StringTable.GetString7405() : StringTable.GetString7406()));
                return 0;
            }
            messages.Add(StringTable.GetString20772());
            return 1;
        }

        /// <summary>
        /// Uses SetValueChecked rather than SetInputValue. A blank comment counts as one failure.
        /// </summary>
        private static async Task<int> ApplyTextFilterAsync(
                GARTARO.WebView2Adapter.UCWebView2Container webView, string text, List<string> messages) {
            if (string.IsNullOrWhiteSpace(text)) {
                messages.Add(StringTable.GetString20773());
                return 1;
            }
            if (await WebViewScripts.SetValueChecked(webView, StringTable.GetString20774(), text)) {
                messages.Add(StringTable.GetString20775() + text);
                return 0;
            }
            messages.Add(StringTable.GetString20776());
            return 1;
        }

        /// <summary>
        /// Formats with the invariant culture and then swaps separators: commas become spaces
        /// first, and only then dots become commas. With the reverse order the new commas would
        /// also be turned into spaces. For example, "1,234.50" becomes "1 234,50".
        /// </summary>
        private static string FormatAmount(decimal amount) {
            return amount.ToString(StringTable.CachedString943(), CultureInfo.InvariantCulture).Replace(',',
                    ' ').Replace('.', ',');
        }

        /// <summary>
        /// Blank text returns true with no page access, so callers check for blank input before
        /// calling. The target is located by a title plus one column label.
        /// </summary>
        private static async Task<bool> SetFieldValueAsync(GARTARO.WebView2Adapter.UCWebView2Container webView, string field,
                string value, string text) {
            if (string.IsNullOrWhiteSpace(text)) {
                return true;
            }
            var w = ReportBuilder.CreateWithTitleAndColumns(field, new[] { value });
            if (!await WebViewScripts.WaitForTarget(webView, w)) {
                return false;
            }
            // The document-complete check runs after every click, whatever the click returned, and
            // the click result is what the method returns.
            var result = await WebViewScripts.ClickTarget(webView, w, text, true);
            await WebViewScripts.CheckDocumentComplete(webView);
            return result;
        }

        /// <summary>
        /// Differs from SetFieldValueAsync in two ways: it does not wait for the document
        /// afterwards, and it may not click at all.
        /// </summary>
        private static async Task<bool> SetFieldValueIfPresentAsync(GARTARO.WebView2Adapter.UCWebView2Container webView,
                string field,
                string value, string text) {
            if (string.IsNullOrWhiteSpace(text)) {
                return true;
            }
            var w = ReportBuilder.CreateWithTitleAndColumns(field, new[] { value });
            if (!await WebViewScripts.WaitForTarget(webView, w)) {
                return false;
            }
            // If LocateTarget already returns non-blank text, the method reports success without
            // clicking; otherwise the short-circuit falls through to a click with the new text.
            return !string.IsNullOrWhiteSpace(await WebViewScripts.LocateTarget(webView, w)) || await WebViewScripts.ClickTarget(webView, w, text, true);
        }
    }
}
