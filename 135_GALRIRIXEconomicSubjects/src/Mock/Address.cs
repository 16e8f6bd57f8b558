/*
 * Plain in-memory address holding zip code, address line, city and province, each starting as an
 * empty string. CopyFrom fills it from another address through AddressUtil.CopyFromTo, and
 * AddressLine is virtual so a subclass can compute it.
 */
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS.USettings;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Mock
{
	public class Address : IAddress, IAddressWithCustomProvince, IAddressWithoutProvince
	{
		#region IAddress Members

		private string m_ZipCode = "";
		public string ZipCode
		{
			get
			{
				return m_ZipCode;
			}
			set
			{
				m_ZipCode = value;
			}
		}

		private string m_AddressLine = "";
		public virtual string AddressLine
		{
			get
			{
				return m_AddressLine;
			}
			set
			{
				m_AddressLine = value;
			}
		}

		private string m_City = "";
		public string City
		{
			get
			{
				return m_City;
			}
			set
			{
				m_City = value;
			}
		}

		private string m_Province = "";
		public string Province
		{
			get
			{
				return m_Province;
			}
			set
			{
				m_Province = value;
			}
		}

		/// <summary>
		/// Casting this to IAddress makes overload resolution see the address interface, not the
		/// class.
		/// </summary>
		public void CopyFrom(IAddress a)
		{
			AddressUtil.CopyFromTo(a, (IAddress)this);
		}

		#endregion
	}
}
