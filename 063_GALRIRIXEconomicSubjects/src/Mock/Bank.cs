/*
 * In-memory bank: a legal person that also carries bank details.
 */
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.Lists;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Mock
{
 /// <summary>
 /// Summary description for Bank.
 /// </summary>
 public class Bank : LegalPerson, IBank
 {
  public Bank()
  {
  }

  public Bank(string aName, string aShortName) : base(aName, aShortName)
  {
  }

  #region IBank Members
  private BankInfo bankInfo;
  public IBankInfo BankInfo
  {
   get
   {
    // Created on first read, and the same instance is returned afterwards.
    if (bankInfo == null)
     bankInfo = new BankInfo();
    return bankInfo;
   }
  }
  #endregion
 }
}
