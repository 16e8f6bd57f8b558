/*
 * Runs a browser automation sequence. Each navigation is dispatched by the base address of the
 * client's current page to a handler. The handler reads data through ReportReader, runs the
 * matching web-view routine, marks the page Completed, calls ApplyToAll on the sequence and raises
 * a navigation-failed event with an empty string. The status kept on the current page entry
 * (Initial, Loaded, Processing, Completed) is the state shared between calls. The office, report
 * and filter handlers return early when the page is already Completed.
 */
using App.Calendar2;
using App.Efrsb.CreditorReport;
using App.Lists;
using log4net;
using System;
using System.Threading.Tasks;

namespace App.Efrsb.Messages
{
    internal class MessageDispatcher : BrowserNavigator
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(BrowserNavigator));

        /// <summary>
        /// Both getters return null for a null entry, so URL comparisons against it just fail.
        /// </summary>
        private string GetStartUrl(PageEntry data) => data?.StartUrl;

        private string GetScriptName(PageEntry data) => data?.ScriptName;

        /// <summary>
        /// eventId must be an absolute URI string, because RouteMessage builds a Uri from it.
        /// </summary>
        internal override async void OpenUrl(string eventId, BankruptClient instance)
        {
            await this.RouteMessage(eventId, instance);
        }

        /// <summary>
        /// The page checks run in order and the first match wins; a page that matches none is left
        /// untouched. A string that is not an absolute URI throws in the Uri constructor before any
        /// check runs.
        /// </summary>
        private async Task RouteMessage(string eventId, BankruptClient instance)
        {
            var address = new Uri(eventId);
            var eventStatus = instance.Sequence.CurrentPage;
            if (this.IsFinishPage(eventStatus))
            {
                this.CompletePage(instance);
            }
            else if (this.IsSearchPage(eventStatus))
            {
                await this.HandleSearchAsync(address, instance);
            }
            else if (this.IsScenarioPage(eventStatus))
            {
                // After the scenario finishes and ApplyToAll runs, the same address is routed
                // again against whatever page is then current.
                await this.HandleScenarioAsync(address, instance);
                await this.RouteMessage(eventId, instance);
            }
            else if (this.IsValidationPage(eventStatus))
            {
                await this.HandleValidationAsync(address, instance);
                // Same re-dispatch as for scenario pages, after validation has finished.
                await this.RouteMessage(eventId, instance);
            }
            else if (this.IsOfficePage(eventStatus))
            {
                await this.HandleOfficeAsync(address, instance);
            }
            else if (this.IsReportPage(eventStatus))
            {
                await this.HandleReportAsync(address, instance);
            }
            else if (this.IsFilterPage(eventStatus))
            {
                await this.HandleFilterAsync(address, instance);
            }
        }

        /// <summary>
        /// Each page kind is recognised by comparing BaseAddress with fixed identifier strings.
        /// </summary>
        private bool IsFinishPage(PageEntry data) => data.BaseAddress == @"5c0a44c3-f0b9-4150-b47e-59b12fe458bd";

        private bool IsSearchPage(PageEntry data) => data.BaseAddress == @"ef24eeae-af46-45cd-bf65-16ecfc2a7911";

        private bool IsScenarioPage(PageEntry data) => data.BaseAddress == @"89bbb48a-213b-4ae3-9a0f-160a848bbf3d";

        private bool IsValidationPage(PageEntry data) => data.BaseAddress == @"c8c09e77-f69d-4314-96fc-e54f0788a386";

        private bool IsOfficePage(PageEntry data) => data.BaseAddress == @"f37a1d62-bb41-4191-93dc-9719dce5278e";

        private bool IsReportPage(PageEntry data) => data.BaseAddress == @"8543b7d1-6547-43e6-8c35-ce272a4efd4b";

        /// <summary>
        /// Five different base addresses all lead to the same filter handling.
        /// </summary>
        private bool IsFilterPage(PageEntry data) => data.BaseAddress == @"460d1bc7-9ac6-45f8-be10-d74a885b460f" || data.BaseAddress == @"f46fccec-4844-4b67-b462-27e05edcaa52" || data.BaseAddress == @"b6cd514e-6614-4852-97c6-7f24421a6bf7" || data.BaseAddress == @"34019082-b01d-4421-a775-ab3f4af4ff51" || data.BaseAddress == @"71081a1f-f79e-4ee5-b413-143c6575801f";

        /// <summary>
        /// The finish page is marked completed without any web-view work.
        /// </summary>
        private void CompletePage(BankruptClient instance)
        {
            var viewModel = instance.Sequence;
            viewModel.CurrentPage.Status(RegionKind.Completed);
            viewModel.ApplyToAll();
            this.RaiseNavigationFailed(string.Empty);
        }

        private async Task HandleSearchAsync(Uri address, BankruptClient instance)
        {
            var viewModel = instance.Sequence;
            var eventData = viewModel.CurrentPage;
            // First stage: when the start URL loads while the page is Initial, the page moves to
            // Loaded. If a script name is set, Navigated is raised with it.
            if (address.AbsoluteUri == this.GetStartUrl(eventData) && eventData.Status() == RegionKind.Initial)
            {
                eventData.Status(RegionKind.Loaded);
                var datestr = this.GetScriptName(eventData);
                if (!string.IsNullOrEmpty(datestr))
                {
                    this.RaiseNavigated(datestr);
                }
            }
            else if (address.AbsoluteUri == this.GetScriptName(eventData) && eventData.Status() == RegionKind.Loaded)
            {
                eventData.Status(RegionKind.Processing);
                var arbitrationFile = ReportReader.GetTitle(instance);
                var oldArbitrationFile = ReportReader.GetSubtitle(instance);
                var courtHearingDate = ReportReader.GetFooterText(instance);
                await SearchScraper.RunSearch(this.webView, arbitrationFile, oldArbitrationFile, courtHearingDate);
                // The page is completed only after the search has finished.
                eventData.Status(RegionKind.Completed);
                viewModel.ApplyToAll();
                this.RaiseNavigationFailed(string.Empty);
            }
        }

        private async Task HandleScenarioAsync(Uri address, BankruptClient instance)
        {
            var viewModel = instance.Sequence;
            var eventData = viewModel.CurrentPage;
            // The scenario runs with the footer and note values read from the report.
            var arbitrationFile = ReportReader.GetFooter(instance);
            var courtHearingDate = ReportReader.GetNote(instance);
            await WebViewLoader.RunScenario(this.webView, arbitrationFile, courtHearingDate);
            eventData.Status(RegionKind.Completed);
            viewModel.ApplyToAll();
            this.RaiseNavigationFailed(string.Empty);
        }

        private async Task HandleValidationAsync(Uri address, BankruptClient instance)
        {
            var viewModel = instance.Sequence;
            var viewModelEventData = viewModel.CurrentPage;
            var arbitrationFile = ReportReader.GetCaption(instance);
            // The page is marked completed only once background validation has finished.
            await PageValidator.ValidatePageInBackgroundAsync(this.webView, arbitrationFile);
            viewModelEventData.Status(RegionKind.Completed);
            viewModel.ApplyToAll();
            this.RaiseNavigationFailed(string.Empty);
        }

        private async Task HandleOfficeAsync(Uri address, BankruptClient instance)
        {
            var viewModel = instance.Sequence;
            var viewModelEventData = viewModel.CurrentPage;
            // An office page that is already completed is not filled again, so repeated
            // navigations leave it alone.
            if (viewModelEventData.Status() == RegionKind.Completed)
            {
                return;
            }
            var Data = ReportReader.GetRows(instance);
            await OfficeFormAutomation.FillOfficeRecords(this.webView, Data);
            viewModelEventData.Status(RegionKind.Completed);
            viewModel.ApplyToAll();
            this.RaiseNavigationFailed(string.Empty);
        }

        private async Task HandleReportAsync(Uri address, BankruptClient instance)
        {
            var instanceEventInfo = instance.Sequence;
            var statusEventInfo = instanceEventInfo.CurrentPage;
            // A completed report page is skipped, so the report routine runs at most once per
            // page.
            if (statusEventInfo.Status() == RegionKind.Completed)
            {
                return;
            }
            var Data = ReportReader.GetHeader(instance);
            await PageLoader.RunReportAsync(this.webView, Data);
            statusEventInfo.Status(RegionKind.Completed);
            instanceEventInfo.ApplyToAll();
            this.RaiseNavigationFailed(string.Empty);
        }

        private async Task HandleFilterAsync(Uri address, BankruptClient instance)
        {
            var instanceViewModel = instance.Sequence;
            var allEventData = instanceViewModel.CurrentPage;
            // A completed filter page is skipped, so the search filters are applied at most once
            // per page.
            if (allEventData.Status() == RegionKind.Completed)
            {
                return;
            }
            var Data = ReportReader.GetOptions(instance);
            await SearchFilters.RunSearchAsync(this.webView, Data);
            allEventData.Status(RegionKind.Completed);
            instanceViewModel.ApplyToAll();
            this.RaiseNavigationFailed(string.Empty);
        }
    }
}
