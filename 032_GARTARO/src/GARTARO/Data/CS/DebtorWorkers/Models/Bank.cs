/*
 * A bank counterparty whose constructor fixes IsPhysical to false and Type to Bank; ToString
 * returns Name, so lists and combo boxes display the bank's name.
 */
using System;

namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class Bank : Contact
    {
        public Bank()
        {
            IsPhysical = false;
            Type = ContactType.Bank;
        }

        public string Name { get; set; }

        /// <summary>
        /// Банковский Идентификационный Код
        /// </summary>
        public string BIK { get; set; }

        public string CorrespondentAccount { get; set; }

        public string INN { get; set; }

        public string OGRN { get; set; }

        public string KPP { get; set; }

        public string Region { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }
}
