/*
 * Input for the settings constructor; the form fills Passport on save, and an empty Token turns
 * search off.
 */
using GARTARO.Data.CS.PassportDocument.Forms;
using OBVEVO.Domain.PassportDocument;

namespace GARTARO.Data.CS.PassportDocument.Forms
{
    public class SettingsPassportDocumentForm
    {
        public PassportInfo Passport { get; set; }

        public string Token { get; set; }

        public bool IsShortMode { get; set; }

        public bool SupportIsActive { get; set; }

        public bool ShowFormPassportScanLink { get; set; }

        public string FormPassportScanLinkText { get; set; } 
    }
}
