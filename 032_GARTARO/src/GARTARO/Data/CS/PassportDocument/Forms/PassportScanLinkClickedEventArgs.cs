/*
 * Scan-link state that handlers may change; the form reads it back after raising the event.
 */
using System;

namespace GARTARO.Data.CS.PassportDocument.Forms
{
    public class PassportScanLinkClickedEventArgs : EventArgs
    {
        public bool ShowFormPassportScanLink { get; set; }
        public string FormPassportScanLinkText { get; set; }
    }
}
