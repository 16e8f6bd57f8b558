/*
 * Maps control-person and contact records between the typed DataSets of ControlPersonDAO and
 * ContactDAO and the ControlPerson and ContactInfo domain objects. Queries that take a procedure
 * id use the one fixed at construction. Read paths fetch a dataset and convert each row through
 * GetControlPersonFromRow or GetContactInfoFromRow. Write paths build a one-row dataset through
 * GetDSFromControlPerson or GetContactDSFromContactInfo and pass it to the DAO. The passport issue
 * date is stored inside the passport_given text: it is split out on read and appended on write,
 * and the sex flag is recomputed from the name on every write. The class also parses the textual
 * change log of control periods into sorted entries.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using GARTARO.Subsidiary.Data.DAO;
using GARTARO.Subsidiary.Data.Datasets;
using GARTARO.NameDeclension.Core;
using OBVEVO.Common;
using OBVEVO.Domain;
using OBVEVO.Domain.ControlPerson;
using OBVEVO.Domain.Declension;

namespace GARTARO.Subsidiary.Data.BO
{
  public class ControlPersonBO
	{
    /// <summary>
    /// Passed as the row limit to each of the four Find* searches.
    /// </summary>
    private const int SEARCH_ROWS_NUM = 10;//количество возвращаемых записей (макс)
		/// <summary>
		/// Procedure id given by the caller; it is passed to every DAO query that takes one and
		/// written as manproc_id into each saved control-person row.
		/// </summary>
		private readonly Guid _manprocId;
		private readonly ControlPersonDAO _controlPersonDao;
		private readonly ContactDAO _contactDao;
		/// <summary>
		/// Compared against a row's type_id to set IsPhysical and written as type_id for physical
		/// contacts; organizationId is written for all other contacts, and passportId is written
		/// into passport_id on every saved row.
		/// </summary>
		private readonly Guid physicalPersonId = new Guid("00000001-0000-0000-0000-000000000000"); 
		private readonly Guid organizationId = new Guid("00000003-0000-0000-0000-000000000000"); 
		private readonly Guid passportId = new Guid("0000012C-0000-0000-0000-000000000000"); 

		/// <summary>
		/// Both DAOs are built on the same connection passed in here.
		/// </summary>
		public ControlPersonBO(System.Data.IDbConnection conn, Guid manprocId)
		{
			_manprocId = manprocId;
			_controlPersonDao = new ControlPersonDAO(conn);
			_contactDao = new ContactDAO(conn);
		}

    public int GetControlPersonCount()
    {
      return _controlPersonDao.GetControlPersonsCount(_manprocId);
    }

    public IList<ControlPerson> GetAll()
		{
			var controlPersonDs = _controlPersonDao.GetAllControlPersons(_manprocId);
			return FillControlPersons(controlPersonDs);
		}

    /// <summary>
    /// Быстрое получение контрол персонов без получения доп. данных лица (адреса, телефоны). Значение установить в контрол персоне можно позже
    /// </summary>
    /// <returns></returns>
    public IList<ControlPerson> GetAllControlPersonsShort()
    {
      var controlPersonDs = _controlPersonDao.GetAllControlPersonsShort(_manprocId);
      return FillControlPersons(controlPersonDs);
    }

		/// <summary>
		/// Builds a map from control_person_id to display name. Physical persons get the last name
		/// followed by initials: lastname "L", firstname "Fa" and middlename "Ma" give "L F.M.";
		/// with empty first and middle names, Trim removes the trailing space and leaves "L". Other
		/// types use the lastname column alone. When an id repeats, the first row's name is kept.
		/// </summary>
		public IDictionary<int, string> GetAllNamesByManprocId()
		{
			var ds = _controlPersonDao.GetAllNamesByManprocId(_manprocId);
			var dictionary = new Dictionary<int, string>();
			foreach (var row in ds.ControlPerson)
			{
				var id = row.control_person_id;
				string displayName;
				if (row.type_id == physicalPersonId)
				{
					displayName = string.Format("{0} {1}{2}",
						row.lastname,
						row.firstname.Length > 0 ? string.Format("{0}.", row.firstname[0]) : "",
						row.middlename.Length > 0 ? string.Format("{0}.", row.middlename[0]) : "").Trim();
				}
				else
				{
					displayName = row.lastname;
				}
				if (!dictionary.ContainsKey(id))
				{
					dictionary.Add(id, displayName);
				}
			}

			return dictionary;
		}

		/// <summary>
		/// Unlike the Find* searches, no row limit or contact type is passed to the DAO here.
		/// </summary>
		public IList<ContactInfo> GetContactsByInn(string inn)
		{
			ContactDS contactDS = _contactDao.GetContactsByInn(inn);
			return FillContactsList(contactDS);
		}

		public IList<ContactInfo> GetContactsByOgrn(string ogrn)
		{
			ContactDS contactDS = _contactDao.GetContactsByOgrn(ogrn);
			return FillContactsList(contactDS);
		}

		/// <summary>
		/// Only the id is passed to the DAO, not the procedure id; the first row is mapped and
		/// returned, or null when the dataset is empty.
		/// </summary>
		public ControlPerson GetControlPersonById(int controlPersonId)
		{
			ControlPersonDS ds = _controlPersonDao.GetControlPersonById(controlPersonId);
			if (ds.ControlPerson.Count > 0)
			{
				return GetControlPersonFromRow(ds.ControlPerson[0]);
			}
			return null;
		}

		/// <summary>
		/// Looks up by contact id together with the procedure id; the first row is mapped and
		/// returned, or null when there is none.
		/// </summary>
		public ControlPerson GetControlPersonByContactId(Guid contactId)
		{
			ControlPersonDS ds = _controlPersonDao.GetControlPersonByContactId(contactId, _manprocId);
			if (ds.ControlPerson.Count > 0)
			{
				return GetControlPersonFromRow(ds.ControlPerson[0]);
			}
			return null;
		}

    public IList<ControlPerson> GetControlPersonsByInn(string inn)
    {
      var ds = _controlPersonDao.GetControlPersonByInn(inn, _manprocId);
      return FillControlPersons(ds);
    }

    public IList<ControlPerson> GetControlPersonsByOgrn(string ogrn)
    {
      var ds = _controlPersonDao.GetControlPersonByOgrn(ogrn, _manprocId);
      return FillControlPersons(ds);
    }

    /// <summary>
    /// Получить информацию о контакте
    /// </summary>
    /// <param name="contactId"></param>
    /// <returns></returns>
    public ContactInfo GetContactById(Guid contactId)
    {
      ContactDS ds = _contactDao.GetByContactId(contactId);
      if (ds.Contact.Count > 0)
      {
        return GetContactInfoFromRow(ds.Contact[0]);
      }
      return null;
    }

		/// <summary>
		/// Throws when Contact.ContactId is empty, before any dataset is built; an id returned by
		/// AddContact satisfies this check.
		/// </summary>
		public void AddControlPerson(ControlPerson controlPerson)
		{
			if (!controlPerson.Contact.ContactId.HasValue)
			{
				throw new ArgumentNullException(@"Не задан идентификатор контрагента");
			}

			var ds = GetDSFromControlPerson(controlPerson);
			_controlPersonDao.AddControlPerson(ds);
		}

		/// <summary>
		/// The new Guid is written into the caller's contactInfo before conversion, so the passed
		/// object carries the id afterwards as well as the return value.
		/// </summary>
		public Guid AddContact(ContactInfo contactInfo)
		{
			var id = Guid.NewGuid();
			contactInfo.ContactId = id;
			var ds = GetContactDSFromContactInfo(contactInfo);
			_contactDao.AddContact(ds);
			return id;
		}
    /// <summary>
    /// Same id check as AddControlPerson; the whole contact row is rebuilt from contactInfo by
    /// GetContactDSFromContactInfo.
    /// </summary>
    public void UpdateContact(ContactInfo contactInfo)
    {
      if (!contactInfo.ContactId.HasValue)
      {
        throw new ArgumentNullException(@"Не задан идентификатор контрагента");
      }

      var ds = GetContactDSFromContactInfo(contactInfo);
      _contactDao.UpdateContact(ds);
    }

		public IList<ContactInfo> FindPhysicalContactsByInn(string inn)
		{
      ContactDS contactDS = _contactDao.FindContactsByInnAndType(inn, physicalPersonId, SEARCH_ROWS_NUM);
			return FillContactsList(contactDS);
		}

		public IList<ContactInfo> FindOrganizationsByInn(string inn)
		{
      ContactDS contactDS = _contactDao.FindContactsByInnAndType(inn, organizationId, SEARCH_ROWS_NUM);
			return FillContactsList(contactDS);
		}

		public IList<ContactInfo> FindPhysicalContactsByName(string physicalName)
		{
      ContactDS contactDS = _contactDao.FindPhysicalContactsByName(physicalName, SEARCH_ROWS_NUM);
			return FillContactsList(contactDS);
		}

		public IList<ContactInfo> FindOrganizationByName(string organizationName)
		{
      ContactDS contactDS = _contactDao.FindOrganizationByName(organizationName, SEARCH_ROWS_NUM);
			return FillContactsList(contactDS);
		}

		/// <summary>
		/// Same guard as AddControlPerson; the full row, including contact and address columns, is
		/// rebuilt from the domain object before the update.
		/// </summary>
		public void UpdateControlPerson(ControlPerson controlPerson)
		{
			if (!controlPerson.Contact.ContactId.HasValue)
			{
				throw new ArgumentNullException(@"Не задан идентификатор контрагента");
			}

			var ds = GetDSFromControlPerson(controlPerson);
			_controlPersonDao.UpdateControlPerson(ds);
		}

    public void DeleteControlPerson(int controlPersonId)
    {
      _controlPersonDao.DeleteControlPerson(controlPersonId);
    }

    /// <summary>
    /// True when the DAO's count for this INN is greater than zero.
    /// </summary>
    public bool HasContactsByInn(string inn)
    {
      return _contactDao.GetContactsCountByInn(inn) > 0;
    }

    /// <summary>
    /// Получить контрол персонов, у которых нет решения об админ. штрафе
    /// </summary>
    /// <returns></returns>
    public IList<ControlPerson> GetWithoutProsecution()
    {
      var ds = _controlPersonDao.GetWithoutProsecution(_manprocId);
      return FillControlPersons(ds);
    }

		/// <summary>
		/// An empty dataset gives an empty list, never null.
		/// </summary>
		private IList<ControlPerson> FillControlPersons(ControlPersonDS ds)
		{
			List<ControlPerson> controlPersons = new List<ControlPerson>();
			foreach (ControlPersonDS.ControlPersonRow row in ds.ControlPerson)
			{
				ControlPerson controlPerson = GetControlPersonFromRow(row);
				controlPersons.Add(controlPerson);
			}
			return controlPersons;
		}

		private IList<ContactInfo> FillContactsList(ContactDS ds)
		{
			List<ContactInfo> contactsList = new List<ContactInfo>();
			foreach (ContactDS.ContactRow row in ds.Contact)
			{
				ContactInfo contactInfo = GetContactInfoFromRow(row);
				contactsList.Add(contactInfo);
			}
			return contactsList;
		}

		/// <summary>
		/// Converts one joined row into a ControlPerson. The contact part is filled in place on the
		/// ControlPerson's own Contact object, so this relies on a new ControlPerson already
		/// holding one.
		/// </summary>
		private ControlPerson GetControlPersonFromRow(ControlPersonDS.ControlPersonRow row)
		{
			var controlPerson = new ControlPerson();

			controlPerson.ControlPersonId = row.control_person_id;
			controlPerson.ControlType = row.control_type;
			// A null start date becomes DateTime.MinValue, while a null finish date leaves
			// FinishControlDate at its default.
			controlPerson.StartControlDate = !row.Isstart_control_dateNull() ? row.start_control_date : DateTime.MinValue;
			if (!row.Isfinish_control_dateNull()) controlPerson.FinishControlDate = row.finish_control_date;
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
			contactInfo.IsPhysical = row.type_id == physicalPersonId;
			if (!row.IsbirthdayNull()) contactInfo.Birthday = row.birthday;
			contactInfo.PassportSeries = row.passport_series;
			contactInfo.PassportNumber = row.passport_number;
			// On save the issue date is appended to passport_given as " dd.MM.yyyy". Here that
			// date is removed from the text and parsed separately below: "<issuer> dd.MM.yyyy"
			// gives PassportGiven "<issuer>" and the parsed PassportGivenDate.
			contactInfo.PassportGiven = Regex.Replace(row.passport_given, @"\d\d\.\d\d\.\d\d\d\d", string.Empty).Trim();
			contactInfo.PassportGivenDate = GetPassportGivenDate(row.passport_given);
			contactInfo.Ogrn = row.ogrn;
			contactInfo.Phone = row.phone;
      // The director text is split on single spaces and read in last, first, middle order. A
      // fourth or later word is dropped, and any missing part leaves the matching Head* property
      // untouched.
      if (!string.IsNullOrEmpty(row.director))
      {
        var arr = row.director.Split(' ');
        if (arr.Length >= 1)
        {
          contactInfo.HeadLastname = arr[0];
        }
        if (arr.Length >= 2)
        {
          contactInfo.HeadFirstname = arr[1];
        }
        if (arr.Length >= 3)
        {
          contactInfo.HeadMiddlename = arr[2];
        }
      }
      {
        // Actual address comes from the unsuffixed columns. Null text columns become empty
        // strings, and RegionId stays unset when id_region is null.
        var contactAddress = new ContactAddress
        {
          PostIndex = !row.Ispost_indexNull() ? row.post_index : "",
          Region = !row.Isregion1Null() ? row.region1 : "",
          City = !row.IscityNull() ? row.city : "",
          AAddress = !row.Isa_addressNull() ? row.a_address : "",
          Country = !row.IscountryNull() ? row.country : "",
        };
        if (!row.Isid_regionNull()) contactAddress.RegionId = row.id_region;
        contactInfo.AddressFact = contactAddress;
      }
      {
        // Postal address comes from the columns ending in 2 and from id_region_postal, with the
        // same null handling as the actual address.
        var contactAddress = new ContactAddress
        {
          PostIndex = !row.Ispost_index2Null() ? row.post_index2 : "",
          Region = !row.Isregion2Null() ? row.region2 : "",
          City = !row.Iscity2Null() ? row.city2 : "",
          AAddress = !row.Isa_address2Null() ? row.a_address2 : "",
          Country = !row.Iscountry2Null() ? row.country2 : "",
        };
        if (!row.Isid_region_postalNull()) contactAddress.RegionId = row.id_region_postal;
        contactInfo.AddressPostal = contactAddress;
      }
			return controlPerson;
		}

		/// <summary>
		/// Takes the first dd.MM.yyyy-shaped substring and parses it exactly under the invariant
		/// culture. Returns null when no such substring exists or it is not a real calendar date,
		/// such as day 31 of month 02.
		/// </summary>
		private DateTime? GetPassportGivenDate(string passportGiven)
		{
			string match = Regex.Match(passportGiven, @"\d\d\.\d\d\.\d\d\d\d").Value;
			DateTime result = DateTime.MinValue;
			IFormatProvider CIProvider = CultureInfo.InvariantCulture;
			DateTimeStyles DTStyles = DateTimeStyles.None;
			if (!string.IsNullOrEmpty(match) && DateTime.TryParseExact(match, "dd.MM.yyyy", CIProvider, DTStyles, out result))
			{
				return result;
			}
			else
			{
				return null;
			}
		}

		/// <summary>
		/// Same mapping as the contact part of GetControlPersonFromRow, but snils, birthday and
		/// address country are not read here, so they stay unset.
		/// </summary>
		private ContactInfo GetContactInfoFromRow(ContactDS.ContactRow row)
		{
			var contactInfo = new ContactInfo();

			contactInfo.ContactId = row.contact_id;
			contactInfo.Lastname = row.lastname;
			contactInfo.Firstname = row.firstname;
			contactInfo.Middlename = row.middlename;
			contactInfo.Inn = row.inn;
			contactInfo.PassportSeries = row.passport_series;
			contactInfo.PassportNumber = row.passport_number;
			contactInfo.PassportGiven = Regex.Replace(row.passport_given, @"\d\d\.\d\d\.\d\d\d\d", string.Empty).Trim();
			contactInfo.PassportGivenDate = GetPassportGivenDate(row.passport_given);
			contactInfo.IsPhysical = row.type_id == physicalPersonId;
			contactInfo.Ogrn = row.ogrn;
			contactInfo.Phone = row.phone;
      if (!string.IsNullOrEmpty(row.director))
      {
        string[] arr = row.director.Split(' ');
        if (arr.Length >= 1)
        {
          contactInfo.HeadLastname = arr[0];
        }
        if (arr.Length >= 2)
        {
          contactInfo.HeadFirstname = arr[1];
        }
        if (arr.Length >= 3)
        {
          contactInfo.HeadMiddlename = arr[2];
        }
      }
			{
				var contactAddress = new ContactAddress
				{
					PostIndex = !row.Ispost_indexNull() ? row.post_index : "",
					Region = !row.Isregion1Null() ? row.region1 : "",
					City = !row.IscityNull() ? row.city : "",
					AAddress = !row.Isa_addressNull() ? row.a_address : "",
				};
				if (!row.Isid_regionNull()) contactAddress.RegionId = row.id_region;
				contactInfo.AddressFact = contactAddress;
			}

			{
				var contactAddress = new ContactAddress
				{
					PostIndex = !row.Ispost_index2Null() ? row.post_index2 : "",
					Region = !row.Isregion2Null() ? row.region2 : "",
					City = !row.Iscity2Null() ? row.city2 : "",
					AAddress = !row.Isa_address2Null() ? row.a_address2 : "",
				};
				if (!row.Isid_region_postalNull()) contactAddress.RegionId = row.id_region_postal;
				contactInfo.AddressPostal = contactAddress;
			}

			return contactInfo;
		}

		/// <summary>
		/// Builds a one-row ControlPersonDS for insert or update. Dates are truncated to midnight,
		/// and nullable values are written only when present. The two region ids are explicitly set
		/// to DBNull when absent.
		/// </summary>
		private ControlPersonDS GetDSFromControlPerson(ControlPerson controlPerson)
		{
			var ds = new ControlPersonDS();
			var row = ds.ControlPerson.NewControlPersonRow();
			row.control_person_id = controlPerson.ControlPersonId;
			row.control_type = controlPerson.ControlType;
			row.start_control_date = controlPerson.StartControlDate.Date;
			if (controlPerson.FinishControlDate.HasValue) row.finish_control_date = controlPerson.FinishControlDate.Value.Date;
			row.items_data = controlPerson.ItemsData;
      row.control_types_changelog = controlPerson.ControlChangeLog;
      row.loaded_info_source = controlPerson.InformationSource;

			if (controlPerson.Contact.ContactId.HasValue) row.contact_id = controlPerson.Contact.ContactId.Value;

			row.lastname = controlPerson.Contact.Lastname;
			row.firstname = controlPerson.Contact.Firstname;
			row.middlename = controlPerson.Contact.Middlename;
			// Birthday is written only when present and, like the control dates, without its time
			// part.
			if (controlPerson.Contact.Birthday.HasValue) row.birthday = controlPerson.Contact.Birthday.Value.Date;
			row.inn = controlPerson.Contact.Inn;
			row.snils = controlPerson.Contact.Snils;

			var contactAddress = controlPerson.Contact.AddressFact;
			row.post_index = contactAddress.PostIndex;
			row.region1 = contactAddress.Region;
			row.city = contactAddress.City;
			row.a_address = contactAddress.AAddress;
			if (contactAddress.RegionId.HasValue)
			{
				row.id_region = contactAddress.RegionId.Value;
			}
			else
			{
				row.Setid_regionNull();
			}

			contactAddress = controlPerson.Contact.AddressPostal;
			row.post_index2 = contactAddress.PostIndex;
			row.region2 = contactAddress.Region;
			row.city2 = contactAddress.City;
			row.a_address2 = contactAddress.AAddress;
			if (contactAddress.RegionId.HasValue)
			{
				row.id_region_postal = contactAddress.RegionId.Value;
			}
			else
			{
				row.Setid_region_postalNull();
			}

			row.passport_number = controlPerson.Contact.PassportNumber;
			row.passport_series = controlPerson.Contact.PassportSeries;
			row.passport_given = controlPerson.Contact.PassportGiven;
			// The issue date is appended as " dd.MM.yyyy" unless that exact string is already in
			// PassportGiven, so a round trip through GetControlPersonFromRow does not add it
			// twice: PassportGiven "<issuer>" with a date gives "<issuer> dd.MM.yyyy".
			if (controlPerson.Contact.PassportGivenDate.HasValue)
			{
				string passportGivenDateStr = controlPerson.Contact.PassportGivenDate.Value.Date.ToString("dd.MM.yyyy");
				if (controlPerson.Contact.PassportGiven == null || !controlPerson.Contact.PassportGiven.Contains(passportGivenDateStr))
				{
					row.passport_given += string.Format(" {0}", passportGivenDateStr);
				}
			}
			
			// Ties the saved row to this object's procedure regardless of the procedure the
			// ControlPerson was read from.
			row.manproc_id = _manprocId;

			row.type_id = controlPerson.Contact.IsPhysical ? physicalPersonId : organizationId;
			row.passport_id = passportId;
			// Sex is computed from the name parts just written to the row, so it always follows
			// the current name; see IsMale.
			row.sex = IsMale(row.middlename , row.lastname);
			// Head name parts are passed to StringUtils.FullName in first, middle, last order.
			row.director = StringUtils.FullName(controlPerson.Contact.HeadFirstname, controlPerson.Contact.HeadMiddlename,
				controlPerson.Contact.HeadLastname);

			row.phone = controlPerson.Contact.Phone;
			row.ogrn = controlPerson.Contact.Ogrn;

			ds.ControlPerson.AddControlPersonRow(row);
			return ds;
		}

		/// <summary>
		/// Contact counterpart of GetDSFromControlPerson, with the same address, passport and sex
		/// handling. It writes no manproc_id, snils or birthday.
		/// </summary>
		private ContactDS GetContactDSFromContactInfo(ContactInfo contactInfo)
		{
			var ds = new ContactDS();
			var row = ds.Contact.NewContactRow();
			if (contactInfo.ContactId.HasValue) row.contact_id = contactInfo.ContactId.Value;
			row.lastname = contactInfo.Lastname;
			row.firstname = contactInfo.Firstname;
			row.middlename = contactInfo.Middlename;
			row.inn = contactInfo.Inn;

			var contactAddress = contactInfo.AddressFact;
			row.post_index = contactAddress.PostIndex;
			row.region1 = contactAddress.Region;
			row.city = contactAddress.City;
			row.a_address = contactAddress.AAddress;
			if (contactAddress.RegionId.HasValue)
			{
				row.id_region = contactAddress.RegionId.Value;
			}
			else
			{
				row.Setid_regionNull();
			}

			contactAddress = contactInfo.AddressPostal;
			row.post_index2 = contactAddress.PostIndex;
			row.region2 = contactAddress.Region;
			row.city2 = contactAddress.City;
			row.a_address2 = contactAddress.AAddress;
			if (contactAddress.RegionId.HasValue)
			{
				row.id_region_postal = contactAddress.RegionId.Value;
			}
			else
			{
				row.Setid_region_postalNull();
			}

			row.passport_series = contactInfo.PassportSeries;
			row.passport_number = contactInfo.PassportNumber;
			row.passport_given = contactInfo.PassportGiven;
			if (contactInfo.PassportGivenDate.HasValue)
			{
				string passportGivenDateStr = contactInfo.PassportGivenDate.Value.Date.ToString("dd.MM.yyyy");
				if (contactInfo.PassportGiven == null || !contactInfo.PassportGiven.Contains(passportGivenDateStr))
				{
					row.passport_given += string.Format(" {0}", passportGivenDateStr);
				}
			}

			row.passport_id = passportId;
			row.sex = IsMale(row.middlename, row.lastname);

			row.type_id = contactInfo.IsPhysical ? physicalPersonId : organizationId;
			row.director = StringUtils.FullName(contactInfo.HeadFirstname, contactInfo.HeadMiddlename,
				contactInfo.HeadLastname);

			row.phone = contactInfo.Phone;
			row.ogrn = contactInfo.Ogrn;

			ds.Contact.AddContactRow(row);
			return ds;
		}

		/// <summary>
		/// Определяет пол по отчеству или фамилии
		/// </summary>
		/// <param name="middlename"></param>
		/// <param name="lastname"></param>
		/// <returns></returns>
		private bool IsMale(string middlename, string lastname = "")
		{
			bool male = false;
			bool female = false;
			if (!string.IsNullOrEmpty(middlename))
			{
				StringUtils.CheckGenderByMiddleName(middlename, ref male, ref female);
				if (male || female)
				{
					return male;
				}
				else
				{
					return true;
				}
			}
			else
			{
				if (!string.IsNullOrEmpty(lastname))
				{
					StringUtils.CheckGenderByLastName(lastname, ref male, ref female);
					if (male || female)
					{
						return male;
					}
					else
					{
						return true;
					}
				}
				else
				{
					return true;
				}
			}
		}

		/// <summary>
		/// Сравнение имен контрол персонов. Нужно для сравнения разных
		/// контр. лиц в одном производстве
		/// </summary>
		/// <param name="personA"></param>
		/// <param name="personB"></param>
		/// <returns>true если имена одинаковы, использую lastname, firstname, middlename при сравнении</returns>
		public bool IsNamesSame(ControlPerson personA, ControlPerson personB)
		{
			if (personA.Contact.IsPhysical != personB.Contact.IsPhysical) return false;

			string lastnameA = personA.Contact.Lastname;
			string lastnameB = personB.Contact.Lastname;
			if (personA.Contact.IsPhysical)
			{
				if (!CompareIgnoreCase(personA.Contact.Lastname, personB.Contact.Lastname)) return false;
				if (!CompareIgnoreCase(personA.Contact.Firstname, personB.Contact.Firstname)) return false;
				if (!CompareIgnoreCase(personA.Contact.Middlename, personB.Contact.Middlename)) return false;
			}
			else
			{
				lastnameA = Regex.Replace(personA.Contact.Lastname, "[\"'«»]", string.Empty);
				lastnameB = Regex.Replace(personB.Contact.Lastname, "[\"'«»]", string.Empty);
				if (!CompareIgnoreCase(lastnameA, lastnameB)) return false;

			}

			return true;
		}

    private bool CompareIgnoreCase(string strA, string strB)
    {
      // String.Compare with ignoreCase true compares under the current culture. Two nulls compare
      // equal, and null never equals a non-null string.
      return String.Compare(strA, strB, true) == 0;
    }

    /// <summary>
		/// Получить контрол персонов по решению об админ. правонарушении
		/// </summary>
		/// <param name="prosecutionId"></param>
		/// <returns></returns>
		public IList<ControlPerson> GetControlPersonsByProsecution(int prosecutionId)
		{
			var ds = _controlPersonDao.GetControlPersonsByProsecution(prosecutionId, _manprocId);
			List<ControlPerson> controlPersons = new List<ControlPerson>();
			foreach (ControlPersonDS.ControlPersonRow row in ds.ControlPerson)
			{
				ControlPerson controlPerson = GetControlPersonFromRow(row);
				controlPersons.Add(controlPerson);
			}
			return controlPersons;
		}

    /// <summary>
    /// Вспомогательная функция, которая конвертирует строку в список Control Person change log info
    /// </summary>
    /// <returns></returns>
    public List<ControlPersonChangeLogInfo> GetControlPersonControlsInfo(String controlsInfoStr)
    {
      if (String.IsNullOrEmpty(controlsInfoStr)) 
        return new List<ControlPersonChangeLogInfo>();

      List<ControlPersonChangeLogInfo> result = new List<ControlPersonChangeLogInfo>();
      using (var reader = new StringReader(controlsInfoStr))
      {
        String logStr = String.Empty;        
        while (reader.Peek() != -1)
        {
          logStr = reader.ReadLine();
          const String periodPattern = @"С [0-3]\d\.(0\d|1[0-2])\.\d{4}\s*г\. по [0-3]\d.(0\d|1[0-2])\.\d{4}\s*г\.";
          const String startPattern = @"С [0-3]\d\.(0\d|1[0-2])\.\d{4}\s*г\. (по настоящее время)*";
          const String datePattern = @"[0-3]\d\.(0\d|1[0-2])\.\d{4}";

          ControlPersonChangeLogInfo modeficationInfo = new ControlPersonChangeLogInfo();
          string startDateStr = String.Empty;
          string finishDateStr = String.Empty;
          string controlType = String.Empty;

          // Пропускаем записи, которые не совпали с регулярным выражением для записи логов,
          // и получаем даты начала и окончания мониторинга
          var startFinishDatesMatches = Regex.Matches(logStr, periodPattern);
          if (startFinishDatesMatches.Count > 0)
          {
            // A closed period must contain exactly two dates inside its matched text; otherwise
            // the line is skipped.
            var dateMatches = Regex.Matches(startFinishDatesMatches[0].Value, datePattern);
            if (dateMatches.Count != 2) continue;
            startDateStr = dateMatches[0].Value;
            finishDateStr = dateMatches[1].Value;
          }
          else
          {
            // An open period must contain exactly one date; FinishControlDate then stays unset.
            startFinishDatesMatches = Regex.Matches(logStr, startPattern);
            if (startFinishDatesMatches.Count <= 0) continue;
            var dateMatches = Regex.Matches(startFinishDatesMatches[0].Value, datePattern);
            if (dateMatches.Count != 1) continue;
            startDateStr = dateMatches[0].Value;
          }          

          // Получаем название мониторинга
          if (startFinishDatesMatches.Count > 0)
          {
            // выцепляем наименование мониторинга
            var finishPeriodMatch = Regex.Matches(logStr, 
              String.Format(@"{0}\s*г\. (по настоящее время)*", datePattern));            

            // The name starts after the last "<date> г." match, including any trailing "по
            // настоящее время". In "С d1 г. по d2 г. Name" the last match is "d2 г. ", and in "С
            // d1 г. по настоящее время Name" it is "d1 г. по настоящее время"; either way
            // controlType is "Name".
            var lastMatch = finishPeriodMatch[finishPeriodMatch.Count - 1];
            var indexPeriod = lastMatch.Index + lastMatch.Length;
            
            controlType = logStr.Substring(indexPeriod).Trim();
            modeficationInfo.ControlTypeName = controlType;
            // The name is also declined into the ablative case and stored as ControlTypeNameTP.
            controlType = DeclensionUtils.GetTextToPadezh(controlType, Padezh.Ablative);
            modeficationInfo.ControlTypeNameTP = controlType;
          }

          // Заполняем объект ControlPersonChangeLogInfo и добавляем его в список
          DateTime parsedDate = DateTime.MinValue;
          // Dates are parsed with DateTime.TryParse under the current culture. A finish date that
          // fails to parse drops the whole line even though the start date was already set.
          if (DateTime.TryParse(startDateStr, out parsedDate))
          {
            modeficationInfo.StartControlDate = parsedDate;
            if (!String.IsNullOrEmpty(finishDateStr))
            {
              if (!DateTime.TryParse(finishDateStr, out parsedDate)) continue;
              modeficationInfo.FinishControlDate = parsedDate;
            }            

            if (!String.IsNullOrEmpty(controlType))
            {
              result.Add(modeficationInfo);
            }
            
          }

        }

      }

      // Entries with a finish date come first and open periods after them; within each group
      // entries are ordered by start date, earliest first.
      result = result.OrderByDescending(item => item.FinishControlDate.HasValue).ThenBy(item => item.StartControlDate).ToList();

      return result;
    }
	}
}
