/*
 * Writes a bank identification code (BIK) from a cell onto the bank of a legal person's first bank
 * account, creating the account and its bank when either is missing. Empty text and natural
 * persons leave the item unchanged.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class BIKFormat : ICellParser
	{
		static public BIKFormat Instance = new BIKFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "БИК"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.LegalPerson; }
		}

		public char Id
		{
			get { return 'Q'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if (txt != "")
			{
				if( em.Type == typeof ( NaturalPerson ) ) return;
				// With no account yet, a new one is built for this subject and added, so later
				// bank columns of the same row fill the same account at index zero.
				if( ((LegalPerson)em).BankAccounts.Count==0 )
				{
					BankAccount ba = new BankAccount ((ISubject)em);
					if(ba.Bank == null) ba.Bank = new Bank();
					ba.Bank.BankInfo.BIK = txt;
					((LegalPerson)em).BankAccounts.Add (ba);
				}
				else
				{
					if( ((IBankAccount)((LegalPerson)em).BankAccounts[0] ).Bank == null )
						((IBankAccount)((LegalPerson)em).BankAccounts[0] ).Bank = new Bank ();
					((IBankAccount)((LegalPerson)em).BankAccounts[0] ).Bank.BankInfo.BIK = txt;
				}
			}
		}
		#endregion

	}
}
