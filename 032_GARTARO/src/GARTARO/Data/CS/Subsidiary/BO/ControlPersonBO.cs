using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Text.RegularExpressions;
using GARTARO.Data.CS.Subsidiary.DAO;
using GARTARO.Data.CS.Subsidiary.Datasets;
using AMA.Proc.CS.SO;
using AMA.Proc.CS.SO.Datasets;
using OBVEVO.Common;
using Debtor = GARTARO.Data.CS.Subsidiary.Datasets.ControlPersonDS.ControlPersonRow;
using Contact = GARTARO.Data.CS.Subsidiary.Datasets.ContactDS.ContactRow;
using ContactDAO = GARTARO.Data.CS.Subsidiary.DAO.ContactDAO;


namespace GARTARO.Data.CS.Subsidiary.BO
{
	/// <summary>
	/// Класс, работающий с дополнительными данными контрагентов и управляющих.
	/// </summary>
	public class ControlPersonBO
	{
		/// <summary>
		/// Upper bound on the number of rows returned by the Find* searches.
		/// </summary>
		private const int LIST_LIMIT = 10;
		
		private readonly Guid _procedureId;
		
		private readonly ControlPersonDAO _controlPersonDAO;
		
		private readonly ContactDAO _contactDAO;

		/// <summary>
		/// Contact type ids stored in type_id. A row is treated as physical only on an exact match
		/// with PHYSICAL. Any other value, not just JURIDICAL, maps to a legal entity on read.
		/// </summary>
		private readonly Guid PHYSICAL = new Guid("00000001-0000-0000-0000-000000000000");
		private readonly Guid JURIDICAL = new Guid("00000003-0000-0000-0000-000000000000");
		/// <summary>
		/// Always written to passport_id on save, whatever document data the contact carries.
		/// </summary>
		private readonly Guid RU = new Guid("0000012C-0000-0000-0000-000000000000");
		
		/// <summary>
		/// Инициализирует новый экземпляр класса <see cref="ControlPersonBO"/>.
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		public ControlPersonBO(IDbConnection conn, Guid manprocId)
		{
			_procedureId = manprocId;
			_controlPersonDAO = new ControlPersonDAO(conn);
			_contactDAO = new ContactDAO(conn);
		}
		
		/// <summary>
		/// Получить количество управляющих, связанных с заданной процедурой.
		/// </summary>
		public int GetControlPersonCount()
		{
			return _controlPersonDAO.GetControlPersonCount(_procedureId);
		}
		
		/// <summary>
		/// Получить данные об управляющих.
		/// </summary>
		/// <returns>
		/// Список управляющих.
		/// В список входят только основные данные управляющих.
		/// </returns>
		public IList<ControlPerson> GetAllControlPersonsShort()
		{
			ControlPersonDS ds = _controlPersonDAO.GetAllControlPersonsShort(_procedureId);
			return GetControlPersons( ds );
		}
		
		/// <summary>
		/// Получить данные об управляющем по ИНН.
		/// </summary>
		/// <param name="inn">ИНН лица.</param>
		/// <returns>
		/// Данные об управляющем по ИНН, сохраняемые в другой процедуре.
		/// Будет содержать пустые данные о паспорте и адресах, т.к. они не хранятся в справочнике.
		/// </returns>
		public IList<ContactInfo> GetContactsByInn(string inn)
		{
			ContactDS ds = _contactDAO.GetContactsByInn(inn);
			return GetContacts(ds);
		}

		/// <summary>
		/// Получить данные об управляющем по ОГРН.
		/// </summary>
		/// <param name="ogrn">ОГРН лица.</param>
		/// <returns>
		/// Данные об управляющем по ОГРН, сохраняемые в другой процедуре.
		/// Будет содержать пустые данные о паспорте и адресах, т.к. они не хранятся в справочнике.
		/// </returns>
		public IList<ContactInfo> GetContactsByOgrn(string ogrn)
		{
			ContactDS ds = _contactDAO.GetContactsByOgrn(ogrn);
			return GetContacts(ds);
		}
		
