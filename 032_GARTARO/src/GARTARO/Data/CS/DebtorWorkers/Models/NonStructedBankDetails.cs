/*
 * Bank details kept as one free-form Requisites string; the constructor marks IsStructed false.
 */
namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class NonStructedBankDetails : BankDetails
    {
        public NonStructedBankDetails()
        {
            IsStructed = false;
        }
        public string Requisites { get; set; }
    }
}
