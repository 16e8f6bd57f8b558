/*
 * Short debtor summary: an identifier, full and short names, and the INN, OGRN and SNILS codes,
 * all freely settable.
 */
using System;

namespace OBVEVO.Domain.Debtor
{
    public class DebtorInfo
    {
        public Guid ID { get; set; }
        public string FullName { get; set; }
        public string INN { get; set; }
        public string OGRN { get; set; }
        public string SNILS { get; set; }
        public string ShortName { get; set; }
    }
}
