/*
 * Holds report metadata, namely name, code, kind, owner, region, period, status and an active
 * flag, as private fields exposed only through Get/Set method pairs that store and return values
 * with no validation.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System.Web;
using System.Xml.Serialization;

namespace Reports2
{
    public class ReportDetails
    {

        private string name;

        private string code;

        private string kind;

        private string owner;

        /// <summary>
        /// Defaults to false, so a report counts as inactive until SetIsActive(true) is called; the
        /// string fields start as null.
        /// </summary>
        private bool isActive;

        private string region;

        private string period;

        private string status;

        public string GetName()
        {
            return this.name;
        }

        public void SetName(string value)
        {
            this.name = value;
        }

        public string GetCode()
        {
            return this.code;
        }

        /// <summary>
        /// Code is a string here, unlike the int code in OperationRecord, so a value such as "007"
        /// keeps its leading zeros and non-digit text is kept as given.
        /// </summary>
        public void SetCode(string value)
        {
            this.code = value;
        }

        public string GetKind()
        {
            return this.kind;
        }

        public void SetKind(string value)
        {
            this.kind = value;
        }

        public string GetOwner()
        {
            return this.owner;
        }

        public void SetOwner(string value)
        {
            this.owner = value;
        }

        public bool GetIsActive()
        {
            return this.isActive;
        }

        public void SetIsActive(bool value)
        {
            this.isActive = value;
        }

        public string GetRegion()
        {
            return this.region;
        }

        public void SetRegion(string value)
        {
            this.region = value;
        }

        public string GetPeriod()
        {
            return this.period;
        }

        public void SetPeriod(string value)
        {
            this.period = value;
        }

        public string GetStatus()
        {
            return this.status;
        }

        /// <summary>
        /// Any string, including null or empty, is accepted; no set of allowed status values is
        /// enforced.
        /// </summary>
        public void SetStatus(string value)
        {
            this.status = value;
        }
    }

}
