/*
 * Drives a page-by-page state machine over a WebView2-hosted browser. Each reported URL goes to
 * OpenUrl, which picks a handler from the current page's base address or the URL path. Handlers
 * move the page's Status through Loading, Loaded, Completed, Failed or Aborted and never touch the
 * browser directly. Instead they raise events: navigated asks for a URL, scriptRequested runs a
 * script and reports success, and navigationFailed carries a site label or an empty string.
 * OpenUrl repeats while a handler leaves a different page current.
 */
using System;
using System.Text;
using System.Threading.Tasks;
using GARTARO.WebView2Adapter;
using App.Efrsb.Messages;
using App.Lists;
using App.Resources;
using log4net;

namespace App.Efrsb.CreditorReport
{
    class BrowserNavigator
    {
        static readonly ILog log = LogManager.GetLogger(typeof(BrowserNavigator));
        internal UCWebView2Container webView;
        internal delegate void NavigatedHandler(string url);
        internal delegate void NavigationFailedHandler(string url);
        /// <summary>
        /// The returned task's bool drives the status: true lets a handler advance the page to
        /// Loaded or Completed, while false leaves it at Loading or, in ExecuteAsync, sets Aborted.
        /// </summary>
        internal delegate Task<bool> ScriptRequestedHandler(string script, object[] parameters);
        /// <summary>
        /// The events are private, so subscribers attach and detach only through the Add/Remove
        /// methods, and handlers fire them only through the Raise methods.
        /// </summary>
        private event NavigatedHandler navigated;
        private event NavigationFailedHandler navigationFailed;
        private event ScriptRequestedHandler scriptRequested;

        internal void AddNavigated(NavigatedHandler handler)
        {
            navigated += handler;
        }
        internal void RemoveNavigated(NavigatedHandler handler)
        {
            navigated -= handler;
        }
        internal void AddNavigationFailed(NavigationFailedHandler handler)
        {
            navigationFailed += handler;
        }
        internal void RemoveNavigationFailed(NavigationFailedHandler handler)
        {
            navigationFailed -= handler;
        }
        internal void AddScriptRequested(ScriptRequestedHandler handler)
        {
            scriptRequested += handler;
        }
        internal void RemoveScriptRequested(ScriptRequestedHandler handler)
        {
            scriptRequested -= handler;
        }

        internal void RaiseNavigated(string url)
        {
            navigated?.Invoke(url);
        }
        internal void RaiseNavigationFailed(string url)
        {
            navigationFailed?.Invoke(url);
        }
        /// <summary>
        /// With no subscriber this returns null, and the handlers that await it would throw, so a
        /// script handler must be attached before OpenUrl runs. With several subscribers, a
        /// multicast delegate returns only the last one's task.
        /// </summary>
        internal Task<bool> RaiseScriptRequested(string script, object[] parameters)
        {
            return scriptRequested?.Invoke(script, parameters);
        }

        /// <summary>
        /// Being async void, callers cannot await completion or catch exceptions here. The Uri is
        /// built first, so a malformed url throws before any page state changes.
        /// </summary>
        internal virtual async void OpenUrl(string url, BankruptClient request)
        {
            Uri uri = new Uri(url);
            PageSequence sequence = request.Sequence;
            PageEntry page = sequence.CurrentPage;
            // page is re-read on each pass. If a handler causes the sequence to move on, the loop
            // condition sees a new CurrentPage and runs the same URL against that page.
            do
            {
                page = sequence.CurrentPage;
                // The marker check is case-insensitive through ToLower. A match aborts the current
                // page, logs the URL, the page and the initial page, and then asks for navigation
                // back to the request's base URL.
                if (url.ToLower().Contains(StringTable.BlockedUrlMarker()))
                {
                    page.Status = RegionKind.Aborted;
                    StringBuilder sb = new StringBuilder();
                    sb.Append(StringTable.NavigationErrorHeader());
                    sb.AppendFormat(StringTable.NavigationErrorUrlFormat(), url);
                    sb.AppendFormat(StringTable.NavigationErrorPageFormat(), page?.BaseAddress);
                    sb.AppendFormat(StringTable.NavigationErrorInitialPageFormat(), sequence?.InitialPage?.BaseAddress);
                    sb.Append(StringTable.NavigationErrorFooter());
                    log.Error(sb.ToString());
                    RaiseNavigated(request.BaseUrl());
                }
                else if (page.Status != RegionKind.Aborted)
                {
                    // Branch order matters here. The base-address matches are tested before the
                    // LoadPagePath check on the incoming URL, and a page matching none of them
                    // falls through to HandleHomeAsync.
                    if (page.BaseAddress == StringTable.NavigationPageAddress())
                    {
                        await HandleNavigationAsync(uri, request);
                    }
                    else if (IsSettledState(page))
                    {
                        await ProcessRedirectAsync(uri, request);
                    }
                    else if (page.BaseAddress == StringTable.ResolvePageAddress())
                    {
                        await ResolveAsync(request);
                    }
                    else if (uri.LocalPath.Equals(StringTable.LoadPagePath(), StringComparison.OrdinalIgnoreCase))
                    {
                        await HandleLoadAsync(uri, request);
                    }
                    else if (page.BaseAddress == StringTable.ReloadPageAddress())
                    {
                        await HandleReloadAsync(uri, request);
                    }
                    else
                    {
                        await HandleHomeAsync(uri, request);
                    }
                }
            }
            while (page != sequence.CurrentPage);
        }

