/*
 * Models for signing requests and manifests. SignRequestItem holds request ids and parallel _h and
 * _m fields for bodies and signatures, plus thumbprint and TimeSignature strings. PackageManifest,
 * AnswerManifest and DeliveredManifest each carry a type string, a TimeCreated string and a files
 * array of PackageManifestFile name/sha256 pairs. They differ in which party and case fields they
 * add. Property names serialize exactly as written, in mixed case.
 */
using log4net;

namespace valvinia.evrono.Models
{
    public class SignRequestItem
    {
        /// <summary>
        /// The three int ids default to 0 when absent.
        /// </summary>
        public int id_request { get; set; }
        public int id_trbody_h { get; set; }
        public int id_trbody_m { get; set; }
        public string guid_ticket { get; set; }
        public string guid_postcard { get; set; }
        public string package_guid { get; set; }
        public string code_tside { get; set; }
        public string document { get; set; }
        public string correspondent { get; set; }
        public string inn_correspondent { get; set; }
        public string inn_signer { get; set; }
        public string debtor { get; set; }
        public string date { get; set; }
        /// <summary>
        /// body_h goes with sig_h and body_m with sig_m. Each pair is stored as strings.
        /// </summary>
        public string body_h { get; set; }
        public string body_m { get; set; }
        public string sig_h { get; set; }
        public string sig_m { get; set; }
        public string thumbprint { get; set; }
        public string TimeSignature { get; set; }
    }

    /// <summary>
    /// Lists files only by name and sha256. The hash format is whatever the writer put in that
    /// string.
    /// </summary>
    public class PackageManifest
    {
        public string type { get; set; }
        public string guid_ticket { get; set; }
        public string TimeCreated { get; set; }
        public PackageManifestFile[] files { get; set; }
    }

    public class PackageManifestFile
    {
        public string name { get; set; }
        public string sha256 { get; set; }
    }

    /// <summary>
    /// Adds sender, receiver and debtor names alongside their INNs, and keys on guid_postcard.
    /// </summary>
    public class AnswerManifest
    {
        public string type { get; set; }
        public string guid_postcard { get; set; }
        public string SenderINN { get; set; }
        public string SenderName { get; set; }
        public string ReceiverINN { get; set; }
        public string ReceiverName { get; set; }
        public string DebtorINN { get; set; }
        public string DebtorName { get; set; }
        public string CaseNumber { get; set; }
        public string TimeCreated { get; set; }
        public PackageManifestFile[] files { get; set; }
    }

    /// <summary>
    /// Like AnswerManifest, but with a Batch field and without sender or receiver names.
    /// </summary>
    public class DeliveredManifest
    {
        public string type { get; set; }
        public string Batch { get; set; }
        public string guid_postcard { get; set; }
        public string SenderINN { get; set; }
        public string ReceiverINN { get; set; }
        public string DebtorINN { get; set; }
        public string DebtorName { get; set; }
        public string CaseNumber { get; set; }
        public string TimeCreated { get; set; }
        public PackageManifestFile[] files { get; set; }
    }
}
