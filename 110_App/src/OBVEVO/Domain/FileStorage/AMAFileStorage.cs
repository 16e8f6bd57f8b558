namespace OBVEVO.Domain.FileStorage
{
	/// <summary>
	/// Values are implicit, from Photo 0 to ProcedureReports 23, and CreditorMeeting is 12. Inserting
	/// a member shifts every later number.
	/// </summary>
	public enum AMAFileStorage
	{
        /// <summary>
        /// The attribute holds the Russian section name. The last two names use underscores where
        /// the other names use spaces.
        /// </summary>
        [AMAFileStorageAttribute("Фотографии")] Photo,
		[AMAFileStorageAttribute("Имущество гражданина")] PersonalItem,
		[AMAFileStorageAttribute("Денежные операции")] AccountTransactions,
		[AMAFileStorageAttribute("Доходы")] Income,
		[AMAFileStorageAttribute("Расходы")] Outcome,
		[AMAFileStorageAttribute("Переносы")] Transfer,
		[AMAFileStorageAttribute("Корреспонденция")] Correspondence,
		[AMAFileStorageAttribute("Входящие")] MailIn,
		[AMAFileStorageAttribute("Исходящие")] MailOut,
		[AMAFileStorageAttribute("Договоры")] Treaty,
		[AMAFileStorageAttribute("Приказы")] Order,
		[AMAFileStorageAttribute("Прочее")] Other,
		// Сообщения
		[AMAFileStorageAttribute("Собрание кредиторов")] CreditorMeeting,
		[AMAFileStorageAttribute("Комитет кредиторов")] CommitteeMeeting,
		[AMAFileStorageAttribute("Собрание дольщиков")] DeveloperMeeting,
		[AMAFileStorageAttribute("Собрание работников")] WorkerMeeting,
		// Отчеты
		[AMAFileStorageAttribute("Отчеты")] Report,
		[AMAFileStorageAttribute("Утвержденные отчеты")] ApprovedReport,
		[AMAFileStorageAttribute("Вложения")] Attachment,
		[AMAFileStorageAttribute("Отчеты_кредиторам")] PacketReport,
		[AMAFileStorageAttribute("Шаблоны_отчетов")] ReportTemplate,
		// The report folder as the AU report preview (temporary copy, default name) and the packet reports name it
		[AMAFileStorageAttribute("Отчеты")] TempReportStore,
		[AMAFileStorageAttribute("Отчеты")] DefaultReportFolder,
		[AMAFileStorageAttribute("Отчеты")] ProcedureReports
	}
}