		/// <summary>
		/// Получить данные об управляющем по идентификатору.
		/// </summary>
		/// <param name="controlPersonId">Идентификатор управляющего.</param>
		/// <returns>
		/// Данные об управляющем.
		/// В список входят все данные об управляющем.
		/// </returns>
		public ControlPerson GetControlPersonById(int controlPersonId)
		{
			ControlPersonDS ds = _controlPersonDAO.GetControlPersonById(controlPersonId);
			if (ds.ControlPerson.Count > 0)
			{
				return DoGetControlPerson(ds.ControlPerson[0]);
			}
			
			return null;
		}
		
		public ControlPerson GetControlPersonByContactId(Guid contactId)
		{
			ControlPersonDS ds = _controlPersonDAO.GetControlPersonByContactId(contactId, _procedureId);
			if (ds.ControlPerson.Count > 0)
			{
				return DoGetControlPerson(ds.ControlPerson[0]);
			}
			
			return null;
		}

		/// <summary>
		/// Получить данные об управляющем по ИНН.
		/// </summary>
		/// <param name="inn">ИНН лица.</param>
		/// <returns>
		/// Данные об управляющем по ИНН.
		/// </returns>
		public IList<ControlPerson> GetControlPersonsByInn(string inn)
		{
			ControlPersonDS ds = _controlPersonDAO.GetControlPersonsByInn(inn, _procedureId);
			return GetControlPersons(ds);
		}

		/// <summary>
		/// Получить данные об управляющем по ОГРН.
		/// </summary>
		/// <param name="ogrn">ОГРН лица.</param>
		/// <returns>
		/// Данные об управляющем по ОГРН.
		/// </returns>
		public IList<ControlPerson> GetControlPersonsByOgrn(string ogrn)
		{
			ControlPersonDS ds = _controlPersonDAO.GetControlPersonsByOgrn(ogrn, _procedureId);
			return GetControlPersons(ds);
		}
		
		/// <summary>
		/// Получить данные об контакте по идентификатору.
		/// </summary>
		/// <param name="contactId">Идентификатор контакта.</param>
		/// <returns>
		/// Данные об контакте.
		/// </returns>
		public ContactInfo GetContactById(Guid contactId)
		{
			ContactDS ds = _contactDAO.GetContactById(contactId);
			if (ds.Contact.Count > 0)
			{
				return DoGetContactInfo(ds.Contact[0]);
			}
			
			return null;
		}
		
		/// <summary>
		/// Добавление управляющего.
		/// </summary>
		/// <param name="controlPerson">Добавляемый объект.</param>
		/// <exception cref="ArgumentNullException">
		/// Если не задан идентификатор контрагента.
		/// </exception>
		public void AddControlPerson(ControlPerson controlPerson)
		{
			// Saving requires an existing contact; AddContact is the way to obtain a ContactId
			// first.
			if (!controlPerson.Contact.ContactId.HasValue)
				throw new ArgumentNullException(@"Не задан идентификатор контрагента");

			ControlPersonDS ds = DoGetControlPersonDS(controlPerson);
			_controlPersonDAO.AddControlPerson(ds);
		}
		
		public Guid AddContact(ContactInfo contactInfo)
		{
			// The id is generated here and written back into contactInfo before mapping, so the
			// caller's object and the stored row share it.
			Guid contactId = Guid.NewGuid();
			contactInfo.ContactId = contactId;
			ContactDS ds = DoGetContactDS(contactInfo);
			_contactDAO.AddContact(ds);
			return contactId;
		}
		
		public void UpdateContact(ContactInfo contactInfo)
		{
			if (!contactInfo.ContactId.HasValue)
				throw new ArgumentNullException(@"Не задан идентификатор контрагента");
			
			ContactDS ds = DoGetContactDS(contactInfo);
			_contactDAO.UpdateControlPerson(ds);
		}
		
