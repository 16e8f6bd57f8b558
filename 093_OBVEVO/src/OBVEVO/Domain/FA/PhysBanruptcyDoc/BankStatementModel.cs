/*
 * Describes bank accounts. Each AccountsModel has a name, a decimal balance and separate lists of
 * incoming and outgoing transactions, and each Transaction carries an amount and a category
 * string. Nothing creates the lists, so Income and Outcome are null until assigned.
 */
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class AccountsModel
    {
        public string AccountName { get => _AccountName; set => _AccountName = value; }
        public decimal Balance { get => _Balance; set => _Balance = value; }
        public List<Transaction> Income { get => _Income; set => _Income = value; }
        public List<Transaction> Outcome { get => _Outcome; set => _Outcome = value; }

        private string _AccountName;
        private decimal _Balance;
        private List<Transaction> _Income;
        private List<Transaction> _Outcome;
    }

    public class Transaction
    {
        public decimal Amount { get => _Amount; set => _Amount = value; }
        public string Category { get => _Category; set => _Category = value; }

        private decimal _Amount;
        private string _Category;
    }
}
