/*
 * Plain record of one item sale: name, date, contract number, double amount and mortgagee
 * ownership with its name.
 */
using System;

namespace OBVEVO.Domain.ItemList
{
    public class ItemListSoldInfo
    {
        public string NameItem { get; set; }

        public DateTime DateSold { get; set; }

        public string ContractNumber { get; set; }

        public double Summ { get; set; }

        public bool OwnedByMortgagee { get; set; }

        public string MortgageeName { get; set; }
    }
}
