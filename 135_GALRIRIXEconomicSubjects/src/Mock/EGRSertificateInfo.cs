/*
 * Holds certificate data (date, registrator, number, series) and exclusion data (date, number) in
 * one object, so both interfaces can be served by the same instance. Dates default to
 * DateTime.MinValue and strings to empty, so unset values are not null unless null is assigned.
 */
using System;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Mock
{
	public class EGRSertificateInfo : IEGRSertificateInfo, IEGRExclusionInfo
	{
		#region IEGRSertificateInfo Members

		private DateTime m_Date = DateTime.MinValue;
		public DateTime Date
		{
			get { return m_Date; }
			set { m_Date = value; }
		}

		private string m_Registrator = "";
		public string Registrator
		{
			get { return m_Registrator; }
			set { m_Registrator = value; }
		}

		private string m_Number = "";
		public string Number
		{
			get { return m_Number; }
			set { m_Number = value; }
		}

		private string m_Series = "";
		public string Series
		{
			get { return m_Series; }
			set { m_Series = value; }
		}

		/// <summary>
		/// Subject hands out one instance of this class for both the certificate and the exclusion
		/// view.
		/// </summary>
		private DateTime m_ExclusionDate = DateTime.MinValue;
		public DateTime ExclusionDate
		{
			get { return m_ExclusionDate; }
			set { m_ExclusionDate = value; }
		}

		private string m_ExclusionNumber = "";
		public string ExclusionNumber
		{
			get { return m_ExclusionNumber; }
			set { m_ExclusionNumber = value; }
		}

		#endregion
	}
}
