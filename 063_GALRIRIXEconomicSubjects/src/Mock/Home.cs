/*
 * In-memory subject store. Persons and banks are appended to one list. Contact types live in a
 * second list. Transactions only call the OnCommit hook on commit and do nothing on rollback, so
 * items added under a transaction stay in the list. Duplicate search compares display names.
 * SearchSubjects is a canned iterator.
 */
using System;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.Lists;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Mock
{
	/// <summary>
	/// Summary description for Home.
	/// </summary>
	public class Home : IESHome, IBankHome, IContactTypeHome, IContragentSearcher
	{
    private System.Collections.ArrayList _ContactTypes = new System.Collections.ArrayList();
    /// <summary>
    /// Natural persons, legal persons and banks all go into this list. Banks and the duplicate
    /// search read from it.
    /// </summary>
    private System.Collections.ArrayList _EconomicItems = new System.Collections.ArrayList();

    #region IESHome Members

    private bool useInitialForDuplicates = false;
    public bool UseInitialForDuplicates
    {
     get { return useInitialForDuplicates; }
     set { useInitialForDuplicates = value; }
    }

    /// <summary>
    /// Stored and returned only. Nothing in this class reads it.
    /// </summary>
    private string blockerForDuplicates;
    public string BlockerForDuplicates
    {
     get
     {
      return blockerForDuplicates;
     }
     set
     {
      blockerForDuplicates = value;
     }
    }

    #endregion

    public void Clear()
    {
     // Empties only the item list. Contact types, AddedItems and CustomFields keep their contents.
     _EconomicItems.Clear();
    }

    public IBank AddBank(ITransaction t)
    {
     // The transaction argument is ignored, and the bank is added at once.
     Bank res = new Bank();
     _EconomicItems.Add(res);
     return res;
    }

    public Home()
    {
    }

    #region IHome Members

    public ITransaction StartTransaction()
    {
     return new TransactionImplementation(this);
    }

    /// <summary>
    /// Transaction bound to one store. Commit calls OnCommit on that store, Rollback changes
    /// nothing, and Warnings is null.
    /// </summary>
    private class TransactionImplementation : OBVEVO.Common.CS.BLL.ITransaction
    {
     public TransactionImplementation(Home home)
     {
      h = home;
     }

     private Home h;

     #region ITransaction Members

     public void Commit()
     {
      h.OnCommit();
     }

     public void Rollback()
     {
     }

     public System.Collections.IEnumerable Warnings
     {
      get { return null; }
     }

     #endregion

     #region IHome Members

     public ITransaction StartTransaction()
     {
      // Starts another transaction on the same store rather than a nested scope.
      return new TransactionImplementation(h);
     }

     #endregion
    }

    /// <summary>
    /// Empty here. Subclasses override it to react to Commit.
    /// </summary>
    public virtual void OnCommit()
    {
    }

    /// <summary>
    /// Exposed for callers to fill. Nothing in this class adds to it.
    /// </summary>
    System.Collections.IList addedItems = new System.Collections.ArrayList();
    public System.Collections.IList AddedItems
    {
     get { return addedItems; }
    }

    System.Collections.IList banks;
    public System.Collections.IList Banks
    {
     get
     {
      // Built once and then reused. It is a type filter for IBank over the item list.
      if (banks == null)
      {
       IObjectFilter f1 = new TypeFilter(typeof(IBank));
       System.Collections.IEnumerable e = new FilteredEnumerable(_EconomicItems, f1);
       banks = new ListOverEnumerable(e);
      }

      return banks;
     }
    }

    public System.Collections.IList SearchBanks(string txt, int PortionSize, int Position, ref int Count)
    {
     IObjectFilter flt = new FilterByName(txt);
     System.Collections.IEnumerable e = new FilteredEnumerable(Banks, flt);
     // Count is the number of all matches, found by enumerating the filtered sequence once. The
     // returned list is only the page picked by Position and PortionSize.
     Count = (new ListOverEnumerable(e)).Count;

     return new ListOverEnumerable(new PagedEnumerable(e, Position, PortionSize));
    }

    public IContactType AddContactType(ITransaction t)
    {
     ContactType res = new ContactType();
     _ContactTypes.Add(res);
     return res;
    }

    public System.Collections.IList ContactTypes
    {
     get
     {
      return _ContactTypes;
     }
    }

    public virtual OBVEVO.Common.CS.ITimeProvider TimeProvider
    {
     get { return new OBVEVO.Common.CS.SimpleTimeProvider(); }
    }

    public System.Collections.Generic.IEnumerable<GALRIRIX.Economic.Subjects.ISubject> SearchSubjects(GALRIRIX.Economic.Subjects.ISearchBy searchBy, GALRIRIX.Economic.Subjects.SubjectSourceType source)
    {
     // Runs lazily and ignores both arguments. The first step yields one fixed natural person.
     // Asking for a second item throws ExternalServiceException, so a full enumeration gets that
     // person and then the exception.
     ISubject si;
     {
      NaturalPerson em = new NaturalPerson("Иван", "Иванович", "Иванов");
      em.INN = "12312313123";
      si = em;
      yield return si;
     }
     throw new ExternalServiceException("Время использования сервиса истекло...");
    }

    public ISubject GetFullInfoOfSubject(ISubjectIdentifier subject)
    {
     return null;
    }

    #endregion

    #region IHomeBase Members

    /// <summary>
    /// Neither overload creates a field, and both return null.
    /// </summary>
    public virtual ICustomField AddCustomField(ISubject em, string name, string value)
    {
     return null;
    }

    public virtual ICustomField AddCustomField(IEconomicItem em, string name, string value)
    {
     return null;
    }

    System.Collections.IList customFields = new System.Collections.ArrayList();
    public System.Collections.IList CustomFields
    {
     get { return customFields; }
    }

    #endregion

    #region IESHome Members

    public INaturalPerson AddNaturalPerson(ITransaction t)
    {
     // The transaction is ignored, and the person is visible in EconomicItems at once.
     NaturalPerson res = new NaturalPerson();
     _EconomicItems.Add(res);
     return res;
    }

    public ILegalPerson AddLegalPerson(ITransaction t)
    {
     LegalPerson res = new LegalPerson();
     _EconomicItems.Add(res);
     return res;
    }

    #endregion

    public void PreviewRow(GALRIRIX.Economic.Import.PreviewRowBase row)
    {
    }

    public virtual void ChangeFields(IEconomicItem item)
    {
    }

    #region IHomeBase Members


    public System.Collections.IList EconomicItems
    {
     get { return _EconomicItems; }
    }

   public static ISubject FindDuplicate(IESHome home, ISubject em)
   {
    // Returns the first item whose NameForList equals the candidate's exactly. A candidate already
    // in the list finds itself. UseInitialForDuplicates is not consulted, and every item must be
    // an ISubject or the loop's cast throws.
    string sn = SubjectUtil.NameForList(em);
    foreach (ISubject item in home.EconomicItems)
     if ( SubjectUtil.NameForList(item) == sn )
      return item;
    return null;
   }

   public IEconomicItem FindDuplicate(IEconomicItem em)
   {
    // Delegates to the static overload with this store.
    return FindDuplicate(this, em as ISubject);
   }

   #endregion

  }
}
