/*
 * Writes a bank name from a cell onto the bank of a legal person's first bank account, creating
 * the account when there is none and the bank when it is missing. Empty text and natural persons
 * change nothing.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class NameBankFormat : ICellParser
	{
		static public NameBankFormat Instance = new NameBankFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Название банка"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.LegalPerson; }
		}

		public char Id
		{
			get { return '/'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if (txt != "")
			{
				if( em.Type == typeof ( NaturalPerson ) ) return;
				if( ((LegalPerson)em).BankAccounts.Count==0 )
				{
					BankAccount ba = new BankAccount ((ISubject)em);
					// A fresh account may come without a bank, so one is made before its name is
					// set through ILegalPersonName.
					if(ba.Bank == null) ba.Bank = new Bank();
					((ILegalPersonName)ba.Bank).Name = txt;
					((LegalPerson)em).BankAccounts.Add (ba);
				}
				else
				{
					// An account added earlier, for example by the settlement account parser, may
					// still lack a bank.
					if( ((IBankAccount)((LegalPerson)em).BankAccounts[0] ).Bank == null )
						((IBankAccount)((LegalPerson)em).BankAccounts[0] ).Bank = new Bank ();
					((ILegalPersonName)((IBankAccount)((LegalPerson)em).BankAccounts[0] ).Bank).Name = txt;
				}
			}
		}
		#endregion

	}
}
