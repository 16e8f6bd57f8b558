/*
 * In-memory implementations of the subject-related home interfaces and their value objects. Home
 * keeps natural persons, legal persons and banks in one ArrayList, and keeps contact types in a
 * separate list. Its Banks and SearchBanks results are built from filtered views over the item
 * list. Duplicates are found by comparing display names. A transaction from StartTransaction calls
 * OnCommit on commit and does nothing on rollback, so items added through it stay. BankAccount and
 * ContactInfo remove themselves from the owning Subject's internal lists. The numbering classes
 * hold settings and create their parts on first access.
 */
using System;
using System.Collections;
using System.Collections.Generic;

#pragma warning disable CS0169

using OBVEVO.Common.CS;
using OBVEVO.Common.CS.Lists;
using OBVEVO.Common.CS.BLL;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.NumberingProcessor;


namespace GALRIRIX.Economic.Subjects.Mock
{
	#region bank

	
	public class BankInfo: IBankInfo
	{
		public string BIK    {get {return bik;}       set {bik    = value;}}
		public string KS     {get {return ks;}        set {ks     = value;}}
        public string RKC    {get { return rkc; }     set { rkc    = value; } }
		
		
		
		#region

		string bik;
		string ks;
		string rkc;
		#endregion
	}
	
	public class BankAccount: IBankAccount
	{
		public BankAccount(ISubject em)
		{
			subject = em;
		}
		
		public ISubject	Subject	{get {return subject;}}
		
		public IBank	Bank	{get {return bank;}		set {bank   = value;}}
		
		public string	Note	{get {return note;} 	set {note   = value;}}
		public string	RS		{get {return rs;}		set {rs     = value;}}
		
		/// <summary>
		/// Acts only when the owner is a concrete Subject: it removes this account from the owner's
		/// list and clears the main-account reference if it pointed here. For any other ISubject it
		/// does nothing.
		/// </summary>
		public void Delete()
		{
			Subject s = subject as Subject;
			if (s != null)
			{
                s.m_BankAccounts.Remove(this);
				if (s.fMainBankAccount == this)
					s.fMainBankAccount = null;
			}
		}
			
		#region COPIES
		
		internal ISubject		subject;
		
		IBank			bank;
		string			note;
		string			rs;
		
		#endregion
	}
	
	
	/// <summary>
	/// Derives from LegalPerson, so banks sit in the same item list as persons and are told apart
	/// by the IBank type filter.
	/// </summary>
	public class Bank: LegalPerson, IBank
	{
		public IBankInfo BankInfo
		{
			get
			{
                // Created on the first read and kept, so later reads return the same object.
                if (bank_info == null)
					bank_info = new BankInfo();
                return bank_info;
			}
		}
        BankInfo bank_info = null;
		
		public Bank()
		{
		}
		
		public Bank(string aName, string aShortName)
			:base(aName, aShortName)
		{
		}
	}
	
	
	public class FilterByName: IObjectFilter
	{
		string	txt;
		
		/// <summary>
		/// Casts to ISubject, so any other object throws. Both sides are upper-cased, which makes
		/// the prefix test case-insensitive: "ab" matches a name starting "Abc". An empty filter
		/// text matches every subject.
		/// </summary>
		public bool IsOkFor(object o)
		{
			ISubject em = (ISubject)o;
			return SubjectUtil.NameForList(em).ToUpper().StartsWith(txt);
		}
		
		public FilterByName(string txt)
		{
			// Upper-cased once here rather than on each test. A null text throws at this point.
			this.txt = txt.ToUpper();
		}
	}
	#endregion
	
	
	#region
	
	public class ContactType: IContactType
	{
		public string Name
		{
			get { return fName; }
			set { fName = value; }
		}
		
		public ContactType()
		{
			fName = "";
		}
		
		public ContactType(string n)
		{
			this.fName = n;
		}

		private string	fName;
    }
	
	public class ContactInfo: IContactInfo
	{
		public ContactInfo(Subject em)
		{
			subject = em;
		}
		
		public string		text
		{
			get {return fText;}
			set {fText = value;}
		}
		
		public string		Note
		{
			get {return note;}
			set {note = value;}
		}
		
		public IContactType ContactType
		{
			get {return contact_type;}
			set {contact_type = value;}
		}
		
		public bool			IsPublic
		{
			get {return fIsPublic;}
			set {fIsPublic = value;}
		}
		
		public void Delete()
		{
			// Uses the Subject passed to the constructor, so a ContactInfo built with null throws
			// here.
			subject.m_Contacts.Remove(this);
		}
		
		#region COPIES
		
