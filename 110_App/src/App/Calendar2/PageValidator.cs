/*
 * Checks a target on a page in a WebView2 container and reports the outcome as a Notification.
 * ValidatePageAsync waits for, reads and possibly clicks the shared PageTarget. The background
 * variant first waits for a marker, runs that check, prints the result to the console and maps it
 * to info or critical.
 */
using System;
using System.Threading.Tasks;
using GARTARO.WebView2Adapter;
using App.Efrsb.CreditorReport;
using App.Resources;

namespace App.Calendar2
{
    public static class PageValidator
    {
        public static async Task<Notification> ValidatePageAsync(UCWebView2Container container, string pageUrl)
        {
            // If the target never appears, the result is a success notification rather than an
            // error.
            if (!await WebViewScripts.WaitForTarget(container, PageTarget))
                return Notification.CreateSuccess(StringTable.drv());

            string existingText = await WebViewScripts.LocateTarget(container, PageTarget);

            // Non-blank existing text gives an error carrying the text's length; only an empty
            // target gets clicked with pageUrl.
            if (!string.IsNullOrWhiteSpace(existingText))
                return Notification.CreateError(string.Format(StringTable.drW(), existingText.Length));
            else
                if (!await WebViewScripts.ClickTarget(container, PageTarget, pageUrl, true))
                    return Notification.CreateCritical(StringTable.drw());
                else
                    return Notification.CreateInfo(string.Format(StringTable.drX(), pageUrl.Length));
        }

        static readonly ReportBuilder PageTarget = ReportBuilder.CreateWithTitleAndColumns(StringTable.NI(), new[] { StringTable.bDM(), StringTable.bDm() });
        public static async Task<Notification> ValidatePageInBackgroundAsync(UCWebView2Container container, string pageUrl)
        {
            return await WebViewScripts.InvokeOrFail(async () =>
            {
                if (!await WebViewScripts.WaitForMarkers(container, new[] { StringTable.NI() }))
                    return Notification.CreateNotice(StringTable.GetString23563());

                Notification result = await ValidatePageAsync(container, pageUrl);
                Console.WriteLine(result.BuildMessage(StringTable.GetString23564()));
                // Any result that is not hidden, success included, becomes critical with its text.
                return result.IsHidden() ? Notification.CreateInfo(StringTable.GetString23565()) : Notification.CreateCritical(result.GetText());
            });
        }
    }
}
