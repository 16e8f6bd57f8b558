/*
 * Abstract base for economic subjects, adding to the addresses of FullDefAddressed a note, phone,
 * email, sender flag, blocker, certificate data, bank accounts, contacts and two numbering
 * settings. The certificate and exclusion views share one EGRSertificateInfo created on first use,
 * and both numbering settings are created on first read. The Add methods append bank accounts and
 * contacts and pass this subject to each new item. Delete removes the subject from its home's
 * EconomicItems when the home is a Home.
 */
using System;
using System.Collections;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS.USettings;
using GALRIRIX.Economic.Subjects; 



namespace GALRIRIX.Economic.Subjects.Mock
{
	public abstract class Subject : FullDefAddressed, ISubject, IEGRSertificated, IBankAccounted, IContacted, IPhoned, ISenderable, IFullNumberingSettings, IBlocked
	{
		private string m_Blocker;
		public string Blocker
		{
			get
			{
				return m_Blocker;
			}
			set {
				m_Blocker = value;
			}
		}

		private IHome m_Home = null;
		private string m_Note = "";
		private string fPhone = "";
		private string fEmail = "";
		private bool m_IsSender = false;
	    private EGRSertificateInfo m_EGRSertificateInfo = null;
		internal ArrayList m_BankAccounts = new ArrayList();
        private INumberingSettings m_IncomingNumberingSettings;
        private INumberingSettings m_OutcomingNumberingSettings;

		internal IBankAccount fMainBankAccount = null;

		internal ArrayList m_Contacts = new ArrayList();


		public Subject(){}


		/// <summary>
		/// Only Delete uses the home; with the parameterless constructor it stays null and Delete
		/// does nothing.
		/// </summary>
		public Subject(IHome home)
		{
			this.m_Home = home;
		}

		/// <summary>
		/// Creates the shared certificate object on first use. EGRSertificate and EGRExclusion both
		/// return it, so a write through one is seen through the other.
		/// </summary>
		private EGRSertificateInfo GetEGRSertificateInfo()
		{
			if (m_EGRSertificateInfo == null) m_EGRSertificateInfo = new EGRSertificateInfo();
			return m_EGRSertificateInfo;
		}

		public IEGRSertificateInfo EGRSertificate
		{
			get
			{
				return this.GetEGRSertificateInfo();
			}
		}

		public IEGRExclusionInfo EGRExclusion
		{
			get
			{
				return this.GetEGRSertificateInfo();
			}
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

		public string Email
		{
			get
			{
				return fEmail;
			}
			set
			{
				fEmail=value;
			}
		}

		public string Phone
		{
			get
			{
				return fPhone;
			}
			set
			{
				fPhone=value;
			}
		}

		public bool IsSender
		{
			get
			{
				return m_IsSender;
			}
			set
			{
				m_IsSender=value;
			}
		}
		public virtual void StartEdit(ITransaction t){}
		
		public virtual void Delete(ITransaction t)
		{
			// The as-cast yields null for a null home or for any other IHome, and then nothing is
			// removed.
			Home home = m_Home as Home;
			if(home != null)
			{
				home.EconomicItems.Remove(this);
			}
		}

		public abstract Type Type {get; }


		/// <summary>
		/// Adds the account to the list without making it the main account; MainBankAccount keeps
		/// its value until set.
		/// </summary>
		public IBankAccount AddBankAccount(IBank b) 
		{
			BankAccount ba = new BankAccount(this);
			ba.Bank = b;
			m_BankAccounts.Add(ba);
			return ba;
		}

		public IBankAccount MainBankAccount
		{
			get
			{
				return  fMainBankAccount;
			}
			set
			{
				fMainBankAccount=value;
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

		public IContactInfo AddContactInfo(IContactType ct)
		{
			ContactInfo ci = new ContactInfo(this);
			ci.ContactType = ct;
			m_Contacts.Add(ci);
			return ci;
		}

        public INumberingSettings IncomingNumberingSettings
        {
            get
            {
                if (m_IncomingNumberingSettings == null) m_IncomingNumberingSettings = new NumberingSettings();
                return m_IncomingNumberingSettings;
            }
            set { m_IncomingNumberingSettings = value; }
        }

        public INumberingSettings OutcomingNumberingSettings
        {
            get
            {
                if (m_OutcomingNumberingSettings == null) m_OutcomingNumberingSettings = new NumberingSettings();
                return m_OutcomingNumberingSettings;
            }
            set { m_OutcomingNumberingSettings = value; }
        }
    }
}