		/// <summary>
		/// Поиск физ. лиц.
		/// </summary>
		/// <param name="inn">ИНН лица.</param>
		/// <returns>
		/// Данные о контактах по ИНН.
		/// Будут заполнены только данные с типом - "Физическое лицо".
		/// Будет содержать пустые данные о паспорте и адресах, т.к. они не хранятся в справочнике.
		/// </returns>
		public IList<ContactInfo> FindPhysicalContactsByInn(string inn)
		{
			ContactDS ds = _contactDAO.FindContactsByInn(inn, PHYSICAL, LIST_LIMIT);
			return GetContacts(ds);
		}
		
		/// <summary>
		/// Поиск юр.лиц.
		/// </summary>
		/// <param name="inn">ИНН лица.</param>
		/// <returns>
		/// Данные о контактах по ИНН.
		/// Будут заполнены только данные с типом - "Юридическое лицо".
		/// Будет содержать пустые данные о паспорте и адресах, т.к. они не хранятся в справочнике.
		/// </returns>
		public IList<ContactInfo> FindOrganizationsByInn(string inn)
		{
			ContactDS ds = _contactDAO.FindContactsByInn(inn, JURIDICAL, LIST_LIMIT);
			return GetContacts(ds);
		}
		
		/// <summary>
		/// Поиск физ.лиц.
		/// </summary>
		/// <param name="physicalName">ФИО.</param>
		/// <returns>
		/// Данные о контактах по ФИО.
		/// Будут заполнены только данные с типом - "Физическое лицо".
		/// Будет содержать пустые данные о паспорте и адресах, т.к. они не хранятся в справочнике.
		/// </returns>
		public IList<ContactInfo> FindPhysicalContactsByName(string physicalName)
		{
			ContactDS ds = _contactDAO.FindPhysicalContactsByName(physicalName, LIST_LIMIT);
			return GetContacts(ds);
		}
		
		/// <summary>
		/// Поиск юр. лиц.
		/// </summary>
		/// <param name="organizationName">Название организации.</param>
		/// <returns>
		/// Данные о контактах по названию организации.
		/// Будут заполнены только данные с типом - "Юридическое лицо".
		/// Будет содержать пустые данные о паспорте и адресах, т.к. они не хранятся в справочнике.
		/// </returns>
		public IList<ContactInfo> FindOrganizationByName(string organizationName)
		{
			ContactDS ds = _contactDAO.FindOrganizationByName( organizationName, LIST_LIMIT );
			return GetContacts(ds);
		}

		/// <summary>
		/// Обновление управляющего КДЛ.
		/// </summary>
		/// <param name="controlPerson">Управляющий КДЛ.</param>
		public void UpdateControlPerson(ControlPerson controlPerson)
		{
			if (!controlPerson.Contact.ContactId.HasValue)
				throw new ArgumentNullException(@"Не задан идентификатор контрагента");

			ControlPersonDS ds = DoGetControlPersonDS(controlPerson);
			_controlPersonDAO.UpdateControlPerson(ds);
		}

		/// <summary>
		/// Удаление управляющего.
		/// </summary>
		/// <param name="controlPersonId">Идентификатор управляющего.</param>
		public void DeleteControlPerson( int controlPersonId )
		{
			_controlPersonDAO.DeleteControlPerson( controlPersonId );
		}
		
		/// <summary>
		/// Проверка наличия контактов с данным ИНН.
		/// </summary>
		/// <param name="inn">ИНН.</param>
		/// <returns>True, если контакты с данным ИНН есть.</returns>
		public bool HasContactsByInn(string inn)
		{
			int cnt = _contactDAO.GetCountByInn(inn);
			return cnt > 0;
		}
		
