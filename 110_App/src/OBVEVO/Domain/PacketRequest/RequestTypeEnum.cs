namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Every value is explicit; 0 to 35 run without gaps. The calendar works' request kinds follow from 62,
	/// after the numbers DBCommon.RequestTypeEnum gives the forms' own kinds in the same MailOut.type_request.
	/// </summary>
	public enum RequestTypeEnum
	{
		Other = 0,
		Account = 1,
		Transport = 2,
		BankRequest = 3,
		RealEstate = 4,
		SocialInsurance = 5,
		PensionFund = 6,
		Bailiffs = 7,
		GIMS = 8,
		Gostekhnadzor = 9,
		Rosimushchestvo = 10,
		Director = 11,
		NotificationInFederalRegistrationService = 12,
		Debtor = 13,
		EGRN = 14,
		RegistryOffice = 15,
		BTI = 16,
		Rospatent = 17,
		Pawnshop = 18,
		EmploymentService = 19,
		Administration = 20,
		Employer = 21,
		Rostechnadzor = 22,
		Aviation = 23,
		BKI = 24,
		NSIS = 25,
		Regardie = 26,
		UVM = 27,
		EGRUL = 28,
		Depositary = 29,
		SecuritiesRegistrar = 30,
		CKKI = 31,
		PetitionToCourt = 32,
		SFR = 33,
		RequestBeIncludedInRCC = 34,
		EGRN_FULL = 35,
		SB = 62,
		Egrip = 63,
		Rosniidm = 64,
		ZhilisheFL = 65,
		Kommersant = 66,
		ReqForma1 = 67,
		Snils = 68
	}
}
