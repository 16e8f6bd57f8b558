/*
 * Copies an account's Bank, Note and RS values onto another existing account.
 */
namespace GALRIRIX.Economic.Subjects
{
    class BankAccountUtil
    {
        public static void CopyFromTo(IBankAccount bSrc, IBankAccount bDst)
        {
            bDst.Bank = bSrc.Bank;
            bDst.Note = bSrc.Note;
            bDst.RS = bSrc.RS;
        }
    }
}
