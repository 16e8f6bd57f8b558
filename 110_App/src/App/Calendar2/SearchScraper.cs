/*
 * Drives a WebView2 page through a fixed sequence of form lookups and reports each outcome as a
 * Notification. RunSearch is the entry point: it waits for the page, then calls LookupCompany,
 * LookupPerson and LookupPersonList in turn, logging each result to the console. CheckLogin runs
 * only when all three results report IsHidden. Each lookup is a chain of early exits, where every
 * failed wait or script returns its own notification kind and message. The three static
 * ReportBuilder targets are shared read-only state that the lookups use to find their page fields.
 */
using System;


using System.Threading.Tasks;


using System.Xml.Serialization;
using System.Xml.XPath;


using Newtonsoft.Json;
using System.Dynamic;

using GARTARO.WebView2Adapter;

using App.Efrsb.CreditorReport;
using App.Resources;

namespace App.Calendar2
{
    public static class SearchScraper
    {
        private const string SelectItemSelector = "publishers-office-bankrupt-select-company-select-item, publishers-office-bankrupt-select-person-select-item";
        private const string SearchItemSelector = "div.search-item";
        private const string ListItemSelector = "li.cursor-pointer.user-select-none";
        private const string GroupNameSelector = "div.group-name";



        /// <summary>
        /// Passed as the timeout to WaitForFunctionCall for every list item not skipped in
        /// LookupPersonList, so that loop's total waiting can grow with the item count.
        /// </summary>
        private const int OptionWaitTimeout = 1000;


        /// <summary>
        /// Stops at the first failing step. A field that already holds any non-blank value is
        /// reported as an error with that value appended, and the company is not entered again.
        /// </summary>
        public static async Task<Notification> LookupCompany(UCWebView2Container webView, string companyName)
        {

            if (!await WebViewScripts.WaitForTarget(webView, CompanyTarget))

                return Notification.CreateSuccess(StringTable.drx());

            string current = await WebViewScripts.LocateTarget(webView, CompanyTarget);
            if (!string.IsNullOrWhiteSpace(current))

                return Notification.CreateError(StringTable.drY() + current);

            if (!await WebViewScripts.ClickTarget(webView, CompanyTarget, companyName, true))

                return Notification.CreateCritical(StringTable.dry());

            if (!await WebViewScripts.WaitForScriptCondition(webView, StringTable.drZ(), 5000))

                return Notification.CreateAlert(StringTable.drz());
            // Serializing to JSON turns the selector into a quoted, escaped JavaScript string
            // literal, so it can be spliced between the script prefix and suffix here and in
            // clickScript below.
            string selectorJson = JsonConvert.SerializeObject(StringTable.drZ());
            string readyScript = StringTable.dSA() + selectorJson + StringTable.dSa();
            if (!await WebViewScripts.WaitForCondition(webView, readyScript, 5000, 500))

                return Notification.CreateNotice(StringTable.dSB());
            string emptyScript = StringTable.dSb();
 
            // Checked before clicking, so a result that evaluates true here ends the lookup
            // without a click and names the company in the message.
            if (await WebViewScripts.EvaluateIsTrue(webView, emptyScript))

                return Notification.CreateSuccess(StringTable.dSC() + companyName + StringTable.dSc());
            string clickScript = StringTable.dSD() + selectorJson + StringTable.dSd();
 
            if (!await WebViewScripts.EvaluateIsTrue(webView, clickScript))

                return Notification.CreateCritical(StringTable.dSE() + companyName);

            return Notification.CreateInfo(StringTable.dSe() + companyName + StringTable.dSF());




        }

        /// <summary>
        /// Unlike LookupCompany, only a field value exactly equal to personName counts as already
        /// filled. Any other existing value is overwritten by the click.
        /// </summary>
        public static async Task<Notification> LookupPerson(UCWebView2Container webView, string personName)
        {

            if (!await WebViewScripts.WaitForTarget(webView, PersonTarget))

                return Notification.CreateSuccess(StringTable.dSf());

            if (await WebViewScripts.LocateTarget(webView, PersonTarget) == personName)

                return Notification.CreateError(StringTable.dSG() + personName);

            if (!await WebViewScripts.ClickTarget(webView, PersonTarget, personName, true))

                return Notification.CreateCritical(StringTable.dSg());

            if (!await WebViewScripts.WaitForScriptCondition(webView, StringTable.dSH(), 5000))

                return Notification.CreateAlert(StringTable.dSh());
            // Both the name and the selector are JSON-encoded so quotes or backslashes in a
            // person's name cannot break the generated script.
            string nameJson = JsonConvert.SerializeObject(personName);
            string selectorJson = JsonConvert.SerializeObject(StringTable.dSH());
            string clickScript = StringTable.dSI() + nameJson + StringTable.dSi() + selectorJson + StringTable.dSJ();
 
            if (await WebViewScripts.EvaluateIsTrue(webView, clickScript))

                return Notification.CreateInfo(StringTable.dSj() + personName + StringTable.dSK());

            return Notification.CreateCritical(StringTable.dSj() + personName + StringTable.dSk());


        }

