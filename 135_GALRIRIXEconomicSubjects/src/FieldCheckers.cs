/*
 * Cuts subject text fields down to fixed maximum lengths and records the label of each field that
 * was shortened. Every checker uses FixLengthField, which also turns null into an empty string.
 * LengthFieldsChecker is the entry point: it checks the common subject fields, then hands off to
 * whichever optional sub-checkers it holds for addresses, custom fields and the legal- or
 * natural-person data chosen by the subject's Type. One ArrayList is passed by reference through
 * the whole run, so all labels collect in a single list that is created only on the first cut.
 */
using System;
using System.Collections;
using OBVEVO.Common.CS.USettings;
using OBVEVO.Common.CS.Controls;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// основа для всех проверщиков
	/// </summary>
	public class FieldChecker_base
	{
		/// <summary>
		/// Returns "" for null, returns the text unchanged when it fits, and otherwise keeps only
		/// its first MaxLength characters and adds name to cut_fields; e.g. ZipCode "1234567" with
		/// a limit of 6 becomes "123456". The list stays null when nothing was cut, and the same
		/// name can be added more than once.
		/// </summary>
		protected static string FixLengthField( string text, string name, int MaxLength, ref ArrayList cut_fields )
		{
			if ( text == null ) return string.Empty;
			if ( text.Length > MaxLength )
			{
				if ( cut_fields == null )
					cut_fields = new ArrayList();
				cut_fields.Add( name );

				return text.Remove( MaxLength, text.Length - MaxLength  );
			};

			return text;
		}
	}

	/// <summary>
	/// проверщик пользовательских полей
	/// </summary>
	public class CustomFieldsChecker : FieldChecker_base
	{
		// максимальная длина для пользовательского поля
		public int MaxLength_CustomField = 255;

		/// <summary>
		/// Every custom field's value is limited to MaxLength_CustomField and reported under that
		/// field's own Name instead of a fixed label.
		/// </summary>
		public void Check ( GALRIRIX.Economic.Import.ICustomFields customFieldsPerson, ref ArrayList cur_fields )
		{
			foreach ( GALRIRIX.Economic.Import.ICustomField cs in customFieldsPerson.CustomFields )
			{
				cs.Value = FixLengthField( cs.Value, cs.Name, MaxLength_CustomField, ref cur_fields );
			}
		}
	}

	/// <summary>
	/// проверщик длины полей для адреса
	/// </summary>
	public class AddressLengthFieldsChecker : FieldChecker_base
	{
		// максимальная длина полей address
		public int MaxLength_AddresLine = 250;

		// максимальная длина полей city
		public int MaxLength_City = 60;
		
		// максимальная длина полей province
		public int MaxLength_Province = 250;
		
		// максимальная длина полей zipcode
		public int MaxLength_ZipCode = 6;


		/// <summary>
		/// The address must be non-null. The four labels are fixed, so when several addresses of
		/// one subject are checked, the same label can appear in cut_fields more than once.
		/// </summary>
		public void Check( IAddress address, ref ArrayList cut_fields )
		{
			address.AddressLine = FixLengthField( address.AddressLine, "Адрес", MaxLength_AddresLine, ref cut_fields );
			address.City = FixLengthField( address.City, "Город", MaxLength_City, ref cut_fields );
			address.Province = FixLengthField( address.Province, "Регион", MaxLength_Province, ref cut_fields );
			address.ZipCode = FixLengthField( address.ZipCode, "Индекс", MaxLength_ZipCode, ref cut_fields );
		}

		// вспомогательный метод, присваивающий ограничения элементам контрола
		public void SetMaxLengthForControls( AddressPicker ctl )
		{
			// Applies the same limits to the picker's text boxes, so typed input cannot be longer
			// than what Check would keep.
			ctl.textBoxRegion.MaxLength = MaxLength_Province;
			ctl.txtCity.MaxLength = MaxLength_City;
			ctl.txtAddr.MaxLength = MaxLength_AddresLine;
			ctl.txtIndex.MaxLength = MaxLength_ZipCode;
		}
	}

	/// <summary>
	/// проверщик полей для "юрик"
	/// </summary>
	public class LegalPersonLengthFieldsChecker : FieldChecker_base
	{
		// максимальная длина для NAME
		public int MaxLength_Name = 250;

		// максимальная длина для ShortName
		public int MaxLength_ShortName = 200;

		// максимальная длина для NameTo
		public int MaxLength_NameTo = 250;
		
		/// <summary>
		/// Any of the three names that was null becomes an empty string after this call.
		/// </summary>
		public void Check( ILegalPerson lp, ref ArrayList cut_fields )
		{
			lp.Name = FixLengthField( lp.Name, "Наименование", MaxLength_Name, ref cut_fields );
			lp.ShortName = FixLengthField( lp.ShortName, "Сокр. наименование", MaxLength_ShortName, ref cut_fields );
			lp.NameTo = FixLengthField( lp.NameTo, "Кому", MaxLength_NameTo, ref cut_fields );

		}
	}

	/// <summary>
	/// проверщик полей для "физика"
	/// </summary>
	public class NaturalPersonLengthFieldsChecker : FieldChecker_base
	{
		// максимальная длина для FirstName
		public int MaxLength_FirstName = 100;

		// максимальная длина для MiddleName
		public int MaxLength_MiddleName = 100;

		// максимальная длина для LastName
		public int MaxLength_LastName = 100;

		/// <summary>
		/// Any of the three name parts that was null becomes an empty string after this call.
		/// </summary>
		public void Check( INaturalPerson np, ref ArrayList cut_fields )
		{
			np.LastName = FixLengthField( np.LastName, "Фамилия", MaxLength_LastName, ref cut_fields );
			np.FirstName = FixLengthField( np.FirstName, "Имя", MaxLength_FirstName, ref cut_fields );
			np.MiddleName = FixLengthField( np.MiddleName, "Отчество", MaxLength_MiddleName, ref cut_fields );
		}
	}

	/// <summary>
	/// Shared static limits that the additional-data checkers below read as their default values.
	/// </summary>
	public class ChiefFieldsChecker
	{
		public static int MaxLength_Position = 250;
		public static int MaxLength_Ogranization = 250;
		public static int MaxLength_Under = 250; 
		public static int MaxLength_ChiefFirstName = 25; 
		public static int MaxLength_ChiefLastName = 25;
		public static int MaxLength_ChiefMiddleName = 25;
	}

	public class INNFieldsChecker
	{
		public static int MaxLength_INN = 12;
	}

	public class AdditinalDataNaturalPersonFieldsChecker : FieldChecker_base
	{
		public int MaxLength_BirthPlace = 100;
		public int MaxLength_PassportSeries = 4;
		public int MaxLength_PassportNumber = 6;
		public int MaxLength_WhoIssued = 250;
		/// <summary>
		/// These instance fields copy the static limits when the checker is created, so later
		/// changes to ChiefFieldsChecker or INNFieldsChecker values do not affect checkers that
		/// already exist.
		/// </summary>
		public int MaxLength_Ogranization = ChiefFieldsChecker.MaxLength_Ogranization;
		public int MaxLength_Position = ChiefFieldsChecker.MaxLength_Position;
		public int MaxLength_Under = ChiefFieldsChecker.MaxLength_Under;
		public int MaxLength_INN = INNFieldsChecker.MaxLength_INN;

		/// <summary>
		/// Passport fields are checked only when Passport is set, but Chief is used without a test,
		/// so it must be non-null.
		/// </summary>
		public void Check( IAdditionalDataNaturalPerson anp, ref ArrayList cut_fields )
		{
			anp.BirthPlace = FixLengthField( anp.BirthPlace, "Место рождения", MaxLength_BirthPlace, ref cut_fields );

			if ( anp.Passport != null )
			{
				INaturalPersonPassportInfo info = anp.Passport;

				info.Series = FixLengthField( info.Series, "Серия паспорта", MaxLength_PassportSeries, ref cut_fields );
				info.Number = FixLengthField( info.Number, "Номер паспорта", MaxLength_PassportNumber, ref cut_fields );
				info.WhoIssued = FixLengthField( info.WhoIssued, "Кем выдан паспорт", MaxLength_WhoIssued, ref cut_fields );
			}

			anp.Organization = FixLengthField( anp.Organization, "Организация", MaxLength_Ogranization, ref cut_fields );
			anp.Position = FixLengthField( anp.Position, "Должность", MaxLength_Position, ref cut_fields );
			anp.Chief.DocumentBase = FixLengthField( anp.Chief.DocumentBase, "На основании", MaxLength_Under, ref cut_fields );
			anp.INN = FixLengthField( anp.INN, "ИНН", MaxLength_INN, ref cut_fields );
		}
	}

	public class AdditionalDataLegalPersonFieldsChecker : FieldChecker_base
	{
		public int MaxLength_ChiefFirstName = ChiefFieldsChecker.MaxLength_ChiefFirstName;
		public int MaxLength_ChiefLastName = ChiefFieldsChecker.MaxLength_ChiefLastName;
		public int MaxLength_ChiefMiddleName = ChiefFieldsChecker.MaxLength_ChiefMiddleName;
		public int MaxLength_INN = INNFieldsChecker.MaxLength_INN;
		public int MaxLength_KPP = 9;
		public int MaxLength_OGRN = 15;
		public int MaxLength_OKPO = 10;
		public int MaxLength_OKVED = 250;
		public int MaxLength_OKFS = 2;
		public int MaxLength_OKOPF = 2;
		public int MaxLength_RS = 20;
		public int MaxLength_NameBank = 250;
		public int MaxLength_BIK = 9;
		public int MaxLength_KS = 20;
		public int MaxLength_RKC = 250;
		public int MaxLength_Under = ChiefFieldsChecker.MaxLength_Under;
		public int MaxLength_Position = ChiefFieldsChecker.MaxLength_Position;

		/// <summary>
		/// Chief is used without a test, so it must be non-null; all code fields are shortened
		/// under their own labels.
		/// </summary>
		public void Check( IAdditionalDataLegalPerson alp, ref ArrayList cut_fields )
		{
			alp.Chief.FirstName = FixLengthField( alp.Chief.FirstName, "Имя руководителя", MaxLength_ChiefFirstName, ref cut_fields );
			alp.Chief.LastName = FixLengthField( alp.Chief.LastName, "Фамилия руководителя", MaxLength_ChiefLastName, ref cut_fields );
			alp.Chief.MiddleName = FixLengthField( alp.Chief.MiddleName, "Отчество руководителя", MaxLength_ChiefMiddleName, ref cut_fields );
			alp.Chief.DocumentBase = FixLengthField( alp.Chief.DocumentBase, "Основание", MaxLength_Under, ref cut_fields );
			alp.Chief.Position = FixLengthField( alp.Chief.Position, "Должность", MaxLength_Position, ref cut_fields );
			alp.INN = FixLengthField( alp.INN, "ИНН", MaxLength_INN, ref cut_fields );
			alp.KPP = FixLengthField( alp.KPP, "КПП", MaxLength_KPP, ref cut_fields );
			alp.OGRN = FixLengthField( alp.OGRN, "ОГРН", MaxLength_OGRN, ref cut_fields );
			alp.OKPO = FixLengthField( alp.OKPO, "ОКПО", MaxLength_OKPO, ref cut_fields );
			alp.OKVED = FixLengthField( alp.OKVED, "ОКВЭД", MaxLength_OKVED, ref cut_fields );
			alp.OKFS = FixLengthField( alp.OKFS, "ОКФС", MaxLength_OKFS, ref cut_fields );
			alp.OKOPF = FixLengthField( alp.OKOPF, "ОКОПФ", MaxLength_OKOPF, ref cut_fields );

			// Only the first bank account is checked; its bank and bank info are checked only when
			// they are present.
			if ( alp.BankAccounts != null && alp.BankAccounts.Count > 0 )
			{
				IBankAccount ba = alp.BankAccounts[0] as IBankAccount;
				ba.RS = FixLengthField( ba.RS, "Расчетный счет", MaxLength_RS, ref cut_fields );

				if ( ba.Bank != null )
				{
					IBank bank = ba.Bank;

					bank.Name = FixLengthField( bank.Name, "Название банка", MaxLength_NameBank, ref cut_fields );
					if ( bank.BankInfo != null )
					{
						bank.BankInfo.BIK = FixLengthField( bank.BankInfo.BIK, "БИК", MaxLength_BIK, ref cut_fields );
						bank.BankInfo.KS = FixLengthField( bank.BankInfo.KS, "К/C", MaxLength_KS, ref cut_fields );
						bank.BankInfo.RKC = FixLengthField( bank.BankInfo.RKC, "Название РКЦ", MaxLength_RKC, ref cut_fields );
					}
				}
			}
		}
	}

	/// <summary>
	/// укрупненный проверщик длин полей
	/// </summary>
	public class LengthFieldsChecker : FieldChecker_base
	{
		// максимальная длина для Note
		public int MaxLength_Note = 255;

		// максимальная длина для EMail
		public int MaxLength_EMail = 100;

		// максимальная длина для Phone
		public int MaxLength_Phone = 12;

		// проверщик полей для адреса
		public AddressLengthFieldsChecker address_checker;

		// проверщик полей для "юрик"
		public LegalPersonLengthFieldsChecker legal_person_checker;

		// проверщик полей для "физик"
		public NaturalPersonLengthFieldsChecker natural_person_checker;

		// проверщик полей для "доп информации для физ. лиц"
		public AdditinalDataNaturalPersonFieldsChecker add_natural_person_checker;
		// проверщик полей для "доп информации для юр. лиц"
		public AdditionalDataLegalPersonFieldsChecker add_legal_person_checker;

		// проверщик пользовательских полей
		public CustomFieldsChecker custom_fields_checker;

		/// <summary>
		/// Leaves every sub-checker null, so Check then limits only Note, Email and Phone.
		/// </summary>
		public LengthFieldsChecker(){}
		/// <summary>
		/// Leaves the additional-data and custom-field checkers null, so those parts of a subject
		/// are not checked.
		/// </summary>
		public LengthFieldsChecker( AddressLengthFieldsChecker address_checker, LegalPersonLengthFieldsChecker legal_person_checker, NaturalPersonLengthFieldsChecker natural_person_checker )
		{
			this.address_checker = address_checker;
			this.legal_person_checker = legal_person_checker;
			this.natural_person_checker = natural_person_checker;
		}

		public LengthFieldsChecker( AddressLengthFieldsChecker address_checker, LegalPersonLengthFieldsChecker legal_person_checker, NaturalPersonLengthFieldsChecker natural_person_checker, AdditionalDataLegalPersonFieldsChecker add_legal_person_checker, AdditinalDataNaturalPersonFieldsChecker add_natural_person_checker, CustomFieldsChecker custom_fields_checker )
		{
			this.address_checker = address_checker;
			this.legal_person_checker = legal_person_checker;
			this.natural_person_checker = natural_person_checker;
			this.add_legal_person_checker = add_legal_person_checker;
			this.add_natural_person_checker = add_natural_person_checker;
			this.custom_fields_checker = custom_fields_checker;
		}


		/// <summary>
		/// Builds a checker with all six sub-checkers present, each using its default limits.
		/// </summary>
		public static LengthFieldsChecker CreateForPePro()
		{
			return new LengthFieldsChecker( new AddressLengthFieldsChecker(), new LegalPersonLengthFieldsChecker(), new NaturalPersonLengthFieldsChecker(),
				new AdditionalDataLegalPersonFieldsChecker(), new AdditinalDataNaturalPersonFieldsChecker(), new CustomFieldsChecker() );
		}

		/// <summary>
		/// Works in this order: common fields, custom fields, addresses, then the fields of the
		/// person kind. The subject must implement IPhoned, because it is cast without a test.
		/// </summary>
		public void Check( ISubject em, ref ArrayList cut_fields )
		{
			em.Note = FixLengthField( em.Note, "Примечания", MaxLength_Note, ref cut_fields );
			em.Email = FixLengthField( em.Email, "email", MaxLength_EMail, ref cut_fields );
			(em as IPhoned).Phone = FixLengthField( (em as IPhoned).Phone, "Телефон", MaxLength_Phone, ref cut_fields );

			if ( custom_fields_checker != null )
			{
				GALRIRIX.Economic.Import.ICustomFields cfsubj = em as GALRIRIX.Economic.Import.ICustomFields;
				if ( cfsubj != null )
				{
					custom_fields_checker.Check( cfsubj, ref cut_fields );
				}
			}

			if ( address_checker != null )
			{
				// Address is checked whenever an address checker is present; legal and real
				// addresses are checked only if the subject exposes them.
				address_checker.Check( em.Address, ref cut_fields );

				ILegalAddressed lad = em as ILegalAddressed;
				if ( lad != null )
					address_checker.Check( lad.LegalAddress, ref cut_fields );

				IRealAddressed rad = em as IRealAddressed;
				if ( rad != null )
					address_checker.Check( rad.RealAddress, ref cut_fields );
			}

			// Natural persons are chosen by Type, and any other subject is cast to ILegalPerson.
			if ( typeof( INaturalPerson ).IsAssignableFrom( em.Type ) )
			{
				INaturalPerson np = (INaturalPerson)em;

				if ( natural_person_checker != null )
				{
					natural_person_checker.Check( np, ref cut_fields );
				}

				if ( add_natural_person_checker != null )
				{
					add_natural_person_checker.Check( np as IAdditionalDataNaturalPerson, ref cut_fields );
				}
			}
			else
			{
				ILegalPerson lp = (ILegalPerson)em;

				if ( this.legal_person_checker != null )
				{
					legal_person_checker.Check( lp, ref cut_fields );
				}

				if ( add_legal_person_checker != null )
				{
					add_legal_person_checker.Check( lp as IAdditionalDataLegalPerson, ref cut_fields );
				}
			}
		}
	}
}
