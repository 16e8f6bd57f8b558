/*
 * In-memory individual built on Subject, carrying name parts, codes, birth and workplace data, a
 * passport and a custom field list. Passport and Chief are created on first read and have no
 * setters, so callers edit the returned objects. Id starts as Guid.Empty, and Type reports
 * NaturalPerson to code working through Subject.
 */
using System;
using System.ComponentModel;
using System.Collections;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Subjects;


namespace GALRIRIX.Economic.Subjects.Mock
{
	public class NaturalPerson : Subject, INaturalPerson, IAdditionalDataNaturalPerson
	{
		private object m_Id = Guid.Empty;
		private IList m_CustomFields = new ArrayList();

		public NaturalPerson() {}

		/// <summary>
		/// Only the three name parts are set; the other string properties stay null, unlike the
		/// passport's fields, which start empty.
		/// </summary>
		public NaturalPerson(string aFirstName, string aMiddleName, string aLastName)
		{
			FirstName = aFirstName;
			MiddleName = aMiddleName;
			LastName = aLastName;
		}

		public object Id
		{
			get
			{
				return m_Id;
			}
			set
			{
				m_Id = value;
			}
		}


		#region INaturalPerson Members

		private NaturalPersonPassport m_Passport = null;
		public INaturalPersonPassportInfo Passport
		{
			get
			{
				if (m_Passport == null) m_Passport = new NaturalPersonPassport();
				return m_Passport;
			}
		}

		/// <summary>
		/// Starts at DateTime.MinValue rather than null, so an unset date still reads as a value;
		/// null appears only when assigned.
		/// </summary>
		private DateTime? m_BirthDate = DateTime.MinValue;
		[Localizable(true)]
		public DateTime? BirthDate
		{
			get { return m_BirthDate; }
			set { m_BirthDate = value; }
		}
		[Localizable(true)]
		public string FirstName { get; set; }

		[Localizable(true)]
		public string MiddleName { get; set; }

		[Localizable(true)]
		public string LastName { get; set; }

		[Localizable(true)]
		public string INN { get; set; }

		[Localizable(true)]
		public string OKFS { get; set; }

		[Localizable(true)]
		public string OKOPF { get; set; }

		[Localizable(true)]
		public string OKPO { get; set; }

		[Localizable(true)]
		public string OKVED { get; set; }

		[Localizable(true)]
		public string OGRNIP { get; set; }

		[Localizable(true)]
		public string Position { get; set; }

		[Localizable(true)]
		public string Organization { get; set; }

		[Localizable(true)]
		public string BirthPlace { get; set; }

		public bool IsPerformer { get; set; }

        #endregion

		#region INaturalPerson Members

		/// <summary>
		/// The list exists from construction and has no setter, so callers add and remove items in
		/// place.
		/// </summary>
		public IList CustomFields
		{
			get
			{
				return m_CustomFields;
			}
		}

		#endregion

		private ChiefInfo m_Chief = null;
		public IChiefInfo Chief
		{
			get
			{
				if (m_Chief == null) m_Chief = new ChiefInfo();
				return m_Chief;
			}
		}

		public override Type Type
		{
			get
			{
				return typeof (NaturalPerson);
			}
		}
    }
}
