/*
 * Defines the column parsers used to import economic subjects (people and organizations) from
 * table cells. Each parser is a shared singleton that reports a display name, a one-character Id
 * and a target kind from OutType. Its ParseToItem copies one cell's text into the matching
 * property of the item being built. Predefined gathers the parsers into named group arrays,
 * registers them by Id in its static constructor, and passes the groups to the table through
 * PrepTableParsers. Lookups by Id go through StaticFindParserById, which makes a fresh
 * custom-field parser for 'G'.
 */
namespace GALRIRIX.Economic.Subjects.Import {
	using System;
	using System.Collections;
	using System.Text.RegularExpressions;
	using System.Collections.Generic;
	using GALRIRIX.Economic.Import;
	using GALRIRIX.Economic.Subjects.Mock;
	// формы параметров обработки
	public class Predefined: PredefinedBase {
		/// <summary>
		/// Created on the first read of Instance and reused after that.
		/// </summary>
		private static Predefined _instance;
		/// <summary>
		/// Maps each registered parser's Id char, boxed as the key, to its singleton. The static
		/// constructor fills it once and StaticFindParserById reads it.
		/// </summary>
		private static Hashtable _parsers_by_Ids = new Hashtable();
		/// <summary>
		/// The group arrays hold shared singleton instances, so one parser object can sit in
		/// several arrays. For example, AddressLineFormat, ProvinceFormat, CityFormat and
		/// ZipCodeFormat appear in both AddressShortParsers and AddressParsers.
		/// </summary>
		public static ICellParser[] UsualParsers = new ICellParser[] {NameFormat.Instance, ShortNameFormat.Instance, NameToFormat.Instance, EmailFormat.Instance, NoteFormat.Instance, PhoneFormat.Instance};
		public static ICellParser[] NamesParsers = new ICellParser[] {LastNameFormat.Instance, FirstNameFormat.Instance, MiddleNameFormat.Instance};
		/// <summary>
		/// Within this class, AddressShortParsers and RussianTaxInfoShortParsers are neither listed
		/// in PrepTableParsers nor looped over in the static constructor. Their members are
		/// reachable by Id only because AddressParsers and RussianTaxInfoParsers repeat them.
		/// </summary>
		public static ICellParser[] AddressShortParsers = new ICellParser[]{ZipCodeFormat.Instance, ProvinceFormat.Instance, CityFormat.Instance, AddressLineFormat.Instance};
		public static ICellParser[] AddressParsers = new ICellParser[]{AddressLineFormat.Instance, ProvinceFormat.Instance, CityFormat.Instance, ZipCodeFormat.Instance, StreetFormat.Instance, HouseNumberFormat.Instance, BuildingFormat.Instance, FlatNumberFormat.Instance};
		public static ICellParser[] SmartParsers = new ICellParser[]{LastFirstMiddleNameParser.Instance, AddressFullParser.Instance, AddressLineParser.Instance, ProvinceParser.Instance, CityParser.Instance, ZipCodeParser.Instance, PassportFullParser.Instance};
		public static ICellParser[] DataFor = new ICellParser[] {AddressLegal.Instance, AddressReal.Instance, AddressPost.Instance};
		public static ICellParser[] PassportDataParsers = new ICellParser[] {PassportNumberFormat.Instance, PassportSeriaFormat.Instance, PassportDateOutFormat.Instance, PassportWhoIssuedFormat.Instance};
		public static ICellParser[] RussianTaxInfoShortParsers = new ICellParser[] {INNFormat.Instance, KPPFormat.Instance, OGRNFormat.Instance};
		public static ICellParser[] RussianTaxInfoParsers = new ICellParser[] {INNFormat.Instance, KPPFormat.Instance, OGRNFormat.Instance, OKPOFormat.Instance, OKVEDFormat.Instance, OKFSFormat.Instance, OKOPFormat.Instance};
		public static ICellParser[] BankAccountParser = new ICellParser[] {RSFormat.Instance, NameBankFormat.Instance, BIKFormat.Instance, RKCFormat.Instance, KSFormat.Instance};
		public static ICellParser[] PersonalDataParser = new ICellParser[] {BirthDateFormat.Instance, BirthPlaceFormat.Instance};
		public static ICellParser[] OrganizationInfoParser = new ICellParser[] {UnderFormat.Instance, PositionJobFormat.Instance, OrganizationFormat.Instance};
		public static ICellParser[] NamesForParser = new ICellParser[] {NamesNaturalFormat.Instance, NamesLegalFormat.Instance};
		/// <summary>
		/// Registered by Id in the static constructor but not added to any display group in
		/// PrepTableParsers.
		/// </summary>
		public static ICellParser[] CustomFieldsParser = new ICellParser[] {CustomFieldFormat.Instance};
		public static Predefined Instance {
			get {
				if(_instance == null) {
					_instance = new Predefined();
				}

				return _instance;
			}
		}

