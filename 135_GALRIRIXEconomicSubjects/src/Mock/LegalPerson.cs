/*
 * In-memory legal entity built on Subject, adding an id, registration codes, names and a custom
 * field list. Id starts as Guid.Empty boxed as object. The custom field list is created with the
 * object and has no setter, so callers modify it in place. Chief is created on first read.
 */
using System;
using System.Data.SqlClient;
using System.ComponentModel;
using System.Collections;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS.USettings;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Subjects.NumberingProcessor;

namespace GALRIRIX.Economic.Subjects.Mock
{
	public class LegalPerson : Subject, ILegalPerson, IAdditionalDataLegalPerson
	{
		private object m_Id = Guid.Empty;
		private IList m_CustomFields = new ArrayList();

		public LegalPerson() {}

		/// <summary>
		/// Sets only the two names; every code such as INN stays null.
		/// </summary>
		public LegalPerson(string aName, string aShortName)
		{
			Name = aName;
			ShortName = aShortName;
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
		

		#region ILegalPerson Members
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
		public string KPP { get; set; }

		[Localizable(true)]
		public string OGRN { get; set; }

		[Localizable(true)]
		public string Name { get; set; }

		[Localizable(true)]
		public string ShortName { get; set; }

        [Localizable(true)]
        public string NameTo
		{
			get;
            set;
		}

		#endregion

		#region ILegalPerson Members

		public IList CustomFields
		{
			get
			{
				return m_CustomFields;
			}
		}

		#endregion

		/// <summary>
		/// Reports LegalPerson as the concrete type, filling the abstract member declared by
		/// Subject.
		/// </summary>
		public override Type Type
		{
			get
			{
				return typeof (LegalPerson);
			}
		}

		private ChiefInfo m_Chief = null;
		public IChiefInfo Chief
		{
			get
			{
				if (m_Chief == null) m_Chief = new ChiefInfo();
				return m_Chief;
			}
		}
	}
}
