namespace GARTARO.EFRSB.DB.Models
{
	/// <summary>
	/// Values are stored as Int16 in item_type, so members must stay within short range.
	/// </summary>
	public enum ItemType : short
	{
		/// <summary>
		/// Zero means no item type.
		/// </summary>
		None = 0,
		ProcedureProperty = 1,      // Опись имущества
		CreditorsMeeting = 2,      // Собрание кредиторов
		CreditorsCommittee = 3,      // Комитет кредиторов
		WorkersMeeting = 4,      // Собрание работников
		BuildingsMeeting = 5,      // Собрание владельцев зданий
		CreditorClaim = 6,      // Требование кредитора
		ACAPStatement = 7,      // Заявление об установлении требований, удовлетворяемых за счет собственного имущества застройщика
		ProcedureFinish = 8       // Публикации: Сообщение о прекращении дела о банкротстве
	}
}
