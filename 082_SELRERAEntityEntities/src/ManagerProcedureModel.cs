/*
 * Declares a flat record of one procedure's Guid links to its debtor, procedure type, contacts,
 * declarant and owner. It also declares the Section enum that keys ContactModel.GroupedLinks.
 */
namespace SELRERA.Entity.Entities
{
	public class ManagerProcedureModel
	{
		public System.Guid ManProcId { get; set; }
		public System.Guid DebtorId { get; set; }
		
		public string DebtorName { get; set; }
		
		public string ShortProcedureTypeName { get; set; }
		
		public System.Guid ProcedureTypeId { get; set; }
		public System.Guid ContactId { get; set; }
		public System.Guid DeclarantId { get; set; }
		public System.Guid RosreestrId { get; set; }
		public System.Guid NewspaperContactId { get; set; }
		public System.Guid OwnerContactId { get; set; }
	}
	/// <summary>
	/// Members take the values 0 upward in declared order, so inserting or reordering one renumbers
	/// every later member wherever values are stored as integers.
	/// </summary>
	public enum Section
	{
		LinkedProcedure,
		CreditorRegistry,
		CurrentClaim,
		LivingQuarters,
		Debitors,
		Declarants,
		Newspapers,
		Workers,
		ControlPersons,
		MailOut,
		MailIn,
		RosReestr,
		RegistryOwners,
		Ifns,
		LawCourts,
		DeptorAccount
	}

}
