/*
 * Holds a legal entity's codes (INN, OKFS, OKOPF, OKPO, OKVED, KPP, OGRN) as plain string
 * properties, each starting as string.Empty so reads do not return null unless null is assigned.
 * LegalPerson carries the same codes as auto-properties that start as null; this class stands on
 * its own.
 */
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Subjects.NumberingProcessor;

namespace GALRIRIX.Economic.Subjects.Mock
{
	public class RussianTuxInfo : IRussianTaxInfoLegalPerson
	{
		#region IRussianTaxInfoLegalPerson Members

		private string m_INN=string.Empty;
		public string INN
		{
			get
			{
				return m_INN;
			}
			set
			{
				m_INN=value;
			}
		}

		private string m_OKFS=string.Empty;
		public string OKFS
		{
			get
			{
				return m_OKFS;
			}
			set
			{
				m_OKFS=value;
			}
		}

		private string m_OKOPF=string.Empty;
		public string OKOPF
		{
			get
			{
				return m_OKOPF;
			}
			set
			{
				m_OKOPF=value;
			}
		}

		private string m_OKPO=string.Empty;
		public string OKPO
		{
			get
			{
				return m_OKPO;
			}
			set
			{
				m_OKPO=value;
			}
		}

		private string m_OKVED=string.Empty;
		public string OKVED
		{
			get
			{
				return m_OKVED;
			}
			set
			{
				m_OKVED=value;
			}
		}

		private string m_KPP=string.Empty;
		public string KPP
		{
			get
			{
				return m_KPP;
			}
			set
			{
				m_KPP=value;
			}
		}


		private string m_OGRN=string.Empty;
		public string OGRN
		{
			get
			{
				return m_OGRN;
			}
			set
			{
				m_OGRN=value;
			}
		}

    
		#endregion
 
	}
}