		public IList<ControlPerson> GetWithoutProsecution()
		{
			ControlPersonDS ds = _controlPersonDAO.GetWithoutProsecution(_procedureId);
			return GetControlPersons( ds );
		}

		private IList< ControlPerson > GetControlPersons( ControlPersonDS ds )
		{
			var debtors = new List<ControlPerson>();
			foreach (ControlPersonDS.ControlPersonRow row in ds.ControlPerson)
			{
				ControlPerson debtor = DoGetControlPerson(row);
				debtors.Add(debtor);
			}
			return debtors;
		}
		
		private IList<ContactInfo> GetContacts(ContactDS ds)
		{
			var contacts = new List<ContactInfo>();
			foreach (ContactDS.ContactRow row in ds.Contact)
			{
				ContactInfo contact = DoGetContactInfo(row);
				contacts.Add(contact);
			}
			return contacts;
		}
		
		private ControlPerson DoGetControlPerson( Debtor row )
		{
			// A missing start date reads back as DateTime.MinValue. Saving stores its .Date rather
			// than NULL, so a round trip turns NULL into MinValue.
			var controlPerson = new ControlPerson
			                    	{
										ControlPersonId = row.control_person_id,
			                      		ControlType = row.control_type,
			                      		StartControlDate =
			                      			!row.Isstart_control_dateNull()
			                      				? row.start_control_date
			                      				: DateTime.MinValue
			                    	};

			if (!row.Isfinish_control_dateNull())
			{
				controlPerson.FinishControlDate = row.finish_control_date;
			}

			controlPerson.ItemsData = row.items_data;
			controlPerson.InformationSource = row.loaded_info_source;
			controlPerson.ControlChangeLog = row.control_types_changelog;
			
			ContactInfo contactInfo = controlPerson.Contact;
			contactInfo.ContactId = row.contact_id;
			contactInfo.Lastname = row.lastname;
			contactInfo.Firstname = row.firstname;
			contactInfo.Middlename = row.middlename;
			contactInfo.Inn = row.inn;
			contactInfo.Snils = row.snils;
			contactInfo.IsPhysical = row.type_id == this.PHYSICAL;
			if (!row.IsbirthdayNull())
			{
				contactInfo.Birthday = row.birthday;
			}
			contactInfo.PassportSeries = row.passport_series;
			contactInfo.PassportNumber = row.passport_number;
			// passport_given holds the issuing authority with the issue date appended, e.g. "Dept
			// X 01.02.2010". It is split here into "Dept X" and 01.02.2010, reversing the append
			// done in DoGetControlPersonDS.
			contactInfo.PassportGiven = Regex.Replace(row.passport_given, @"\d\d\.\d\d\.\d\d\d\d", string.Empty).Trim();
			contactInfo.PassportGivenDate = GetPassportGivenDate(row.passport_given);
			contactInfo.Ogrn = row.ogrn;
			contactInfo.Phone = row.phone;

			// director is split on single spaces as "Last First Middle". Double spaces yield empty
			// parts, and words beyond the third are dropped.
			if (!string.IsNullOrEmpty(row.director))
			{
				string[] words = row.director.Split( ' ' );
				if ( words.Length > 0 )
					contactInfo.HeadLastname = words[ 0 ];
				if ( words.Length > 1 )
					contactInfo.HeadFirstname = words[ 1 ];
				if ( words.Length > 2 )
					contactInfo.HeadMiddlename = words[ 2 ];
			}

			var actualAddress = new ContactAddress
			{
				PostIndex = !row.Ispost_indexNull() ? row.post_index : "",
				Region = !row.Isregion1Null() ? row.region1 : "",
				City = !row.IscityNull() ? row.city : "",
				AAddress = !row.Isa_addressNull() ? row.a_address : "",
				RegionId = !row.Isid_regionNull() ? row.id_region : ( int? ) null
			};

			contactInfo.AddressFact = actualAddress;

			var postalAddress = new ContactAddress
			{
				PostIndex = !row.Ispost_index2Null() ? row.post_index2 : "",
				Region = !row.Isregion2Null() ? row.region2 : "",
				City = !row.Iscity2Null() ? row.city2 : "",
				AAddress = !row.Isa_address2Null() ? row.a_address2 : "",
				RegionId = !row.Isid_region_postalNull() ? row.id_region_postal : ( int? ) null
			};

			contactInfo.AddressPostal = postalAddress;
			return controlPerson;
		}
		
