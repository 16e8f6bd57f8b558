/*
 * Plain settings object with settable properties for a case number, an optional start date, a save
 * directory and four boolean switches.
 */
using GARTARO.Domain;
using System;

namespace OBVEVO.CaseBook
{
    public class DownloadSettings
    {
        public DateTime? FromDate { get; set; }

        public string SaveDirectory { get; set; }

        public string CaseNo { get; set; }
        
        public bool ShouldDownloadClaims { get; set; }

        public bool SkipClaimsWithoutINNOGRN { get; set; }

        public bool GetCourtDates { get; set; }

        public bool SaveCourtDocs { get; set; }
    }
}
