/*
 * Describes one account by name and balance, with lists of incoming and outgoing transactions.
 * Each transaction is an amount plus a category string.
 */
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class AccountsModel
    {
        public String AccountName { get; set; }
        public decimal Balance { get; set; }

        public List<Transaction> Income { get; set; }
        public List<Transaction> Outcome { get; set; }
    }
    
    public class Transaction
    {
        public decimal Amount { get; set; }
        public String Category { get; set; }
    }
}
