/*
 * The submission body: one debtor plus debts keyed by Guid, which Json.NET writes under the
 * Cyrillic DataMember names.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Interop.Mimelio.DebtorAnalytics.Model
{
    [DataContract]
    public class DebitorAnalyticsRequest
    {
        /// <summary>
        /// A new instance starts with empty-string debtor fields and an empty debt dictionary, so
        /// none of them are serialized as null.
        /// </summary>
        public DebitorAnalyticsRequest()
        {
            Debtor = new Debtor
            {
                Inn = string.Empty,
                Ogrn = string.Empty,
                FullName = string.Empty,
                Snils = string.Empty
            };
            DebtList = new Dictionary<Guid, DebtData>();
        }

        [DataMember(Name = "долгодержатель")]
        public Debtor Debtor { get; set; }

        [DataMember(Name = "задолженности")]
        public IDictionary<Guid, DebtData> DebtList { get; set; }
    }
}
