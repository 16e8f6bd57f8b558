/*
 * Rebuilds the target's bank-account list. The list is cleared first, then each source account
 * becomes a new Mock.BankAccount owned by the target (cast to ISubject) and is filled by
 * BankAccountUtil. A null source list leaves the target with an empty list.
 */
namespace GALRIRIX.Economic.Subjects
{
    class BankAccountedUtil
    {
        public static void CopyFromTo(IBankAccounted srcBankAccounted, IBankAccounted dstBankAccounted)
        {
            dstBankAccounted.BankAccounts.Clear();
            if (srcBankAccounted.BankAccounts != null)
            {
                foreach (IBankAccount bAcc in srcBankAccounted.BankAccounts)
                {
                    IBankAccount newBaAcc = new Mock.BankAccount(dstBankAccounted as ISubject);
                    BankAccountUtil.CopyFromTo(bAcc, newBaAcc);
                    dstBankAccounted.BankAccounts.Add(newBaAcc);
                }
            }
        }
    }
}