		/// <summary>
		/// Supplies no parser types; every parser this class offers is given as an instance in
		/// PrepTableParsers.
		/// </summary>
		protected override Type[] TypesUsualParsers {
			get { return new Type[0]; }
		}
		
		/// <summary>
		/// Replaces the table's GroupParsers with eleven groups, in the order they are added. Two
		/// titles repeat: DataFor and AddressParsers both use the address-data title, and
		/// NamesForParser and NamesParsers both use the full-name title. Each pair stays as two
		/// separate entries.
		/// </summary>
		protected override void PrepTableParsers(TableParsers table_parsers) {
			List<GroupParsers> list = new List<GroupParsers>();
			list.Add(new GroupParsers("Обычные форматы", UsualParsers));
			list.Add(new GroupParsers("Умные правила распознавания", SmartParsers));
			list.Add(new GroupParsers("Данные об адресе", DataFor));
			list.Add(new GroupParsers("Паспортные данные", PassportDataParsers));
			list.Add(new GroupParsers("Реквизиты организации", RussianTaxInfoParsers));
			list.Add(new GroupParsers("Банковские реквизиты", BankAccountParser));
			list.Add(new GroupParsers("Личные данные", PersonalDataParser));
			list.Add(new GroupParsers("Данные об организации", OrganizationInfoParser));
			list.Add(new GroupParsers("ФИО", NamesForParser));
			list.Add(new GroupParsers("Данные об адресе", AddressParsers));
			list.Add(new GroupParsers("ФИО", NamesParsers));
			
			table_parsers.GroupParsers = list.ToArray();
		}

		public override ICellParser FindParserById(char id) {
			return StaticFindParserById(id);
		}

		/// <summary>
		/// Id 'G' is answered before the table is consulted. Each call returns a new
		/// CustomFieldFormat from the parameterless constructor, so every custom-field column gets
		/// its own object rather than the shared singleton. Any other id is looked up in
		/// _parsers_by_Ids. An unknown id yields null, because the Hashtable indexer returns null
		/// for a missing key and the cast passes null through.
		/// </summary>
		public static ICellParser StaticFindParserById(char id) {
			if(id == 'G') {
				return new CustomFieldFormat();
			} else {
				return (ICellParser)_parsers_by_Ids[id];
			}
		}

