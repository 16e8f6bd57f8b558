/*
 * Declares two enums whose members carry Russian display texts through the ArbitrManagerUiText and
 * CourtDecisionUiText attributes: kinds of arbitration manager and kinds of court decision. In
 * ArbitrManagerType each acting member is its base member plus one, e.g. Temporary 5 and
 * ActingTemporary 6, with the ten values running from 1 to 10. None is 0 in both enums and carries
 * no text attribute. Every member has an explicit number, so reordering members does not change
 * any value.
 */
namespace Interop.Elrolor.Controller.MessageActions.Messages.ArbitralDecree
{
	/// <summary>
	/// Вид арбитражного управляющего (КУ, временный, внешний и пр.)
	/// </summary>
	public enum ArbitrManagerType
	{
		/// <summary>Не указано</summary>
		None = 0,
		/// <summary>Административный управляющий</summary>
		[ArbitrManagerUiText("Административный управляющий")]
		Administrative = 1,
		/// <summary>Исполняющий обязанности административного управляющего</summary>
		[ArbitrManagerUiText("Исполняющий обязанности административного управляющего")]
		ActingAdministrative = 2,
		/// <summary>Внешний управляющий</summary>
		[ArbitrManagerUiText("Внешний управляющий")]
		External = 3,
		/// <summary>Исполняющий обязанности внешнего управляющего</summary>
		[ArbitrManagerUiText("Исполняющий обязанности внешнего управляющего")]
		ActingExternal = 4,
		/// <summary>Временный управляющий</summary>
		[ArbitrManagerUiText("Временный управляющий")]
		Temporary = 5,
		/// <summary>Исполняющий обязанности временного управляющего</summary>
		[ArbitrManagerUiText("Исполняющий обязанности временного управляющего")]
		ActingTemporary = 6,
		/// <summary>Конкурсный управляющий</summary>
		[ArbitrManagerUiText("Конкурсный управляющий")]
		Competitive = 7,
		/// <summary>Исполняющий обязанности конкурсного управляющего</summary>
		[ArbitrManagerUiText("Исполняющий обязанности конкурсного управляющего")]
		ActingCompetitive = 8,
		/// <summary>Финансовый управляющий</summary>
		[ArbitrManagerUiText("Финансовый управляющий")]
		Financial = 9,
		/// <summary>Исполняющий обязанности финансового управляющего</summary>
		[ArbitrManagerUiText("Исполняющий обязанности финансового управляющего")]
		ActingFinancial = 10
	}

	/// <summary>
	/// Members run from 1 to 24 with no gaps; 1–18 are general decisions and 19–24 concern
	/// individuals, as the embedded comment marks.
	/// </summary>
	public enum CourtDecisionType
	{
		/// <summary>
		/// The only member of this enum without a text attribute.
		/// </summary>
		None = 0,
		/// <summary>
		/// The same texts appear in ArbitralDecreeType under other numbers, e.g. this text is 1
		/// here and 11 there, so casting between the two enums does not keep the meaning.
		/// </summary>
		[CourtDecisionUiText("о введении наблюдения")]
		ObservationIntroduction = 1,
		[CourtDecisionUiText("о признании должника банкротом и открытии конкурсного производства")]
		BankruptcyAndCompetitiveProceedings = 2,
		[CourtDecisionUiText("о введении внешнего управления")]
		ExternalManagementIntroduction = 3,
		[CourtDecisionUiText("о введении финансового оздоровления")]
		FinancialRehabilitationIntroduction = 4,
		/// <summary>
		/// This text is 5 here but 29 in ArbitralDecreeType, another case where the numbers of the
		/// two enums differ.
		/// </summary>
		[CourtDecisionUiText("о продлении срока процедуры")]
		ProcedureTermExtension = 5,
		[CourtDecisionUiText("об изменении судебного акта")]
		JudicialActAmendment = 6,
		[CourtDecisionUiText("об отмене судебного акта")]
		JudicialActRevocation = 7,
		[CourtDecisionUiText("о возобновлении производства по делу о несостоятельности (банкротстве)")]
		BankruptcyProceedingsResumption = 8,
		[CourtDecisionUiText("об утверждении арбитражного управляющего")]
		ArbitrationManagerApproval = 9,
		[CourtDecisionUiText("об освобождении или отстранении арбитражного управляющего")]
		ArbitrationManagerRelease = 10,
		[CourtDecisionUiText("о признании действий (бездействий) арбитражного управляющего незаконными")]
		ArbitrationManagerActionsIllegal = 11,
		[CourtDecisionUiText("о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей")]
		ArbitrationManagerDamages = 12,
		[CourtDecisionUiText("о применении при банкротстве должника правил параграфа «Банкротство застройщиков»")]
		DeveloperBankruptcyRules = 13,
		[CourtDecisionUiText("о передаче дела на рассмотрение другого арбитражного суда")]
		CaseTransfer = 14,
		[CourtDecisionUiText("о прекращении производства по делу")]
		ProceedingsTermination = 15,
		[CourtDecisionUiText("об отказе в признании должника банкротом")]
		BankruptcyRefusal = 16,
		[CourtDecisionUiText("о завершении конкурсного производства")]
		CompetitiveProceedingsCompletion = 17,
		/// <summary>
		/// Other sits at 18, between the general and the individual decisions, so it is not the
		/// last value.
		/// </summary>
		[CourtDecisionUiText("Другие судебные акты")]
		Other = 18,

		// физ.лица
		[CourtDecisionUiText("о признании обоснованным заявления о признании гражданина банкротом и введении реструктуризации его долгов")]
		IndividualRestructuringIntroduction = 19,
		[CourtDecisionUiText("о признании гражданина банкротом и введении реализации имущества гражданина")]
		IndividualBankruptcyAndSaleOfProperty = 20,
		[CourtDecisionUiText("об утверждении плана реструктуризации долгов гражданина")]
		IndividualRestructuringPlanApproval = 21,
		[CourtDecisionUiText("о неприменении в отношении гражданина правила об освобождении от исполнения обязательств")]
		IndividualNonDischargeFromObligations = 22,
		[CourtDecisionUiText("о завершении реструктуризации долгов гражданина")]
		IndividualRestructuringCompletion = 23,
		/// <summary>
		/// The highest value is 24. ArbitralDecreeType also lists texts with no member here:
		/// voluntary-arrangement approval and repeal, and third parties' intent to settle the
		/// debtor's obligations.
		/// </summary>
		[CourtDecisionUiText("о завершении реализации имущества гражданина")]
		IndividualSaleOfPropertyCompletion = 24
	}
}
