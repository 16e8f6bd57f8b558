/*
 * Stores a settlement account number from a cell on a legal person's first bank account, creating
 * and adding the account if there is none; natural persons and empty text are skipped. Text in
 * exponent form is written back as plain digits.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class RSFormat : ICellParser
	{
		static public RSFormat Instance = new RSFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Расчетный счет"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.LegalPerson; }
		}

		public char Id
		{
			get { return '.'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if( txt != "" )
			{
				if( em.Type == typeof ( NaturalPerson ) ) return;

				if( ((LegalPerson)em).BankAccounts.Count==0 )
				{
					BankAccount ba = new BankAccount ((ISubject)em);
					// No bank is created here, unlike the BIK, bank-name and RKC parsers.
					ba.RS = FormatRS (txt);
					((LegalPerson)em).BankAccounts.Add (ba);
				}
				else
				{
					((IBankAccount)((LegalPerson)em).BankAccounts[0] ).RS = FormatRS (txt);
				}
			}
		}
		private string FormatRS (string txt)
		{
			// Only text with an upper-case E that also parses as a number is converted; anything
			// else, a lower-case e included, is stored as is.
			if (ContainsE (txt))
			{
				try{
					return GetRS (txt);
				}
				catch(ArgumentException)
				{ return txt; }
			}
			return txt;
		}
		private bool IsDouble (string str)
		{
			double value = 0;
			return Double.TryParse (str, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out value);
		}
		private bool ContainsE(string txt)
		{
			if( txt.IndexOf ("E") == -1 ) return false;
			return IsDouble (txt);
		}
		private string GetRS (string txt)
		{
			// Commas become dots before parsing, and the "0" format writes a whole number with no
			// exponent: 1.5E+3 gives 1500.
			string num = txt.Replace (",",".");
			double value = 0;
			if( Double.TryParse (num, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out value) )
			{
				return value.ToString ("0");
			}
			else
			{
				throw new ArgumentException ("Расчётный счёт не является числом с экспонентой");
			}
		}
		#endregion
	}
}