		/// <summary>
		/// Takes the first dd.MM.yyyy match from the passport text. It returns null when there is
		/// no match or the date is invalid, e.g. "31.02.2010".
		/// </summary>
		private DateTime? GetPassportGivenDate(string suranceContractDate)
		{
			string suranceContractDateString = Regex.Match(suranceContractDate, @"\d\d\.\d\d\.\d\d\d\d").Value;

			DateTime suranceContractResult = DateTime.MinValue;
			
			IFormatProvider culture = CultureInfo.InvariantCulture;
			DateTimeStyles styles = DateTimeStyles.None;

			if (!string.IsNullOrEmpty(suranceContractDateString) && DateTime.TryParseExact(suranceContractDateString, "dd.MM.yyyy", culture, styles, out suranceContractResult))
			{
				return suranceContractResult;
			}
			
			return null;
		}
		
		/// <summary>
		/// Unlike DoGetControlPerson, passport_given is returned as stored, with any embedded date
		/// left in and PassportGivenDate not set.
		/// </summary>
		private ContactInfo DoGetContactInfo(Contact row)
		{
			var contactInfo = new ContactInfo();
			contactInfo.ContactId = row.contact_id;
			contactInfo.Lastname = row.lastname;
			contactInfo.Firstname = row.firstname;
			contactInfo.Middlename = row.middlename;
			contactInfo.Inn = row.inn;
			contactInfo.PassportSeries = row.passport_series;
			contactInfo.PassportNumber = row.passport_number;
			contactInfo.PassportGiven = row.passport_given;
			contactInfo.IsPhysical = row.type_id == this.PHYSICAL;
			contactInfo.Ogrn = row.ogrn;
			contactInfo.Phone = row.phone;

			if ( ! string.IsNullOrEmpty( row.director ) )
			{
				string[] words = row.director.Split( ' ' );
				if ( words.Length > 0 )
					contactInfo.HeadLastname = words[ 0 ];
				if ( words.Length > 1 )
					contactInfo.HeadFirstname = words[ 1 ];
				if ( words.Length > 2 )
					contactInfo.HeadMiddlename = words[ 2 ];
			}

			var actualAddress = new ContactAddress
			{
				PostIndex = !row.Ispost_indexNull() ? row.post_index : "",
				Region = !row.Isregion1Null() ? row.region1 : "",
				City = !row.IscityNull() ? row.city : "",
				AAddress = !row.Isa_addressNull() ? row.a_address : "",
				RegionId = !row.Isid_regionNull() ? row.id_region : ( int? ) null
			};

			contactInfo.AddressFact = actualAddress;
			
			var postalAddress = new ContactAddress
			{
				PostIndex = !row.Ispost_index2Null() ? row.post_index2 : "",
				Region = !row.Isregion2Null() ? row.region2 : "",
				City = !row.Iscity2Null() ? row.city2 : "",
				AAddress = !row.Isa_address2Null() ? row.a_address2 : "",
				RegionId = !row.Isid_region_postalNull() ? row.id_region_postal : ( int? ) null
			};

			contactInfo.AddressPostal = postalAddress;
			return contactInfo;
		}
		