		Subject		subject;
		
        string      fText    ="";
		string		note	 ="";
		IContactType contact_type = null;
        bool		fIsPublic = false;
		
		#endregion
	}
	#endregion
	
	#region
	
	public class Home: IESHome, IBankHome, IContactTypeHome, IContragentSearcher
	{		
		public virtual ITimeProvider TimeProvider
		{
			// Each read returns a new provider object.
			get { return new SimpleTimeProvider(); }
		}
		
		public virtual ICustomField AddCustomField(ISubject em, string name, string value)
		{
			return null;
		}
		
		#region IHomeWriter Members
		
		/// <summary>
		/// Empty hook that TRANS.Commit calls. Subclasses override it to react to commits.
		/// </summary>
		public virtual void OnCommit()
		{
		}
		
		#endregion
		
		
		#region IHomeBase Members

		public IList AddedItems
		{
			get { return	fAddedItems; }
		}

		public void PreviewRow(PreviewRowBase row)
		{
		}

		public virtual void ChangeFields(IEconomicItem item)
		{
		}
		#endregion
		
		#region ICustomFields Members

		public IList CustomFields
		{
			get
			{
				return fCustomFields;
			}
		}
		#endregion
		
		#region ICustomFieldsManipulation Members

		virtual public ICustomField AddCustomField(IEconomicItem em, string name, string value)
		{
			return null;
		}
		#endregion
		
		#region IHomeWriter Members

		public IList EconomicItems
		{
			get
			{
				return items;
			}
		}
		
		/// <summary>
		/// The transaction argument is ignored and the person joins the item list at once, so
		/// rolling back does not remove it.
		/// </summary>
		public INaturalPerson AddNaturalPerson(ITransaction t)
		{
            NaturalPerson np = new NaturalPerson();
			items.Add(np);
			return np;
		}

		public ILegalPerson AddLegalPerson(ITransaction t)
		{
			LegalPerson lp = new LegalPerson();
            items.Add(lp);
            return lp;
		}

		public ITransaction StartTransaction()
		{
			return new TRANS(this);
		}
		#endregion

        /// <summary>
        /// A linear scan that returns the first item whose NameForList text equals the subject's
        /// exactly, or null if none does. Each item is cast to ISubject by the foreach, so a
        /// non-subject entry in EconomicItems throws.
        /// </summary>
        public static ISubject FindDuplicate(IESHome home, ISubject em)
		{
			string name = SubjectUtil.NameForList(em);
            foreach (ISubject i in home.EconomicItems)
            {
                string iname = SubjectUtil.NameForList(i);
                if ( iname == name)
                    return i;
			}
			return null;
		}

		public IEconomicItem FindDuplicate(IEconomicItem em)
		{
			return FindDuplicate(this, em as ISubject);
		}

		public bool UseInitialForDuplicates { 
			get
			{
				return fUseInitialForDuplicates;
			}
			set
			{
				fUseInitialForDuplicates = value;
			}
		}

		public string BlockerForDuplicates { 
			get
			{
				return fBlockerForDuplicates;
			}
			set
			{
				fBlockerForDuplicates = value;
			}
		}

		/// <summary>
		/// Empties only the item list. Contact types, AddedItems and CustomFields keep their
		/// contents.
		/// </summary>
		public void Clear()
		{
			items.Clear();
		}
		
		string fBlockerForDuplicates;

		private bool fUseInitialForDuplicates;

		#region
		
		public IBank AddBank(ITransaction t)
		{
			Bank bank = new Bank();
			items.Add(bank);
			return bank;
		}

		public IList Banks
		{
			get
			{
				// The filtered view is built once over the item list and cached in banks.
				if (banks == null)
				{
					IObjectFilter ft = new TypeFilter(typeof(IBank));
                    IEnumerable fe = new FilteredEnumerable(this.items, ft);
					banks = new ListOverEnumerable(fe);
				}
				return banks;
			}
		}

		/// <summary>
		/// Count receives the total number of banks whose name starts with txt, before paging. The
		/// same filtered sequence is then handed to PagedEnumerable with Position and PortionSize,
		/// so the filter runs once for the count and again for the page.
		/// </summary>
		public IList SearchBanks(string txt, int PortionSize, int Position, ref int Count)
		{
			IObjectFilter f1 = new FilterByName(txt);
			IEnumerable e1 = new FilteredEnumerable(Banks, f1);
			Count = new ListOverEnumerable(e1).Count;
			IEnumerable e2 = new PagedEnumerable(e1, Position, PortionSize);
			return new ListOverEnumerable(e2);
		}
		
