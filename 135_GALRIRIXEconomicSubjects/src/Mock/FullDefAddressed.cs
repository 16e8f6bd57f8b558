/*
 * Keeps three addresses (general, real and legal) and two selectors choosing which one is the
 * default and which receives notifications. Each address getter creates an AddressWithExtraFields
 * on first read, and again after being set to null, so it never returns null. DefaultAddress and
 * AddressForNotify resolve through GetAddress on every read, so changing a selector changes which
 * object they return.
 */
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Subjects; 


namespace GALRIRIX.Economic.Subjects.Mock
{
	public class FullDefAddressed:IFullDefNotifyAddressed
	{
		#region IFullDefNotifyAddressed Members

        private AddressType m_DefaultAddressType = AddressType.Legal;
		public AddressType DefaultAddressType
		{
			get
			{
				return m_DefaultAddressType;
			}
			set
			{
				m_DefaultAddressType=value;
			}
		}

		public IAddress DefaultAddress
		{
			get
			{
				return GetAddress(DefaultAddressType);
			}
		}

        private AddressType m_AddressTypeForNotify = AddressType.Legal;
		public AddressType AddressTypeForNotify
		{
			get
			{
				return m_AddressTypeForNotify;
			}
			set
			{
				m_AddressTypeForNotify=value;
			}
		}

		public IAddress AddressForNotify
		{
			get
			{
				return GetAddress(AddressTypeForNotify);
			}
		}

		private IAddress m_Address;  
		public IAddress Address
		{
			get
			{
				if (m_Address == null) m_Address = new AddressWithExtraFields();
				return m_Address;
			}
			set
			{
				m_Address = value;
			}
		}

		private IAddress m_RealAddress;
		public IAddress RealAddress
		{
			get
			{
				if (m_RealAddress == null) m_RealAddress = new AddressWithExtraFields();
				return m_RealAddress;
			}
			set
			{
				m_RealAddress = value;
			}
		}

		private IAddress m_LegalAddress;
		public IAddress LegalAddress
		{
			get
			{
				if (m_LegalAddress == null) m_LegalAddress = new AddressWithExtraFields();
				return m_LegalAddress;
			}
			set
			{
				m_LegalAddress = value;
			}
		}

		/// <summary>
		/// Legal and Real map to their own addresses; any other type falls back to the general
		/// Address, so a selector holding another value still yields an address.
		/// </summary>
		public IAddress GetAddress(AddressType atype)
		{
			switch (atype)
			{
			case AddressType.Legal:
				return LegalAddress;
			case AddressType.Real:
				return RealAddress;
			default:
				return Address;
			}
		}

		#endregion

		#region IFullDefAddressed Members

		public void CopyFrom(IFullDefAddressed fda)
		{
			AddressUtil.CopyFromTo(fda, this);
		}

        #endregion
    }

}