		/// <summary>
		/// Преобразование доп. данных к специальному набору данных.
		/// </summary>
		/// <param name="info">Доп. данные.</param>
		/// <returns>Специальный набор данных.</returns>
		private ControlPersonDS DoGetControlPersonDS(ControlPerson info)
		{
			ControlPersonDS ds = new ControlPersonDS();
			ControlPersonDS.ControlPersonRow row = ds.ControlPerson.NewControlPersonRow();
			row.control_person_id = info.ControlPersonId;
			row.control_type = info.ControlType;
			// Time of day is dropped. A null FinishControlDate or Birthday leaves the column unset
			// rather than explicitly null.
			row.start_control_date = info.StartControlDate.Date;
			
			if (info.FinishControlDate.HasValue)
			{
				row.finish_control_date = info.FinishControlDate.Value.Date;
			}

			row.items_data = info.ItemsData;
			row.control_types_changelog = info.ControlChangeLog;
			row.loaded_info_source = info.InformationSource;

			if (info.Contact.ContactId.HasValue)
			{
				row.contact_id = info.Contact.ContactId.Value;
			}

			row.lastname = info.Contact.Lastname;
			row.firstname = info.Contact.Firstname;
			row.middlename = info.Contact.Middlename;
			
			if (info.Contact.Birthday.HasValue)
			{
				row.birthday = info.Contact.Birthday.Value.Date;	
			}

			row.inn = info.Contact.Inn;
			row.snils = info.Contact.Snils;

			ContactAddress address = info.Contact.AddressFact;
			row.post_index = address.PostIndex;
			row.region1 = address.Region;
			row.city = address.City;
			row.a_address = address.AAddress;
			if ( address.RegionId.HasValue )
			{
				row.id_region = address.RegionId.Value;
			}
			else
				row.Setid_regionNull();

			ContactAddress postalAddress = info.Contact.AddressPostal;
			row.post_index2 = postalAddress.PostIndex;
			row.region2 = postalAddress.Region;
			row.city2 = postalAddress.City;
			row.a_address2 = postalAddress.AAddress;
			if ( postalAddress.RegionId.HasValue )
			{
				row.id_region_postal = postalAddress.RegionId.Value;
			}
			else
				row.Setid_region_postalNull();

			row.passport_number = info.Contact.PassportNumber;
			row.passport_series = info.Contact.PassportSeries;
			row.passport_given = info.Contact.PassportGiven;
			// Appends the date only if it is not already in the text, so repeated saves of the
			// same data do not duplicate it. A null PassportGiven would throw on Contains.
			if (info.Contact.PassportGivenDate != null)
			{
				var suranceContractResult = info.Contact.PassportGivenDate.Value.Date;
				var suranceContractResultString = suranceContractResult.ToString(@"dd.MM.yyyy");
				if (!info.Contact.PassportGiven.Contains(suranceContractResultString))
				{
					row.passport_given += string.Format(" {0}", suranceContractResultString);
				}
			}
			
			row.manproc_id = _procedureId;
			row.type_id = ( info.Contact.IsPhysical ? PHYSICAL : JURIDICAL );
			row.passport_id = RU;
			
			// Gender is derived from the middle name first, then the last name. If neither is
			// recognised, the result defaults to true (male).
			row.sex = GetSex(row.middlename, row.lastname);

			// Stored as one string; the read side splits it back by spaces in last-first-middle
			// order.
			row.director = StringUtils.FullName( info.Contact.HeadFirstname, info.Contact.HeadMiddlename,
				info.Contact.HeadLastname );
			row.phone = info.Contact.Phone;
			row.ogrn = info.Contact.Ogrn;
			ds.ControlPerson.AddControlPersonRow(row);
			return ds;
		}
		