		IList banks = null;
		#endregion
		
		#region
		
		public IContactType AddContactType(ITransaction t)
		{
			ContactType ct = new ContactType();
			contact_types.Add(ct);
			return ct;
		}

		public IList ContactTypes
		{
			get
			{
				return contact_types;
			}
		}
		/// <summary>
		/// Being an iterator, nothing runs until enumeration starts. The first MoveNext yields one
		/// fixed sample person, and the next one throws ExternalServiceException.
		/// </summary>
		public IEnumerable<ISubject> SearchSubjects(ISearchBy searchBy, SubjectSourceType source)
		{
			yield return new NaturalPerson("Иван", "Иванович", "Иванов") { INN = "12312313123" };
			throw new ExternalServiceException("Время использования сервиса истекло...");
		}

		public ISubject GetFullInfoOfSubject(ISubjectIdentifier subject)
		{
			return null;
		}


		ArrayList contact_types = new ArrayList();
		#endregion
		#region COPIES
		ArrayList items = new ArrayList();
		IList fAddedItems = new ArrayList();
		IList fCustomFields = new ArrayList();
		
		#endregion
		
		#region TRANSACTION
		/// <summary>
		/// Commit only calls the home's OnCommit and Rollback does nothing, so every change made
		/// before commit is already in the home's lists. A nested StartTransaction creates another
		/// TRANS on the same home.
		/// </summary>
		class TRANS: ITransaction
		{
			Home home;
			
			public TRANS(Home home)
			{
				this.home = home;
			}
			
			public void Commit()
			{
				home.OnCommit();
			}
			
			public void Rollback()
			{
			}

			public System.Collections.IEnumerable Warnings
			{
				get
				{
					return null;
				}
			}

			public ITransaction StartTransaction()
			{
				return new TRANS(home);
			}
		}
		#endregion
	}
	#endregion

    #region
    /// <summary>
    /// Immutable pair of a code and a name, set only by the constructor.
    /// </summary>
    public class OwnershipForm : IOwnershipForm
    {
        private string fOKFS;
        private string fName;

        public OwnershipForm(string _OKFS, string _Name)
        {
            fOKFS = _OKFS;
            fName = _Name;
        }
        public string OKFS
        {
            get { return fOKFS; }
        }
        public string Name
        {
            get { return fName; }
        }
    }

    public class OrganizationalForm : IOrganizationalForm
    {
        private string fOKOPF;
        private string fName;

        public OrganizationalForm(string _OKOPF, string _Name)
        {
            fOKOPF = _OKOPF;
            fName = _Name;
        }
        public string OKOPF
        {
            get { return fOKOPF; }
        }
        public string Name
        {
            get { return fName; }
        }
    }
    #endregion
    #region

    /// <summary>
    /// Each of the two settings objects is created separately on its first read and reused
    /// afterwards.
    /// </summary>
    public class FullNumberingSettings : IFullNumberingSettings
    {
        INumberingSettings incomingNumberingSettings = null,
                            outcomingNumberingSettings = null;
        public INumberingSettings IncomingNumberingSettings

        {
            get
            {
                if (incomingNumberingSettings == null)
                    incomingNumberingSettings = new NumberingSettings();

                return incomingNumberingSettings;
            }
        }
        
        public INumberingSettings OutcomingNumberingSettings
        {
            get
            {
                if (outcomingNumberingSettings == null)
                    outcomingNumberingSettings = new NumberingSettings();

                return outcomingNumberingSettings;
            }
        }
    }

   public class NumberingSettings : INumberingSettings, INumbers
	{
		public NumberingSettings()
		{
		}

		public NumberingSettings(INumberingSettings ns)
		{
			// Copies the values of ns into the new object through NumberingSettingsUtil.
			NumberingSettingsUtil.CopyFromTo(ns, this);
		}

		//шаблон нумерации
		public string Template
		{
			get { return template; }
			set { template = value; }
		}

		public int LastNumber
		{
			get { return lastNumber; }
			set { lastNumber = value; }
		}
		
		public int YearLastNumber
		{
			get { return yearLastNumber; }
			set { yearLastNumber = value; }
		}

		public DateTime LastGenerationTime
		{
			get { return lastGenerationTime; }
			set { lastGenerationTime = value; }
		}

        /// <summary>
        /// Defaults for a new object: this template, both counters at 1, and DateTime.MinValue as
        /// the last generation time.
        /// </summary>
        string	template = "%NN%";
		int		lastNumber = 1;
		int		yearLastNumber = 1;
		DateTime lastGenerationTime = DateTime.MinValue;
    }
	#endregion
}
