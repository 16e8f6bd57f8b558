/*
 * Writes the RKC name from a cell onto the bank of a legal person's first bank account, creating
 * the account and its bank when either is missing. Empty text and natural persons change nothing.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class RKCFormat : ICellParser
	{
		static public RKCFormat Instance = new RKCFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Название РКЦ"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.LegalPerson; }
		}

		public char Id
		{
			get { return 'W'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if (txt != "")
			{
				if( em.Type == typeof ( NaturalPerson ) ) return;
				// With no account yet, a new one is built for this subject and added, so other
				// bank columns of the row later reach it at index zero.
				if( ((LegalPerson)em).BankAccounts.Count==0 )
				{
					BankAccount ba = new BankAccount ((ISubject)em);
					if(ba.Bank == null) ba.Bank = new Bank();
					ba.Bank.BankInfo.RKC = txt;
					((LegalPerson)em).BankAccounts.Add (ba);
				}
				else
				{
					if( ((IBankAccount)((LegalPerson)em).BankAccounts[0] ).Bank == null )
						((IBankAccount)((LegalPerson)em).BankAccounts[0] ).Bank = new Bank ();
					((IBankAccount)((LegalPerson)em).BankAccounts[0] ).Bank.BankInfo.RKC = txt;
				}
			}
		}
		#endregion

	}
}
