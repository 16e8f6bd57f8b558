using System;

namespace jalrotra.ext
{
    /// <summary>
    /// One certificate of the user's store as the certificate chooser lists it (filled by
    /// certificates.GetCertificatesList).
    /// </summary>
    public class CertSelect
    {
        public string Name { get; set; }
        public string Issue { get; set; }
        public string Inn { get; set; }
        public string Thumbprint { get; set; }
        public string SN { get; set; }
        public string Gost { get; set; }
        public bool GostFlag { get; set; }
        public string Key { get; set; }
        public bool KeyFlag { get; set; }
        public DateTime TimeFrom { get; set; }
        public bool TimeFromFlag { get; set; }
        public DateTime TimeTill { get; set; }
        public bool TimeTillFlag { get; set; }
        public string DateDayTill { get; set; }
        public bool IsBad { get; set; }
    }
}
