/*
 * Extends ManagerInfo with Galtenor account email, domain and password, two offer-permission flags
 * and an Inn string; it holds data only, with no logic.
 */
using System;
using GARTARO.Domain;

namespace OBVEVO.CaseBook
{
    public class DataTransferManagerInfo : ManagerInfo
    {
        public string GaltenorEmail { get; set; }
        public string GaltenorDomain { get; set; }
        public string GaltenorPassword { get; set; }
        public Boolean AllowDatamartOffert { get; set; }
        public Boolean AllowGaltenorOffert { get; set; }

        public string Inn { get; set; }
        
    }
}
