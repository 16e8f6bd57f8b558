/*
 * Holds the data for the account operations panel: an AccountDS dataset and a list of
 * SelectionInfo items, exposed through plain get/set properties with no checks, so either may be
 * null.
 */
using OBVEVO.Data;
using System.Collections.Generic;

namespace GARTARO.Data.CS.AccountTransaction.Models
{
    // Модель для панели операций по счету
    public class AccountTransactionModel
    {
        private AccountDS _AccDS;        
        private List<BankruptcyEstate.SelectionCollateralProperty.SelectionInfo> _selectionList;

        public AccountDS AccDS
        {
            get { return _AccDS; }
            set { _AccDS = value; }
        }        
        public List<BankruptcyEstate.SelectionCollateralProperty.SelectionInfo> SelectionList
        {
            get { return _selectionList; }
            set { _selectionList = value; }
        }
    }
}