        internal bool IsSettledState(PageEntry page)
        {
            return page.BaseAddress == StringTable.RedirectPageAddress() || page.BaseAddress == StringTable.RedirectPageAddressAlt();
        }

        /// <summary>
        /// Works in three steps. First, an exact URL match on a fresh page runs the page's script.
        /// Next, NextPagePath while Loaded requests the next page's URL. Finally, arriving exactly
        /// at that URL while Loaded completes the page.
        /// </summary>
        private async Task HandleNavigationAsync(Uri uri, BankruptClient request)
        {
            PageSequence sequence = request.Sequence;
            PageEntry page = sequence.CurrentPage;
            if (uri.AbsoluteUri == GetPageUrl(page) && page.Status == default(RegionKind))
            {
                page.Status = RegionKind.Loading;
                string script = page.ResolveUrl(LevelCode.Default);
                string[] parameters = sequence.GetResourceNames(request.ResourceFilter);
                // On a false result the page stays at Loading. The fresh-status test above then no
                // longer matches, so the script is not re-run for this page.
                if (await RaiseScriptRequested(script, parameters))
                    page.Status = RegionKind.Loaded;
            }
            else if (uri.LocalPath == StringTable.NextPagePath() && page.Status == RegionKind.Loaded)
            {
                string nextUrl = GetPageUrl(sequence.GetActiveKeys());
                if (!string.IsNullOrEmpty(nextUrl))
                    RaiseNavigated(nextUrl);
            }
            else if (uri.AbsoluteUri == GetPageUrl(sequence.GetActiveKeys()) && page.Status == RegionKind.Loaded)
            {
                // An empty label is raised on completion, while the other exits pass
                // request.GetSiteLabel().
                page.Status = RegionKind.Completed;
                sequence.ApplyToAll();
                RaiseNavigationFailed(string.Empty);
            }
            else
            {
                string hostPath = string.Concat(uri.Host, uri.LocalPath);
                string query = uri.Query;
                // Failed is set only when this path matches and the query carries the marker. The
                // failure event is raised either way.
                if (hostPath == GetPageUrl(page) && query.ToLower().Contains(StringTable.FailedQueryMarker()))
                {
                    page.Status = RegionKind.Failed;
                }
                RaiseNavigationFailed(request.GetSiteLabel());
            }
        }

        private async Task ProcessRedirectAsync(Uri uri, BankruptClient request)
        {
            PageSequence sequence = request.Sequence;
            PageEntry page = sequence.CurrentPage;
            PageEntry next = sequence.GetActiveKeys();
            if (uri.AbsoluteUri == GetPageUrl(page) && page.Status == default(RegionKind))
            {
                page.Status = RegionKind.Loading;
                string script = page.ResolveUrl(LevelCode.Default);
                string[] parameters = sequence.GetResourceNames(request.ResourceFilter);
                if (await RaiseScriptRequested(script, parameters))
                    page.Status = RegionKind.Loaded;
            }
            else
            {
                string currentUrl = uri.AbsoluteUri.ToLower();
                // When there is no active next page, GetPageUrl returns null and ?. keeps it null.
                // IsNullOrEmpty then routes the call to the failure branch.
                string nextUrl = GetPageUrl(next)?.ToLower();
                if (!string.IsNullOrEmpty(nextUrl) && currentUrl.Contains(nextUrl) && page.Status == RegionKind.Loaded)
                {
                    page.Status = RegionKind.Completed;
                    sequence.ApplyToAll();
                    RaiseNavigationFailed(string.Empty);
                }
                else
                {
                    RaiseNavigationFailed(request.GetSiteLabel());
                }
            }
        }

        /// <summary>
        /// The script runs only for a page still at its default status. FinishSequence is called
        /// regardless, so a repeat visit skips straight to finishing.
        /// </summary>
        internal async Task ResolveAsync(BankruptClient request)
        {
            if (request.Sequence.CurrentPage.Status == default(RegionKind))
            {
                await ExecuteAsync(request, LevelCode.Default);
            }
            FinishSequence(request);
        }