		private ContactDS DoGetContactDS(ContactInfo info)
		{
			var ds = new ContactDS();
			var row = ds.Contact.NewContactRow();
			if (info.ContactId.HasValue)
			{
				row.contact_id = info.ContactId.Value;
			}

			row.lastname = info.Lastname;
			row.firstname = info.Firstname;
			row.middlename = info.Middlename;
			row.inn = info.Inn;

			ContactAddress address = info.AddressFact;
			row.post_index = address.PostIndex;
			row.region1 = address.Region;
			row.city = address.City;
			row.a_address = address.AAddress;
			if ( address.RegionId.HasValue )
			{
				row.id_region = address.RegionId.Value;
			}
			else
				row.Setid_regionNull();

			ContactAddress postalAddress = info.AddressPostal;
			row.post_index2 = postalAddress.PostIndex;
			row.region2 = postalAddress.Region;
			row.city2 = postalAddress.City;
			row.a_address2 = postalAddress.AAddress;
			if ( postalAddress.RegionId.HasValue )
			{
				row.id_region_postal = postalAddress.RegionId.Value;
			}
			else
				row.Setid_region_postalNull();

			row.passport_series = info.PassportSeries;
			row.passport_number = info.PassportNumber;
			row.passport_given = info.PassportGiven;
			
			// Unlike the control-person mapping, the time part is not stripped, but the
			// "dd.MM.yyyy" format drops it anyway.
			if (info.PassportGivenDate != null)
			{
				var suranceContractResultString = info.PassportGivenDate.Value.ToString(@"dd.MM.yyyy");
				if (!info.PassportGiven.Contains(suranceContractResultString))
				{
					row.passport_given += string.Format(" {0}", suranceContractResultString);
				}
			}
			
			row.passport_id = RU;
			row.sex = GetSex(row.middlename, row.lastname);

			row.type_id = ( info.IsPhysical ? PHYSICAL : JURIDICAL );

			row.director = StringUtils.FullName( info.HeadFirstname, info.HeadMiddlename,
				info.HeadLastname );
			row.phone = info.Phone;
			row.ogrn = info.Ogrn;
			ds.Contact.AddContactRow( row );
			return ds;
		}
		
		private bool GetSex( string middleName, string lastname = "" )
		{
			bool isMale = false;
			bool isFemale = false;

			if ( !string.IsNullOrEmpty( middleName ) )
			{
				StringUtils.CheckGenderByMiddleName( middleName, ref isMale, ref isFemale );
				if ( isMale | isFemale )
				{
					return isMale;
				}
				return true;
			}
			if ( !string.IsNullOrEmpty( lastname ) )
			{
				StringUtils.CheckGenderByLastName( lastname, ref isMale, ref isFemale );
				if ( isMale | isFemale )
				{
					return isMale;
				}
				return true;
			}
			return true;
		}
		
		/// <summary>
		/// Names are compared case-insensitively. Physical persons must match on all three name
		/// parts. Organisations compare Lastname, which holds the name, after removing quotes and
		/// «», so «Alpha» equals "alpha".
		/// </summary>
		public bool IsNamesSame(ControlPerson personA, ControlPerson personB)
		{
			// A physical person never matches an organisation, even with identical text.
			if (personA.Contact.IsPhysical != personB.Contact.IsPhysical)
				return false;

			var contactA = personA.Contact;
			var contactB = personB.Contact;
			if (personA.Contact.IsPhysical)
			{
				if (!CheckForEqual(personA.Contact.Lastname, personB.Contact.Lastname))
					return false;
				if (!CheckForEqual(personA.Contact.Firstname, personB.Contact.Firstname))
					return false;
				if (!CheckForEqual(personA.Contact.Middlename, personB.Contact.Middlename))
					return false;
			}				
			else
			{
				string nameA = Regex.Replace(personA.Contact.Lastname, @"[""'«»]", string.Empty);
				string nameB = Regex.Replace(personB.Contact.Lastname, @"[""'«»]", string.Empty);
				if (!CheckForEqual(nameA, nameB))
					return false;
			}

			return true;
		}
		
		private bool CheckForEqual(string stringA, string stringB)
		{
			return String.Compare(stringA, stringB, true) == 0;
		}
	}
}
