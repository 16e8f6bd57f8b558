/*
 * Holds one report section, or one child line under a section, for ContractReport: display texts,
 * a cost amount, its dated payments and any child groups. GetCaption turns a numeric kind and
 * state into the section's caption text, adding a suffix from GetStateSuffix for some kinds.
 */
using System.Collections.Generic;
using App.Data5;
using App.Resources;

namespace App.Reports
{
    public class ReportGroup : IRowData
    {
		#region Fields

		private string name;
		private string reference;
		private string inn;
		private string ogrn;
		private string bankDetails;
		private decimal amount;


		#endregion Fields



		#region Properties

		public string Name
		{
			get { return name; }
			set { name = value; }
		}

		public string Reference
		{
			get { return reference; }
			set { reference = value; }
		}

		public string Inn
		{
			get { return inn; }
			set { inn = value; }
		}

		public string Ogrn
		{
			get { return ogrn; }
			set { ogrn = value; }
		}

		public string BankDetails
		{
			get { return bankDetails; }
			set { bankDetails = value; }
		}

		public decimal Amount
		{
			get { return amount; }
			set { amount = value; }
		}

		public List<PaymentEntry> Payments
		{
			get { return payments; }
			set { payments = value; }
		}

		public List<ReportGroup> Children
		{
			get { return children; }
			set { children = value; }
		}

		#endregion Properties


		/// <summary>
		/// Returns five values in a fixed order: name, reference, bank details, amount and the
		/// payment list; Inn, Ogrn and Children are left out.
		/// </summary>
		public object[] FirstName()
		{
			return new object[] { Name, Reference, BankDetails, Amount, Payments };
		}

		/// <summary>
		/// When alternate is true, kind 10 and kind 3 take captions with a state suffix before the
		/// switch is reached. Example: (3, 2, true) gives the bankrupt caption plus the state-2
		/// suffix, while (3, 2, false) gives the disqualified caption plus the same suffix. Kind 10
		/// without alternate, and any unlisted kind, give an empty string.
		/// </summary>
		public static string GetCaption(int kind, int state = 0, bool alternate = false)
		{
			if (alternate)
			{
				if (kind == 10)
				{
					return StringTable.DisqualifiedDebtorCaption + GetStateSuffix(state);
				}
				else if (kind == 3)
				{
					return StringTable.BankruptDebtorCaption + GetStateSuffix(state);
				}
			}

			switch (kind)
			{
				case 11:
					return StringTable.DebtorCaption;
				case 12:
					return StringTable.QualificationDebtorCaption;
				case 13:
					return StringTable.DisqualifiedDebtorCaption;
				case 14:
					return StringTable.BankruptDebtorCaption;
				case 15:
					return StringTable.DeadDebtorCaption;
				case 1:
					return StringTable.DebtorCaption;
				case 2:
					return StringTable.QualificationDebtorCaption;
				case 3:
					return StringTable.DisqualifiedDebtorCaption + GetStateSuffix(state);
				case 41:
					return StringTable.CreditorsCommitteeCaption;
				case 42:
					return StringTable.CreditorsFunctionalCommitteeCaption;
				case 43:
					return StringTable.CreditorsCommitteeManagerCaption + GetStateSuffix(state);
				case 44:
					return StringTable.CreditorsFunctionalCommitteeManagerCaption + GetStateSuffix(state);
				// Kind 50 appends an appraiser caption for states 1 to 4; any other state leaves
				// the system arbitrator caption alone.
				case 50:
					string appendedValue = string.Empty;
					switch (state)
					{
						case 1:
							appendedValue = StringTable.AppraiserCaption;
							break;
						case 2:
							appendedValue = StringTable.ArbitrationAppraiserCaption;
							break;
						case 3:
							appendedValue = StringTable.MembershipAppraiserCaption;
							break;
						case 4:
							appendedValue = StringTable.OtherAppraiserCaption;
							break;
					}
					return StringTable.SystemArbitratorCaption + appendedValue;
				default:
					return string.Empty;
			}
		}

		/// <summary>
		/// States 1 to 4 map to event-type texts; any other state adds nothing.
		/// </summary>
		private static string GetStateSuffix(int state)
		{
			switch (state)
			{
				case 1:
					return StringTable.BankruptEventType;
				case 2:
					return StringTable.AyCaseEventType;
				case 3:
					return StringTable.OtherInfoEventType;
				case 4:
					return StringTable.UnknownEventType;
				default:
					return string.Empty;
			}
		}


		#region Fields

		/// <summary>
		/// Both lists start empty when the object is created, so callers can add to Payments and
		/// Children without creating them first.
		/// </summary>
		private List<PaymentEntry> payments = new List<PaymentEntry>();
		private List<ReportGroup> children = new List<ReportGroup>();
		#endregion Fields
	}
}