        /// <summary>
        /// This path does not use Loaded: success goes directly to Completed and failure to
        /// Aborted. OpenUrl then skips an Aborted page on later visits.
        /// </summary>
        private async Task ExecuteAsync(BankruptClient request, LevelCode target = LevelCode.Default)
        {
            PageSequence sequence = request.Sequence;
            PageEntry page = sequence.CurrentPage;
            page.Status = RegionKind.Loading;
            string script = page.ResolveUrl(target);
            string[] parameters = sequence.GetResourceNames(request.ResourceFilter);
            if (await RaiseScriptRequested(script, parameters))
                page.Status = RegionKind.Completed;
            else
                page.Status = RegionKind.Aborted;
        }

        /// <summary>
        /// ApplyToAll is applied only when an active next page exists. The site-label event is
        /// raised in both cases.
        /// </summary>
        private void FinishSequence(BankruptClient request)
        {
            if (request.Sequence.GetActiveKeys() != null)
            {
                request.Sequence.ApplyToAll();
            }
            RaiseNavigationFailed(request.GetSiteLabel());
        }

        /// <summary>
        /// The navigationFailed event with the site label fires before the script starts, so
        /// subscribers hear of it even when the script later succeeds. Success marks the page
        /// Completed directly.
        /// </summary>
        internal async Task HandleLoadAsync(Uri uri, BankruptClient request)
        {
            PageSequence sequence = request.Sequence;
            PageEntry page = sequence.CurrentPage;
            string pageUrl = GetPageUrl(page).ToLower();
            if (uri.AbsoluteUri.ToLower().Contains(pageUrl) && page.Status == default(RegionKind))
            {
                RaiseNavigationFailed(request.GetSiteLabel());
                page.Status = RegionKind.Loading;
                string script = page.ResolveUrl(LevelCode.Default);
                string[] parameters = sequence.GetResourceNames(request.ResourceFilter);
                if (await RaiseScriptRequested(script, parameters))
                    page.Status = RegionKind.Completed;
            }
            else
            {
                RaiseNavigationFailed(request.GetSiteLabel());
            }
        }

        /// <summary>
        /// Same flow as HandleLoadAsync, for pages at the reload address.
        /// </summary>
        internal async Task HandleReloadAsync(Uri uri, BankruptClient request)
        {
            PageSequence sequence = request.Sequence;
            PageEntry page = sequence.CurrentPage;
            string pageUrl = GetPageUrl(page).ToLower();
            if (uri.AbsoluteUri.ToLower().Contains(pageUrl) && page.Status == default(RegionKind))
            {
                RaiseNavigationFailed(request.GetSiteLabel());
                page.Status = RegionKind.Loading;
                string script = page.ResolveUrl(LevelCode.Default);
                string[] parameters = sequence.GetResourceNames(request.ResourceFilter);
                if (await RaiseScriptRequested(script, parameters))
                    page.Status = RegionKind.Completed;
            }
            else
            {
                RaiseNavigationFailed(request.GetSiteLabel());
            }
        }

        /// <summary>
        /// This is the fallback handler. Its script success stops at Loaded, and the page completes
        /// only when a later URL contains the next active page's URL.
        /// </summary>
        internal async Task HandleHomeAsync(Uri uri, BankruptClient request)
        {
            PageSequence sequence = request.Sequence;
            PageEntry page = sequence.CurrentPage;
            PageEntry next = sequence.GetActiveKeys();
            string pageUrl = GetPageUrl(page).ToLower();
            string currentUrl = uri.AbsoluteUri.ToLower();
            // A missing next page leaves nextUrl null, so the completion branch cannot match and
            // the call falls through to the site-label event.
            string nextUrl = next == null ? null : GetPageUrl(next).ToLower();
            if (currentUrl.Contains(pageUrl) && page.Status == default(RegionKind))
            {
                RaiseNavigationFailed(request.GetSiteLabel());
                page.Status = RegionKind.Loading;
                string script = page.ResolveUrl(LevelCode.Default);
                string[] parameters = sequence.GetResourceNames(request.ResourceFilter);
                if (await RaiseScriptRequested(script, parameters))
                    page.Status = RegionKind.Loaded;
            }
            else if (!string.IsNullOrEmpty(nextUrl) && currentUrl.Contains(nextUrl) && page.Status == RegionKind.Loaded)
            {
                page.Status = RegionKind.Completed;
                sequence.ApplyToAll();
                RaiseNavigationFailed(string.Empty);
            }
            else
            {
                RaiseNavigationFailed(request.GetSiteLabel());
            }
        }

        /// <summary>
        /// StartUrl is preferred, with ScriptName used when StartUrl is null or empty. A null page
        /// yields null, which callers that call ToLower directly on the result do not guard
        /// against.
        /// </summary>
        private string GetPageUrl(PageEntry page)
        {
            if (page != null)
            {
                if (string.IsNullOrEmpty(page.StartUrl))
                    return page.ScriptName;
                return page.StartUrl;
            }
            return null;
        }
    }
}
