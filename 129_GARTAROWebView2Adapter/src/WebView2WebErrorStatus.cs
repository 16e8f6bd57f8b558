namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Код ошибки загрузки страницы: the numbers of Microsoft.Web.WebView2.Core.CoreWebView2WebErrorStatus,
    /// so NavigationCompletedEventArgs converts by number; the Web* names are the same states under other names.
    /// </summary>
    public enum WebView2WebErrorStatus
    {
        Unknown = 0,
        CertificateCommonNameIsIncorrect = 1,
        CertificateExpired = 2,
        ClientCertificateContainsErrors = 3,
        CertificateRevoked = 4,
        CertificateIsInvalid = 5,
        ServerUnreachable = 6,
        Timeout = 7,
        ErrorHttpInvalidServerResponse = 8,
        ConnectionAborted = 9,
        ConnectionReset = 10,
        Disconnected = 11,
        CannotConnect = 12,
        HostNameNotResolved = 13,
        OperationCanceled = 14,
        RedirectFailed = 15,
        UnexpectedError = 16,
        ValidAuthenticationCredentialsRequired = 17,
        ValidProxyAuthenticationRequired = 18,
        /// <summary>
        /// No WebView2 status has this number, so the conversion never gives it.
        /// </summary>
        OK = -1,
        WebErrorStatusSuccess = OK,
        WebErrorStatusUnknown = Unknown,
        WebErrorStatusCannotConnect = CannotConnect
    }
}