		/// <summary>
		/// Static field initializers run before this body, so every group array already holds its
		/// singletons here. Hashtable.Add throws on a key already present, so two parsers sharing
		/// an Id would make the type initializer fail and leave Predefined unusable. A new parser
		/// therefore needs an Id unused by every group registered below.
		/// </summary>
		static Predefined() {
			foreach(ICellParser p in DataFor) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in UsualParsers) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in SmartParsers) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in PassportDataParsers) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in RussianTaxInfoParsers) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in BankAccountParser) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in PersonalDataParser) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in OrganizationInfoParser) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in NamesForParser) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in AddressParsers) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in NamesParsers) {
				_parsers_by_Ids.Add(p.Id, p);
			}

			foreach(ICellParser p in CustomFieldsParser) {
				_parsers_by_Ids.Add(p.Id, p);
			}
		}
	}

	/// <summary>
	/// String names of target kinds that parsers return from Type; this file's parsers use Subject,
	/// NaturalPerson, LegalPerson and Names.
	/// </summary>
	public class OutType:OutTypeBase {
		public const string Subject = "Subject";
		public const string NaturalPerson = "NaturalPerson";
		public const string LegalPerson = "LegalPerson";
		public const string Address = "Address";
		public const string FirstName = "FirstName";
		public const string MiddleName = "MiddleName";
		public const string LastName = "LastName";
		public const string Names = "Names";
	}

	/// <summary>
	/// Parser for a user-named extra column; it stores the value as a name/value pair on items that
	/// implement ICustomFields.
	/// </summary>
	public class CustomFieldFormat:CustomFieldFormatBase {
        public static CustomFieldFormat Instance = new CustomFieldFormat();

        public CustomFieldFormat() {}
		/// <summary>
		/// Keeps the column name that ParseToItem uses as the custom field's key.
		/// </summary>
		public CustomFieldFormat(string name):base(name) {
			_name  = name;
		}

		/// <summary>
		/// Items without ICustomFields are left unchanged. If a field with this name already
		/// exists, the new value is dropped, so the first value for a name wins. Otherwise the
		/// trimmed text is added; for example, '  VIP ' is stored as 'VIP'.
		/// </summary>
		public override void ParseToItem(string txt, IEconomicItem em) {
			ICustomFields cf = em as ICustomFields;
			if(cf != null) {
				foreach(ICustomField f in cf.CustomFields) {
					if(f.Name == _name) return;
				}
				cf.CustomFields.Add(new CustomField(_name, txt.Trim()));
			}
		}
	}

	/// <summary>
	/// Unlike the other simple formats here, this one writes even an empty cell. The item must
	/// implement IPhoned, since the as cast otherwise yields null and the assignment throws.
	/// </summary>
	public class PhoneFormat: ICellParser {
        public static PhoneFormat Instance = new PhoneFormat();

        public const string _name = "Телефон";
		/// <summary>
		/// The Name setter discards its value; every parser in this file has a fixed name.
		/// </summary>
		public String Name {
			get { return _name; }
			set { }
		}
		public String Type {
			get { return Import.OutType.Subject ; }
		}
		public char Id {
			get { return 'S'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			(em as IPhoned).Phone = txt;
		}
	}

	/// <summary>
	/// ParseToItem leaves the item unchanged; this parser adds only its name, Type Names and Id 'Y'
	/// to the table. NamesNaturalFormat below behaves the same with Id 'U'.
	/// </summary>
	public class NamesLegalFormat: ICellParser {
        public static NamesLegalFormat Instance = new NamesLegalFormat();

        public const string _name = "ФИО руководителя";
		public String Name {
			get { return _name; }
			set { }
		}
		public String Type {
			get { return Import.OutType.Names; }
		}
		public char Id {
			get { return 'Y'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
		}
	}

	public class NamesNaturalFormat: ICellParser {
        public static NamesNaturalFormat Instance = new NamesNaturalFormat();
		public const string _name = "ФИО физического лица";
		public String Name {
			get { return _name; }
			set { }
		}
		public String Type {
			get { return Import.OutType.Names; }
		}
		public char Id {
			get { return 'U'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
		}
	}

	/// <summary>
	/// The passport columns skip an empty cell, so a value already set, for example by
	/// PassportFullParser, is kept. The item must implement IAdditionalDataNaturalPerson for the as
	/// cast to succeed.
	/// </summary>
	public class PassportNumberFormat: ICellParser {
        public static PassportNumberFormat Instance = new PassportNumberFormat();

        public String Name {
			get { return "№ паспорта"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.NaturalPerson; }
		}
		public char Id {
			get { return 'q'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IAdditionalDataNaturalPerson).Passport.Number = txt;
			}
		}
	}

	public class PassportSeriaFormat: ICellParser {
        public static PassportSeriaFormat Instance = new PassportSeriaFormat();

        public String Name {
			get { return "Серия паспорта"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.NaturalPerson; }
		}
		public char Id {
			get { return 'w'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IAdditionalDataNaturalPerson).Passport.Series = txt;
			}
		}
	}

	public class PassportDateOutFormat: ICellParser {
        public static PassportDateOutFormat Instance = new PassportDateOutFormat();

        public String Name {
			get { return "Дата выдачи паспорта"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.NaturalPerson; }
		}
		public char Id {
			get { return 'y'; }
		}
		/// <summary>
		/// The date is parsed by the current culture's rules. Text that does not parse leaves
		/// DateOfIssuance unchanged instead of throwing.
		/// </summary>
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				DateTime dt;
				if(DateTime.TryParse(txt, out dt)) {
					(em as IAdditionalDataNaturalPerson).Passport.DateOfIssuance = dt;
				}
			}
		}
	}

	public class PassportWhoIssuedFormat: ICellParser {
        public static PassportWhoIssuedFormat Instance = new PassportWhoIssuedFormat();

        public String Name {
			get { return "Кем выдан паспорт"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.NaturalPerson; }
		}
		public char Id {
			get { return 'u'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IAdditionalDataNaturalPerson).Passport.WhoIssued = txt;
			}
		}
	}

	/// <summary>
	/// Reads series, number and issuer out of one free-text cell using the PasportParser matchers,
	/// and falls back to storing the raw text.
	/// </summary>
	public class PassportFullParser: ICellParser {
        public static PassportFullParser Instance = new PassportFullParser();

        public String Name {
			get { return "Распознать: Данные паспорта"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.NaturalPerson; }
		}
		public char Id {
			get { return 'J'; }
		}
		/// <summary>
		/// Returns early for items that are not IAdditionalDataNaturalPerson and for null or empty
		/// text. The three extractions run in order, each writing only what it finds.
		/// </summary>
		public void ParseToItem(string txt, IEconomicItem em) {
			IAdditionalDataNaturalPerson pers = em as IAdditionalDataNaturalPerson;
			if(pers == null) return;
			if(string.IsNullOrEmpty(txt)) return;

			 setPaspSeria(pers, txt);
			 setPaspNumber(pers, txt);
			 setPaspWhoIssued(pers, txt);

			// The check reads the passport as it stands, including values set earlier by other
			// columns. If any of the three fields is still empty, the whole cell goes into
			// WhoIssued so no text is lost. For example, if series and number match but no issuer
			// does, WhoIssued becomes the full raw cell. An issuer that did match is also replaced
			// by the full cell when the number was not found.
			if(string.IsNullOrEmpty(pers.Passport.Series) ||
				string.IsNullOrEmpty(pers.Passport.Number) ||
				string.IsNullOrEmpty(pers.Passport.WhoIssued)) {
					pers.Passport.WhoIssued = txt;
			}
		}
		/// <summary>
		/// Each helper trims commas and spaces from both ends of the match and writes only a
		/// non-empty result, so a failed or blank match keeps what the field already held.
		/// </summary>
		private void setPaspSeria(IAdditionalDataNaturalPerson pers, string txt) {
			Match m = PasportParser.Series(txt);
			if(m.Success) {
				string sr = m.Value.Trim(new char[] {',', ' '});
				if(sr != "") pers.Passport.Series = sr;
			}
		}

		private void setPaspNumber(IAdditionalDataNaturalPerson pers, string txt) {
			Match m = PasportParser.Number(txt);
			if(m.Success) {
				string sr = m.Value.Trim(new char[] {',', ' '});
				if(sr != "") pers.Passport.Number = sr;
			}
		}

		private void setPaspWhoIssued(IAdditionalDataNaturalPerson pers, string txt) {
			Match m = PasportParser.WhoIssued(txt);
			if(m.Success) {
				string sr = m.Value.Trim(new char[] {',', ' '});
				if(sr != "") pers.Passport.WhoIssued = sr;
			}
		}
	}

	/// <summary>
	/// Works for any subject kind through IRussianTaxInfo. The KPP, OGRN, OKPO, OKVED, OKFS and
	/// OKOPF formats below need IRussianTaxInfoLegalPerson instead.
	/// </summary>
	public class INNFormat: ICellParser {
        public static INNFormat Instance = new INNFormat();

        public String Name {
			get { return "ИНН"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.Subject; }
		}
		public char Id {
			get { return 'i'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IRussianTaxInfo).INN = txt;
			}
		}
	}

	public class BirthDateFormat: ICellParser {
        public static BirthDateFormat Instance = new BirthDateFormat();

        public String Name {
			get { return "Дата рождения"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.NaturalPerson; }
		}
		public char Id {
			get { return 'o'; }
		}
		/// <summary>
		/// Parsed with the current culture; unparsable text leaves BirthDate unchanged, and the
		/// item must implement IBorn.
		/// </summary>
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				DateTime dt;
				if(DateTime.TryParse(txt, out dt)) {
					(em as IBorn).BirthDate = dt;
				}
			}
		}
	}

	public class BirthPlaceFormat: ICellParser {
        public static BirthPlaceFormat Instance = new BirthPlaceFormat();

        public String Name {
			get { return "Место рождения"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.NaturalPerson; }
		}
		public char Id {
			get { return '['; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IBorn).BirthPlace = txt;
			}
		}
	}

	public class KPPFormat: ICellParser {
        public static KPPFormat Instance = new KPPFormat();

        public String Name {
			get { return "КПП"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.LegalPerson; }
		}
		public char Id {
			get { return ']'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IRussianTaxInfoLegalPerson).KPP = txt;
			}
		}
	}

	public class OGRNFormat : ICellParser {
        public static OGRNFormat Instance = new OGRNFormat();

        public String Name {
			get { return "ОГРН"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.LegalPerson; }
		}
		public char Id {
			get { return 'd'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IRussianTaxInfoLegalPerson).OGRN = txt;
			}
		}
	}

	public class OKPOFormat : ICellParser {
        public static OKPOFormat Instance = new OKPOFormat();

        public String Name {
			get { return "ОКПО"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.LegalPerson; }
		}
		public char Id {
			get { return 'g'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IRussianTaxInfoLegalPerson).OKPO = txt;
			}
		}
	}

	public class OKVEDFormat : ICellParser {
        public static OKVEDFormat Instance = new OKVEDFormat();

        public String Name {
			get { return "ОКВЭД"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.LegalPerson; }
		}
		public char Id {
			get { return 'j'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IRussianTaxInfoLegalPerson).OKVED = txt;
			}
		}
	}

	public class OKFSFormat : ICellParser {
        public static OKFSFormat Instance = new OKFSFormat();

        public String Name {
			get { return "ОКФС"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.LegalPerson; }
		}
		public char Id {
			get { return ';'; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IRussianTaxInfoLegalPerson).OKFS = txt;
			}
		}
	}

	public class OKOPFormat : ICellParser {
        public static OKOPFormat Instance = new OKOPFormat();

        public String Name {
			get { return "ОКОПФ"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.LegalPerson; }
		}
		public char Id {
			get { return '\''; }
		}
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IRussianTaxInfoLegalPerson).OKOPF = txt;
			}
		}
	}

	public class PositionJobFormat:ICellParser {
        public static PositionJobFormat Instance = new PositionJobFormat();

        public string Name {
			get { return "Должность"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.Subject; }
		}
		public char Id {
			get { return 'x'; }
		}
		/// <summary>
		/// Chooses the target by the item's exact Type. A natural person gets its own Position; a
		/// legal person gets its Chief's Position. Any other type ignores the cell.
		/// </summary>
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				if(em.Type == typeof(NaturalPerson)) {
					(em as IPositioned).Position = txt;
				} else if(em.Type == typeof(LegalPerson)) {
					(em as LegalPerson).Chief.Position = txt;
				}
			}
		}
	}

	public class UnderFormat: ICellParser {
        public static UnderFormat Instance = new UnderFormat();

        public String Name {
			get { return "Действует на основании"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.Subject; }
		}
		public char Id {
			get { return 'v'; }
		}
		/// <summary>
		/// Both kinds write the text to Chief.DocumentBase; an item of any other type ignores the
		/// cell.
		/// </summary>
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				if(em.Type == typeof(NaturalPerson)) {
					(em as NaturalPerson).Chief.DocumentBase = txt;
				} else if(em.Type == typeof(LegalPerson)) {
					(em as LegalPerson).Chief.DocumentBase = txt;
				}
			}
		}
	}

	public class OrganizationFormat:ICellParser {
        public static OrganizationFormat Instance = new OrganizationFormat();

        public string Name {
			get { return "Организация"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.NaturalPerson; }
		}
		public char Id {
			get { return ','; }
		}
		/// <summary>
		/// The item must implement IEmployee for the as cast to succeed.
		/// </summary>
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				(em as IEmployee).Organization = txt;
			}
		}
	}

	/// <summary>
	/// First of four bank columns (account, bank name, BIK, RKC) that all fill the same bank
	/// account of a legal person.
	/// </summary>
	public class RSFormat: ICellParser {
        public static RSFormat Instance = new RSFormat();

        public String Name {
			get { return "Расчетный счет"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.LegalPerson; }
		}

		public char Id {
			get { return '.'; }
		}

		/// <summary>
		/// Runs for every item whose Type is not NaturalPerson and casts it to LegalPerson. With no
		/// accounts yet, it creates a new account owned by the item and adds it; otherwise it
		/// updates the account at index 0, so only the first account is ever filled. The other bank
		/// formats follow the same rule, so whichever bank column is read first creates the account
		/// and the rest fill it.
		/// </summary>
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				if(em.Type != typeof(NaturalPerson)) {
					if(((LegalPerson)em).BankAccounts.Count ==0) {
						BankAccount bankAcc = new BankAccount((ISubject)em);
						bankAcc.RS = ExcellParserHelper(txt);
						((LegalPerson)em).BankAccounts.Add(bankAcc);
					} else {
						((IBankAccount)((LegalPerson)em).BankAccounts[0]).RS = ExcellParserHelper(txt);
					}
				}
			}
		}

		/// <summary>
		/// Spreadsheet cells can show long account numbers in exponent form. Text containing 'E'
		/// that parses as a number is turned back into plain digits. Anything else, or a reparse
		/// failure signalled by ArgumentException, comes back unchanged. For example,
		/// '4.0702810E+19' becomes '40702810000000000000'; digits hidden by the exponent form come
		/// back as zeros.
		/// </summary>
		private string ExcellParserHelper(string str) {
			if(isNumberComplExponent(str)) {
				try {
                    return getNumFromNumberWhithExponent(str);
				} catch(ArgumentException) {
					return str;
				}
			} else {
				return str;
			}
		}

		private Boolean innerIsNumberWhithExponent(string str) {
			double val = 0;
			return double.TryParse(str
				, System.Globalization.NumberStyles.Any
				, System.Globalization.CultureInfo.InvariantCulture
				, out val);
		}

		private Boolean isNumberComplExponent(string str) {
			// IndexOf here is case-sensitive, so only an upper-case 'E' counts; '4.07e+19' is
			// returned as written.
			if(str.IndexOf("E") == -1) return false;
			return innerIsNumberWhithExponent(str);
		}

		private string getNumFromNumberWhithExponent(string str) {
			// Replacing commas with dots lets a decimal comma, as in '4,07E+19', be read by the
			// invariant culture as '4.07E+19'.
			string strToParse = str.Replace(",", ".");
			double val = 0;
			if(double.TryParse(strToParse
				, System.Globalization.NumberStyles.Any
				, System.Globalization.CultureInfo.InvariantCulture
				, out val)
				) {
				// Format "0" rounds to a whole number with no group separators and no exponent.
				return (val.ToString("0"));
			} else {
				throw new ArgumentException("Расчётный счёт не является числом с экспонентой");
			}
		}
	}

	public class NameBankFormat: ICellParser {
        public static NameBankFormat Instance = new NameBankFormat();

        public String Name {
			get { return "Название банка"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.LegalPerson; }
		}

		public char Id {
			get { return '/'; }
		}

		/// <summary>
		/// Makes sure the account has a Bank before setting its name through ILegalPersonName. The
		/// creation and index-0 rules match RSFormat.
		/// </summary>
		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				if(em.Type != typeof(NaturalPerson)) {
					if(((LegalPerson)em).BankAccounts.Count ==0) {
						BankAccount bankAcc = new BankAccount((ISubject)em);
						if(bankAcc.Bank == null)
							bankAcc.Bank = new Bank();
						((ILegalPersonName)bankAcc.Bank).Name =  txt;
						((LegalPerson)em).BankAccounts.Add(bankAcc);
					} else {
						if(((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank == null)
							((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank = new Bank();
						((ILegalPersonName)((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank).Name = txt;
					}
				}
			}
		}
	}

	public class BIKFormat: ICellParser {
        public static BIKFormat Instance = new BIKFormat();

        public String Name {
			get { return "БИК"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.LegalPerson; }
		}

		public char Id {
			get { return 'Q'; }
		}

		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				if(em.Type != typeof(NaturalPerson)) {
					if(((LegalPerson)em).BankAccounts.Count == 0) {
						BankAccount bankAcc = new BankAccount((ISubject)em);
						if(bankAcc.Bank == null)
							bankAcc.Bank = new Bank();
						// BankInfo is used without a null check, so a freshly created Bank must
						// already carry a BankInfo; the same holds in RKCFormat.
						bankAcc.Bank.BankInfo.BIK =  txt;
						((LegalPerson)em).BankAccounts.Add(bankAcc);
					} else {
						if(((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank == null)
							((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank = new Bank();
						((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank.BankInfo.BIK = txt;
					}
				}
			}
		}
	}

	public class RKCFormat: ICellParser {
        public static RKCFormat Instance = new RKCFormat();

        public String Name {
			get { return "Название РКЦ"; }
			set { }
		}
		public String Type {
			get { return Import.OutType.LegalPerson; }
		}

		public char Id {
			get { return 'W'; }
		}

		public void ParseToItem(string txt, IEconomicItem em) {
			if(txt != "") {
				if(em.Type != typeof(NaturalPerson)) {
					if(((LegalPerson)em).BankAccounts.Count == 0) {
						BankAccount bankAcc = new BankAccount((ISubject)em);
						if(bankAcc.Bank == null)
							bankAcc.Bank = new Bank();
						bankAcc.Bank.BankInfo.RKC = txt;
						((LegalPerson)em).BankAccounts.Add(bankAcc);
					} else {
						if(((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank == null)
                            ((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank = new Bank();
						((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank.BankInfo.RKC = txt;
					}
				}
			}
		}
	}
}
