namespace Interop.Elrolor.Controller.MessageActions.Messages.ReceivingCreditorDemand
{
	/// <summary>
	/// LegalEntity is 0, so it is also the default value of an uninitialized field.
	/// </summary>
	public enum CreditorKind
	{
		/// <summary>Юридическое лицо</summary>
		LegalEntity = 0,
		/// <summary>Индивидуальный предприниматель</summary>
		IndividualEntrepreneur = 1,
		/// <summary>Физическое лицо</summary>
		PhysicalPerson = 2,
	}
}
