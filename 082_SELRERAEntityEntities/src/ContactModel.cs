/*
 * Holds one contact's name, addresses, phones, bank details, passport details and registration
 * codes as settable properties, plus a list of linked strings grouped by Section. IsIndividual is
 * worked out from TypeId on every read rather than stored. Clone gives a shallow copy, so a copy
 * shares its GroupedLinks list with the contact it came from.
 */
using System.Collections.Generic;
using System.Linq;

namespace SELRERA.Entity.Entities
{
	public class ContactModel : System.ICloneable
	{
		/// <summary>
		/// The fixed Guid is parsed again on each access. A null TypeId never equals it, so a
		/// contact with no type reads as not individual.
		/// </summary>
		public bool IsIndividual => TypeId == System.Guid.Parse("00000001-0000-0000-0000-000000000000");
		public System.Guid ContactId { get; set; }
		public System.Guid? TypeId { get; set; }
		public string TypeName { get; set; }
		public string CategoryName { get; set; }
		public string FirstName { get; set; }
		public string LastName { get; set; }
		public string MiddleName { get; set; }
		public bool Sex { get; set; }
		public string PostIndex { get; set; }
		public string Region1 { get; set; }
		public string City { get; set; }
		public string AAddress { get; set; }
		public string PhoneCode { get; set; }
		public string Phone { get; set; }
		public string Celphone { get; set; }
		public string Fax { get; set; }
		public string Description { get; set; }
		public string INN { get; set; }
		public string KPP { get; set; }
		public string BankName { get; set; }
		public string BankBik { get; set; }
		public string BankKorrschet { get; set; }
		public string BankSchet { get; set; }
		public bool IsAccredited { get; set; }
		public string OGRN { get; set; }
		public System.Guid? Author { get; set; }
		public string BankBranchName { get; set; }
		public string BankLicSchet { get; set; }
		public bool BankIsStructured { get; set; }
		public string BankRequisites { get; set; }
		public System.Guid? SyncId { get; set; }
		public string PostIndex2 { get; set; }
		public string Region2 { get; set; }
		public string City2 { get; set; }
		public string AAddress2 { get; set; }
		public string Email { get; set; }
		public System.Guid? PassportId { get; set; }
		public string PassportSeries { get; set; }
		public string PassportNumber { get; set; }
		public string PassportGiven { get; set; }
		public System.Guid? AccountContactId { get; set; }
		public string Director { get; set; }

		/// <summary>
		/// Each grouping keys a set of strings by one Section value, and the list is null until it
		/// is assigned.
		/// </summary>
		public List<IGrouping<Section, string>> GroupedLinks { get; set; }
		/// <summary>
		/// The explicit false matches the bool default, so a new or cloned model starts with the
		/// flag unset unless it is copied from a source that set it.
		/// </summary>
		public bool ExtraInfoLoaded { get; set; } = false;
		public string ShortName { get; set; }

		/// <summary>
		/// MemberwiseClone copies each field, so value and Guid? fields become independent.
		/// GroupedLinks stays the same list object in both copies, so adding or removing groups
		/// through one is seen through the other.
		/// </summary>
		public object Clone()
		{
			return MemberwiseClone();
		}
	}
}