        /// <summary>
        /// Tries a direct option selection first, then walks the matching items one by one,
        /// retrying the selection after each. The first selection that succeeds ends the method
        /// with an Info notification.
        /// </summary>
        public static async Task<Notification> LookupPersonList(UCWebView2Container webView, string address)
        {

            if (!await WebViewScripts.WaitForTarget(webView, PersonListTarget))

                return Notification.CreateSuccess(StringTable.dSL());

            if (await WebViewScripts.LocateTarget(webView, PersonListTarget) == address)

                return Notification.CreateError(StringTable.dSl() + address);

            if (!await WebViewScripts.WaitForTargetHidden(webView, PersonListTarget))

                return Notification.CreateAlert(StringTable.dSM());

            if (!await WebViewScripts.WaitForScriptCondition(webView, StringTable.dSm(), 5000))

                return Notification.CreateAlert(StringTable.dSN());

            if (await WebViewScripts.SelectOption(webView, StringTable.dSm(), address, false))

                return Notification.CreateInfo(StringTable.dSn() + address + StringTable.dSO());
            // A null count means the count query failed, which is reported differently from a
            // successful query that finds zero matches.
            int? count = await WebViewScripts.CountMatches(webView, StringTable.dSo());

            if (count == null)

                return Notification.CreateCritical(StringTable.dSP());
            if (count == 0)

                return Notification.CreateSuccess(StringTable.dSn() + address + StringTable.dSp());
            // count is known to be non-null here, so the lifted int? comparison behaves like a
            // normal int comparison over 0 to count-1.
            for (int index = 0; index < count; index++)
            {
                // The format string receives the JSON-quoted selector as {0} and the item index as
                // {1}. For example, index 2 builds the script that reads the third matching item.
                string itemScript = string.Format(StringTable.dSQ(), 
                    JsonConvert.SerializeObject(StringTable.dSo()), index);
                string itemText = await WebViewScripts.EvaluateString(webView, itemScript);
                // An item whose text equals this fixed string is skipped without waiting or
                // selecting.
                if (itemText != StringTable.dSq())
                {
                    if (await WebViewScripts.WaitForFunctionCall(webView, StringTable.dSm(), address, OptionWaitTimeout))
                    {
                        if (await WebViewScripts.SelectOption(webView, StringTable.dSm(), address, false))
                        {
                            return Notification.CreateInfo(StringTable.dSn() + address + StringTable.dSR() + itemText + StringTable.nz());
                        }
                    }
                    itemText = null;
                }
            }
            return Notification.CreateSuccess(StringTable.dSn() + address + StringTable.dSr());


        }




        /// <summary>
        /// Selects a fixed option by its fixed value. Failure is reported as Critical and success
        /// as Info.
        /// </summary>
        public static async Task<Notification> CheckLogin(UCWebView2Container webView)
        {

            if (!await WebViewScripts.SelectOption(webView, StringTable.dSS(), StringTable.dSs(), false))

                return Notification.CreateCritical(StringTable.dSt());

            return Notification.CreateInfo(StringTable.dST());


        }




        /// <summary>
        /// InvokeOrFail wraps the whole sequence, so the steps run strictly in order against the
        /// same webView.
        /// </summary>
        public static async Task<Notification> RunSearch(UCWebView2Container webView, string personName, string companyName, string address)
        {
            return await WebViewScripts.InvokeOrFail(async () =>
            {

                // A fixed two-second pause runs before any page check, whatever state the page is
                // in.
                await Task.Delay(2000);
                if (!await WebViewScripts.WaitForMarkers(webView, new string[] { StringTable.GetString23566(), StringTable.GetString23567(), 


                    StringTable.bDQ() }))

                    return Notification.CreateNotice(StringTable.GetString23568());

                await WebViewScripts.CheckPageReady(webView);


                Notification companyResult = await LookupCompany(webView, companyName);

                Console.WriteLine(companyResult.BuildMessage(StringTable.bDN()));
                Notification personResult;
                // The person lookup runs only after a company result that IsHidden. Otherwise a
                // Critical notification stands in for its result, so the combined check below
                // fails.
                if (companyResult.IsHidden())


                    personResult = await LookupPerson(webView, personName);

                else

                    personResult = Notification.CreateCritical(StringTable.GetString23569());

                Console.WriteLine(personResult.BuildMessage(StringTable.bDo()));

                // Runs whatever the first two results were, so its console output is written even
                // when the search is going to stop at the next check.
                Notification listResult = await LookupPersonList(webView, address);
                Console.WriteLine(listResult.BuildMessage(StringTable.bDQ()));
                // All three results must be IsHidden to reach CheckLogin. A single other result
                // ends the search with one Critical notification.
                if (!(companyResult.IsHidden() && personResult.IsHidden() && listResult.IsHidden()))

                    return Notification.CreateCritical(StringTable.GetString23570());


                var loginResult = await CheckLogin(webView);
                Console.WriteLine(loginResult.BuildMessage(StringTable.dSs()));
                return loginResult;


            });



        }







        /// <summary>
        /// Each target is built from a title plus two column strings. The titles are reused as the
        /// console labels in RunSearch, and the person-list title is also one of the page markers
        /// awaited there.
        /// </summary>
        private static readonly ReportBuilder CompanyTarget = ReportBuilder.CreateWithTitleAndColumns(StringTable.bDN(), new string[]
            {StringTable.bDn(), StringTable.bDO()});
        private static readonly ReportBuilder PersonTarget = 


            ReportBuilder.CreateWithTitleAndColumns(StringTable.bDo(), new string[] { StringTable.bDP(), StringTable.bDp() });
        private static readonly ReportBuilder PersonListTarget = ReportBuilder.CreateWithTitleAndColumns(StringTable.bDQ(), new string[] { StringTable.bDq(), StringTable.bDR() });





    }


}
