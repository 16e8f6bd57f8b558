/*
 * In-memory implementations of the economic-subject interfaces: names, birth data, tax codes,
 * addresses, registration certificate data, persons, chiefs, banks and bank accounts. All values
 * live in plain fields and nothing is persisted. FullDefAddressed maps an AddressType to one of
 * three lazily created addresses, and Subject builds on it with contacts, bank accounts,
 * registration data and numbering settings that NaturalPerson and LegalPerson inherit. Bank
 * accounts and contacts are made by the subject's Add methods, which pass the subject to their
 * constructors and append them to its lists. BankAccount.Delete reaches into the owner's internal
 * list and main-account field to unlink itself, while Subject.Delete removes the subject from a
 * Home's items when one was supplied.
 */
using System;
using System.Collections;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS.USettings;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.NumberingProcessor;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.Mock
{
    /// <summary>
    /// The full, short and NameTo forms of a legal person's name all start as empty strings rather
    /// than null.
    /// </summary>
    public class LegalPersonName : ILegalPersonName
    {
        private String m_Name = String.Empty;
        private String m_ShortName = String.Empty;
        private String m_NameTo = String.Empty;

        public String Name
        {
            get
            {
                return m_Name;
            }
            set
            {
                m_Name = value;
            }
        }

        public String ShortName
        {
            get
            {
                return m_ShortName;
            }
            set
            {
                m_ShortName = value;
            }
        }

        public String NameTo
        {
            get
            {
                return m_NameTo;
            }
            set
            {
                m_NameTo = value;
            }
        }

    }

    /// <summary>
    /// BirthDate is nullable and starts null, unlike NaturalPerson.BirthDate, which starts at
    /// DateTime.MinValue; BirthPlace also starts null.
    /// </summary>
    public class Born : IBorn
    {
        private DateTime? m_BirthDate;

        private String m_BirthPlace;

        public String BirthPlace
        {
            get { return m_BirthPlace; }
            set { m_BirthPlace = value; }
        }

        public DateTime? BirthDate
        {
            get { return m_BirthDate; }
            set { m_BirthDate = value; }
        }
    }

    /// <summary>
    /// Tax and registry codes are held as free strings with no format checks; each starts empty, so
    /// readers see "" rather than null until it is set.
    /// </summary>
    public class RussianTuxInfo : IRussianTaxInfoLegalPerson
    {
        private String m_INN = String.Empty;

        private String m_OKFS = String.Empty;

        private String m_OKOPF = String.Empty;

        private String m_OKPO = String.Empty;

        private String m_OKVED = String.Empty;

        private String m_KPP = String.Empty;

        private String m_OGRN = String.Empty;
        public String INN
        {
            get { return m_INN; }
            set { m_INN = value; }
        }

        public String OKFS
        {
            get { return m_OKFS; }
            set { m_OKFS = value; }
        }

        public String OKOPF
        {
            get { return m_OKOPF; }
            set { m_OKOPF = value; }
        }

        public String OKPO
        {
            get { return m_OKPO; }
            set { m_OKPO = value; }
        }

        public String OKVED
        {
            get { return m_OKVED; }
            set { m_OKVED = value; }
        }

        public String KPP
        {
            get { return m_KPP; }
            set { m_KPP = value; }
        }
        public String OGRN
        {
            get { return m_OGRN; }
            set { m_OGRN = value; }
        }
    }

    /// <summary>
    /// The four address parts start as "", which AddressWithExtraFields relies on when it compares
    /// AddressLine with "".
    /// </summary>
    public class Address : IAddress, IAddressWithCustomProvince
    {
        private String m_ZipCode = "";
        private String m_AddressLine = "";
        private String m_City = "";
        private String m_Province = "";

        public String ZipCode
        {
            get { return m_ZipCode; }
            set { m_ZipCode = value; }
        }

        public virtual String AddressLine
        {
            get { return m_AddressLine; }
            set { m_AddressLine = value; }
        }

        public String City
        {
            get { return m_City; }
            set { m_City = value; }
        }

        public String Province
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
        /// AddressUtil does the field copying, so it, not this class, decides which members are
        /// copied.
        /// </summary>
        public void CopyFrom(IAddress a)
        {
            AddressUtil.CopyFromTo(a, this);
        }
    }

    /// <summary>
    /// Adds street, house, building and flat parts, each starting empty, and derives the address
    /// line from them when no line was set explicitly.
    /// </summary>
    public class AddressWithExtraFields : Address
    {
        private String m_HouseNumber = "";
        private String m_FlatNumber = "";
        private String m_Building = "";
        private String m_Street = "";
        
        public String HouseNumber
        {
            get { return m_HouseNumber; }
            set { m_HouseNumber = value; }
        }

        public String FlatNumber
        {
            get { return m_FlatNumber; }
            set { m_FlatNumber = value; }
        }

        public String Building
        {
            get
            {
                return m_Building;
            }
            set
            {
                m_Building = value;
            }
        }

        public String Street
        {
            get
            {
                return m_Street;
            }
            set
            {
                m_Street = value;
            }
        }

        /// <summary>
        /// An explicitly assigned line wins. Only while the stored line is "" is a line composed
        /// from the parts, and that composed line is not stored, so later changes to the parts show
        /// on the next read. Assigning "" switches back to the composed form.
        /// </summary>
        public override String AddressLine
        {
            get
            {
                if (base.AddressLine != "")
                {
                    return base.AddressLine;
                }
                return MakeAddressLine();
            }
            set { base.AddressLine = value; }
        }

        /// <summary>
        /// Joins the non-empty parts in the fixed order street, house, building, flat, and writes
        /// ", " before an item only once something is already written. For example Street "S",
        /// HouseNumber "5", Building "" and FlatNumber "12" give "S, д. 5, кв. 12"; all parts empty
        /// give "". A null part is not equal to "", so its label is still written with empty text
        /// after it.
        /// </summary>
        private String MakeAddressLine()
        {
            StringBuilder sb = new StringBuilder();
            
            if (Street != "")
            {
                sb.AppendFormat("{0}", Street);
            }
            if (HouseNumber != "")
            {
                sb.AppendFormat("{0}д. {1}", (sb.Length > 0 ? ", " : ""), HouseNumber);
            }
            if (Building != "")
            {
                sb.AppendFormat("{0}корп. {1}", (sb.Length > 0 ? ", " : ""), Building);
            }
            if (FlatNumber != "")
            {
                sb.AppendFormat("{0}кв. {1}", (sb.Length > 0 ? ", " : ""), FlatNumber);
            }

            return sb.ToString();
        }

    }

    /// <summary>
    /// One object serves both the certificate view and the exclusion view. Dates start at
    /// DateTime.MinValue and strings at "", so an unset date can only be recognised by comparing it
    /// with MinValue.
    /// </summary>
    public class EGRSertificateInfo : IEGRSertificateInfo, IEGRExclusionInfo
    {
        private DateTime m_Date = DateTime.MinValue;
        private string m_Registrator = "";
        private string m_Number = "";
        private string m_Series = "";

        private DateTime m_ExclusionDate = DateTime.MinValue;
        private string m_ExclusionNumber = "";

        public DateTime Date
        {
            get { return m_Date; }
            set { m_Date = value; }
        }

        public string Registrator
        {
            get { return m_Registrator; }
            set { m_Registrator = value; }
        }

        public string Number
        {
            get { return m_Number; }
            set { m_Number = value; }
        }

        public string Series
        {
            get { return m_Series; }
            set { m_Series = value; }
        }

        public DateTime ExclusionDate
        {
            get { return m_ExclusionDate; }
            set { m_ExclusionDate = value; }
        }

        public string ExclusionNumber
        {
            get { return m_ExclusionNumber; }
            set { m_ExclusionNumber = value; }
        }
    }

	/// <summary>
	/// Keeps three separate addresses plus two selectors, the default one and the one for
	/// notification, that pick among them; both selectors start at Legal.
	/// </summary>
	public class FullDefAddressed : IFullDefNotifyAddressed
	{
		private IAddress m_Address;
		private IAddress m_RealAddress;
		private IAddress m_LegalAddress;
		
		/// <summary>
		/// Legal and Real map to their own addresses; every other AddressType value falls through
		/// to the general Address.
		/// </summary>
		public IAddress GetAddress( AddressType atype )
		{
			switch ( atype )
			{
				case AddressType.Legal:
				{
					return LegalAddress;
				}
				case AddressType.Real:
				{
					return RealAddress;
				}
				default:
				{
					return Address;
				}
			}
		}

		private AddressType m_DefaultAddressType = AddressType.Legal;
		public AddressType DefaultAddressType
		{
			get
			{
				return m_DefaultAddressType;
			}
			set
			{
				m_DefaultAddressType = value;
			}
		}

		/// <summary>
		/// Resolved through GetAddress on each read, so changing DefaultAddressType at once changes
		/// which object is returned.
		/// </summary>
		public IAddress DefaultAddress
		{
			get
			{
				return GetAddress( DefaultAddressType );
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
				m_AddressTypeForNotify = value;
			}
		}

		/// <summary>
		/// Resolved the same way as DefaultAddress but driven by AddressTypeForNotify, so the two
		/// can point at different addresses.
		/// </summary>
		public IAddress AddressForNotify
		{
			get
			{
				return GetAddress( AddressTypeForNotify );
			}
		}

		/// <summary>
		/// Created as an AddressWithExtraFields on first read, so callers never get null. Assigning
		/// null only makes the next read create a fresh empty address. RealAddress and LegalAddress
		/// follow the same pattern.
		/// </summary>
		public IAddress Address
		{
			get
			{
				if ( m_Address == null )
				{
					m_Address = new AddressWithExtraFields();
				}
				return m_Address;
			}
			set
			{
				m_Address = value;
			}
		}

		public IAddress RealAddress
		{
			get
			{
				if ( m_RealAddress == null )
				{
					m_RealAddress = new AddressWithExtraFields();
				}
				return m_RealAddress;
			}
			set
			{
				m_RealAddress = value;
			}
		}

		public IAddress LegalAddress
		{
			get
			{
				if ( m_LegalAddress == null )
				{
					m_LegalAddress = new AddressWithExtraFields();
				}
				return m_LegalAddress;
			}
			set
			{
				m_LegalAddress = value;
			}
		}

		/// <summary>
		/// AddressUtil does the copying and receives both objects as IFullDefAddressed.
		/// </summary>
		public void CopyFrom( IFullDefAddressed fda )
		{
			AddressUtil.CopyFromTo( fda, this );
		}
	}

	/// <summary>
	/// Base for natural and legal persons: contact data, bank accounts, contacts, registration data
	/// and numbering settings, with address handling inherited from FullDefAddressed.
	/// </summary>
	public abstract class Subject : FullDefAddressed, ISubject
	{
        /// <summary>
        /// Each concrete subclass returns its own class here: NaturalPerson or LegalPerson.
        /// </summary>
        public abstract Type Type { get; }
        private IHome m_Home;

        private string m_Blocker;

        public String Blocker
        {
            get { return m_Blocker; }
            set { m_Blocker = value; }
        }

		private string m_Note = "";
		public string Email
		{
			get
			{
				return m_Email;
			}
			set
			{
				m_Email = value;
			}
		}

		public string Phone
		{
			get
			{
				return m_Phone;
			}
			set
			{
				m_Phone = value;
			}
		}
        private bool m_IsSender;

        public bool IsSender
        {
            get { return m_IsSender; }
            set { m_IsSender = value; }
        }

		public string Note
		{
			get
			{
				return m_Note;
			}
			set
			{
				m_Note = value;
			}
		}
		
		/// <summary>
		/// Internal so that BankAccount.Delete can remove an account directly. BankAccounts and
		/// Contacts return these same list objects, not copies, so callers change them in place.
		/// </summary>
		internal ArrayList m_BankAccounts = new ArrayList();
		internal ArrayList m_Contacts = new ArrayList();
		
		private string m_Email = "";
		private string m_Phone = "";
        
        public Subject() { }
		/// <summary>
		/// The home is used only by Delete; the parameterless constructor leaves it null, which
		/// turns Delete into a no-op.
		/// </summary>
		public Subject( IHome home )
		{
            m_Home = home;
		}
        /// <summary>
        /// Created lazily by EGRInfo and shared by EGRSertificate and EGRExclusion, so values
        /// written through one view are read back through the other.
        /// </summary>
        private EGRSertificateInfo m_EGRSertificateInfo;

        private EGRSertificateInfo EGRInfo()
        {
            if (m_EGRSertificateInfo == null)
            {
                m_EGRSertificateInfo = new EGRSertificateInfo();
            }
            return m_EGRSertificateInfo;
        }
        public IEGRSertificateInfo EGRSertificate
        {
            get
            {
                return EGRInfo();
            }
        }
        public IEGRExclusionInfo EGRExclusion
        {
            get
            {
                return EGRInfo();
            }
        }
		/// <summary>
		/// Empty here and virtual, so a subclass can react to an edit starting within a
		/// transaction.
		/// </summary>
		public virtual void StartEdit( ITransaction t )
		{
		}
		
		/// <summary>
		/// The transaction is not used. Removal happens at once, and only when the home is the
		/// concrete Home type; otherwise the call has no effect.
		/// </summary>
		public virtual void Delete( ITransaction t )
		{
            Home h = m_Home as Home;
            if (h != null)
            {
                h.EconomicItems.Remove(this);
            }
		}
		/// <summary>
		/// Independent of m_BankAccounts: adding an account never sets it, and BankAccount.Delete
		/// clears it when the account being removed is the main one.
		/// </summary>
		internal IBankAccount m_MainBankAccount;
		/// <summary>
		/// Creates an account bound to this subject, attaches the bank, appends the account and
		/// returns it. Nothing stops several accounts with the same bank.
		/// </summary>
		public IBankAccount AddBankAccount( IBank b )
		{
			BankAccount ba = new BankAccount( this );
			ba.Bank = b;
			m_BankAccounts.Add( ba );
			return ba;
		}

		public IBankAccount MainBankAccount
		{
			get
			{
				return m_MainBankAccount;
			}
			set
			{
				m_MainBankAccount = value;
			}
		}

		public IList BankAccounts
		{
			get
			{
				return m_BankAccounts;
			}
		}

		public IList Contacts
		{
			get
			{
				return m_Contacts;
			}
		}

		/// <summary>
		/// Follows the same pattern as AddBankAccount: the contact is built with this subject,
		/// typed, appended to Contacts and returned.
		/// </summary>
		public IContactInfo AddContactInfo( IContactType ct )
		{
			ContactInfo c = new ContactInfo(this);
			c.ContactType = ct;
			m_Contacts.Add( c );
			return c;
		}

		/// <summary>
		/// Incoming and outgoing numbering settings are separate objects, each created empty on
		/// first read, so these getters never return null.
		/// </summary>
		private INumberingSettings m_IncomingNumberingSettings;
		public INumberingSettings IncomingNumberingSettings
		{   
			get
			{
				if ( m_IncomingNumberingSettings == null )
				{
					m_IncomingNumberingSettings = new NumberingSettings();
				}
				return m_IncomingNumberingSettings;
			}
			set
			{
				m_IncomingNumberingSettings = value;
			}
		}
		private INumberingSettings m_OutcomingNumberingSettings;
		public INumberingSettings OutcomingNumberingSettings
		{
			get
			{
				if ( m_OutcomingNumberingSettings == null )
				{
					m_OutcomingNumberingSettings = new NumberingSettings();
				}
				return m_OutcomingNumberingSettings;
			}
			set
			{
				m_OutcomingNumberingSettings = value;
			}
		}

	}

	/// <summary>
	/// Strings start empty and DateOfIssuance starts at DateTime.MinValue rather than null, so an
	/// unset issue date reads as MinValue.
	/// </summary>
	public class NaturalPersonPassport : INaturalPersonPassportInfo
	{
		private string m_Series = "";
		private string m_Number = "";
        private DateTime? m_DateOfIssuance = DateTime.MinValue;
		private string m_WhoIssued = "";

		public string Series
		{
			get
			{
				return m_Series;
			}
			set
			{
				m_Series = value;
			}
		}

		public string Number
		{
			get
			{
				return m_Number;
			}
			set
			{
				m_Number = value;
			}
		}

        public DateTime? DateOfIssuance
		{
			get
			{
				return m_DateOfIssuance;
			}
			set
			{
				m_DateOfIssuance = value;
			}
		}

		public string WhoIssued
		{
			get
			{
				return m_WhoIssued;
			}
			set
			{
				m_WhoIssued = value;
			}
		}
	}

	/// <summary>
	/// Name parts start null, unlike the empty-string defaults of the other holders here.
	/// </summary>
	public class NaturalPersonName : INaturalPersonName
	{
		private string m_FirstName;
		private string m_MiddleName;
		private string m_LastName;

		public string FirstName
		{
			get
			{
				return m_FirstName;
			}
			set
			{
				m_FirstName = value;
			}
		}

		public string MiddleName
		{
			get
			{
				return m_MiddleName;
			}
			set
			{
				m_MiddleName = value;
			}
		}

		public string LastName
		{
			get
			{
				return m_LastName;
			}
			set
			{
				m_LastName = value;
			}
		}
	}

	/// <summary>
	/// Holds its own name, tax codes, job data and birth data directly in fields, plus a passport
	/// and a chief that are created lazily.
	/// </summary>
	public class NaturalPerson : Subject, INaturalPerson
	{
        public object Id {
            get { return m_Id; }
            set { m_Id = value; }
        }
        /// <summary>
        /// Starts as a boxed Guid.Empty. The property accepts any object, so the type of the
        /// identifier is not enforced here.
        /// </summary>
        private object m_Id = System.Guid.Empty;

		public string FirstName
		{
			get
			{
				return m_FirstName;
			}
			set
			{
				m_FirstName = value;
			}
		}
		
		public string MiddleName
		{
			get
			{
				return m_MiddleName;
			}
			set
			{
				m_MiddleName = value;
			}
		}

		public string LastName
		{
			get
			{
				return m_LastName;
			}
			set
			{
				m_LastName = value;
			}
		}

		public string INN
		{
			get
			{
				return m_INN;
			}
			set
			{
				m_INN = value;
			}
		}

		public string OKFS
		{
			get
			{
				return m_OKFS;
			}
			set
			{
				m_OKFS = value;
			}
		}

		public string OKOPF
		{
			get
			{
				return m_OKOPF;
			}
			set
			{
				m_OKOPF = value;
			}
		}

		public string OKPO
		{
			get
			{
				return m_OKPO;
			}
			set
			{
				m_OKPO = value;
			}
		}

		public string OKVED
		{
			get
			{
				return m_OKVED;
			}
			set
			{
				m_OKVED = value;
			}
		}

		public string OGRNIP
		{
			get
			{
				return m_OGRNIP;
			}
			set
			{
				m_OGRNIP = value;
			}
		}

		public string Position
		{
			get
			{
				return m_Position;
			}
			set
			{
				m_Position = value;
			}
		}

		public string Organization
		{
			get
			{
				return m_Organization;
			}
			set
			{
				m_Organization = value;
			}
		}

		public string BirthPlace
		{
			get
			{
				return m_BirthPlace;
			}
			set
			{
				m_BirthPlace = value;
			}
		}

        public bool IsPerformer
        {
            get { return m_IsPerformer; }
            set { m_IsPerformer = value; }
        }

        /// <summary>
        /// Returns the backing list itself, so callers add and remove custom fields in place.
        /// </summary>
        public IList CustomFields
        {
            get
            {
                return m_CustomFields;
            }
        }

		/// <summary>
		/// Created on first read, so Passport is never null; there is no setter, so callers fill in
		/// the returned object.
		/// </summary>
		public INaturalPersonPassportInfo Passport
		{
			get
			{
				if ( m_NaturalPersonPassport == null )
				{
					m_NaturalPersonPassport = new NaturalPersonPassport();
				}
				return m_NaturalPersonPassport;
			}
		}
		private NaturalPersonPassport m_NaturalPersonPassport;
		private IChiefInfo m_ChiefInfo;

		public IChiefInfo Chief 
		{
			get
			{
				if ( m_ChiefInfo == null )
				{
					m_ChiefInfo = new ChiefInfo();
				}
				return m_ChiefInfo;
			}
		}
		private string m_FirstName;
		private string m_MiddleName;
		private string m_LastName;
		private string m_INN;
		private string m_OKFS;
		private string m_OKOPF;
		private string m_OKPO;
		private string m_OKVED;
		private string m_OGRNIP;
		private string m_Position;
		private string m_Organization;
		private string m_BirthPlace;

	    private bool m_IsPerformer;

		/// <summary>
		/// Constructor
		/// </summary>
		public NaturalPerson()
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="aFirstName"> Name</param>
		/// <param name="aMiddleName">MiddleName</param>
		/// <param name="aLastName">LastName</param>
		public NaturalPerson( string aFirstName, string aMiddleName, string aLastName )
		{
			// Assigns through the properties; every other field keeps its default, which for most
			// of them is null.
			FirstName = aFirstName;
			MiddleName = aMiddleName;
			LastName = aLastName;
		}

        private IList m_CustomFields = new ArrayList();

        public override Type Type
        {
            get { return typeof(NaturalPerson); }
        }
        /// <summary>
        /// Starts at DateTime.MinValue rather than null, so a null check does not detect an unset
        /// birth date.
        /// </summary>
        private DateTime? m_BirthDate = DateTime.MinValue;
        public DateTime? BirthDate { 
          get { return m_BirthDate; }
          set { m_BirthDate = value; }
        }
	}
	/// <summary>
	/// A chief's name fields come from NaturalPersonName; this class adds only the basis document
	/// and the position.
	/// </summary>
	public class ChiefInfo : NaturalPersonName, IChiefInfo
	{
		private string m_DocumentBase;
		private string m_Position;

		public string DocumentBase
		{
			get
			{
				return m_DocumentBase;
			}
			set
			{
				m_DocumentBase = value;
			}
		}

		public string Position
		{
			get
			{
				return m_Position;
			}
			set
			{
				m_Position = value;
			}
		}
	}

	/// <summary>
	/// Holds names and tax codes directly in fields that start null, unlike the LegalPersonName and
	/// RussianTuxInfo holders, which start with empty strings.
	/// </summary>
	public class LegalPerson : Subject, ILegalPerson
	{
        public object Id {
            get { return m_Id; }
            set { m_Id = value; }
        }
        public IList CustomFields
        {
            get
            {
                return m_CustomFields;
            }
        }

        /// <summary>
        /// Uses the same boxed Guid.Empty default as NaturalPerson.Id.
        /// </summary>
        private object m_Id = System.Guid.Empty;

		public string INN
		{
			get
			{
				return m_INN;
			}
			set
			{
				m_INN = value;
			}
		}
		
		public string OKFS
		{
			get
			{
				return m_OKFS;
			}
			set
			{
				m_OKFS = value;
			}
		}
		
		public string OKOPF
		{
			get
			{
				return m_OKOPF;
			}
			set
			{
				m_OKOPF = value;
			}
		}
		
		public string OKPO
		{
			get
			{
				return m_OKPO;
			}
			set
			{
				m_OKPO = value;
			}
		}
		
		public string OKVED
		{
			get
			{
				return m_OKVED;
			}
			set
			{
				m_OKVED = value;
			}
		}
		
		public string KPP
		{
			get
			{
				return m_KPP;
			}
			set
			{
				m_KPP = value;
			}
		}
		
		public string OGRN
		{
			get
			{
				return m_OGRN;
			}
			set
			{
				m_OGRN = value;
			}
		}
		
		public string Name
		{
			get
			{
				return m_Name;
			}
			set
			{
				m_Name = value;
			}
		}
		
		public string ShortName
		{
			get
			{
				return m_ShortName;
			}
			set
			{
				m_ShortName = value;
			}
		}
		
		public string NameTo
		{
			get
			{
				return m_NameTo;
			}
			set
			{
				m_NameTo = value;
			}
		}
		
		private string m_INN;
		private string m_OKFS;
		private string m_OKOPF;
		private string m_OKPO;
		private string m_OKVED;
		private string m_KPP;
		private string m_OGRN;

		private string m_Name;
		private string m_ShortName;
		private string m_NameTo;
        private ChiefInfo m_ChiefInfo;

        public override Type Type
        {
            get { return typeof(LegalPerson); }
        }

		/// <summary>
		/// Constructor
		/// </summary>
		public LegalPerson()
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="aName">Name</param>
		/// <param name="aShortName">ShortName</param>
		public LegalPerson( string aName, string aShortName )
		{
			// Only the two names are set; NameTo and the code fields stay null until they are
			// assigned.
			Name = aName;
            ShortName = aShortName;
		}

		/// <summary>
		/// Created lazily like NaturalPerson.Chief; with no setter, the returned ChiefInfo is
		/// edited in place.
		/// </summary>
		public IChiefInfo Chief 
		{
			get
			{
				if ( m_ChiefInfo == null )
				{
					m_ChiefInfo = new ChiefInfo();
				}
				return m_ChiefInfo;
			}
		}
        private IList m_CustomFields = new ArrayList();


    }

	/// <summary>
	/// Bank identifiers are plain strings and stay null until set.
	/// </summary>
	public class BankInfo : IBankInfo
	{
		private string m_BIK;
		private string m_KS;
		private string m_RKC;

		public string BIK
		{
			get
			{
				return m_BIK;
			}
			set
			{
				m_BIK = value;
			}
		}

		public string KS
		{
			get
			{
				return m_KS;
			}
			set
			{
				m_KS = value;
			}
		}

		public string RKC
		{
			get
			{
				return m_RKC;
			}
			set
			{
				m_RKC = value;
			}
		}
	}
	
	/// <summary>
	/// An account belongs to the subject passed at construction, and the public Subject property
	/// offers no way to change it.
	/// </summary>
	public class BankAccount : IBankAccount
	{
		public BankAccount( ISubject em )
		{
			m_Subject = em;
		}
		internal ISubject m_Subject;

		public ISubject Subject
		{
			get
			{
				return m_Subject;
			}
		}

		private IBank m_Bank;
		public IBank Bank
		{
			get
			{
				return m_Bank;
			}
			set
			{
				m_Bank = value;
			}
		}

		private string m_Note;
		public string Note
		{
			get
			{
				return m_Note;
			}
			set
			{
				m_Note = value;
			}
		}

		private string m_RS;
		public string RS
		{
			get
			{
				return m_RS;
			}
			set
			{
				m_RS = value;
			}
		}

		/// <summary>
		/// Unlinks only when the owner is the concrete Subject class. It removes this account from
		/// the owner's list and clears the owner's main account if that pointed here. For any other
		/// ISubject implementation nothing happens, and ArrayList.Remove ignores an account that is
		/// no longer in the list.
		/// </summary>
		public void Delete()
		{
			Subject s = m_Subject as Subject;
			if ( s != null )
			{
				s.m_BankAccounts.Remove( this );
				if ( s.m_MainBankAccount == this )
				{
					s.m_MainBankAccount = null;
				}
			}
		}

	}
}
