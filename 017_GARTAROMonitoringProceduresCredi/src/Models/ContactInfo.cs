/*
 * A creditor contact whose short display name is the explicitly set value if there is one, and
 * otherwise depends on TypeId.
 */
using System;

namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    public class ContactInfo : Fio
    {
        private readonly Guid personalGuid = new Guid("{00000001-0000-0000-0000-000000000000}");
        private string _shortname;
        /// <summary>
        /// Hides Fio.Shortname rather than overriding it, so code holding a Fio reference gets the
        /// base abbreviation. Here, a TypeId equal to personalGuid gives the abbreviated name, and
        /// any other type gives the last name alone.
        /// </summary>
        public new string Shortname
        {
            get
            {
                if(!string.IsNullOrEmpty(_shortname))
                    return _shortname;
                else
                    return TypeId == personalGuid ? base.Shortname : LastName;
            }
            set => _shortname = value;
        }
        public Guid TypeId { get; set; }
    }
}
