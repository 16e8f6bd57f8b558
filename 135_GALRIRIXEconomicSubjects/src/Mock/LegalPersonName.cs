/*
 * Stores a full name, a short name and a NameTo form; all three start as string.Empty, so reading
 * an unset value gives an empty string rather than null.
 */
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Subjects.NumberingProcessor;

namespace GALRIRIX.Economic.Subjects.Mock
{
	public class LegalPersonName:ILegalPersonName
	{
		#region ILegalPersonName Members

		private string m_Name=string.Empty;
		public string Name
		{
			get
			{
				return m_Name;
			}
			set
			{
				m_Name=value;
			}
		}

		private string m_ShortName=string.Empty;
		public string ShortName
		{
			get
			{
				return m_ShortName;
			}
			set
			{
				m_ShortName=value;
			}
		}

        private string m_NameTo = string.Empty;
        public string NameTo
		{
			get
			{
				return m_NameTo;
			}
			set
			{
				m_NameTo=value;
			}
		}

		#endregion
	}
}
