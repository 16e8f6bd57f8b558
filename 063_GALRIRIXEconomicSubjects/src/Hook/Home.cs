/*
 * Wraps another subject store and forwards most calls to it. New natural and legal persons are
 * created by the wrapped store and also recorded in ChangedSubjects, so a caller can see which
 * subjects were made through this wrapper. Duplicate search, the item list, the duplicate-matching
 * flag, transactions and the time provider all come from the wrapped store. AddedItems and
 * CustomFields are this wrapper's own lists and nothing here fills them, while PreviewRow,
 * ChangeFields and AddCustomField do nothing.
 */
using System.Collections;
using System.Collections.Generic;
using System;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Hook
{
	/// <summary>
	/// Original Home wrapper for query emulating
	/// </summary>
	public class Home : OBVEVO.Common.CS.BLL.IHome
	{
		/// <summary>
		/// Set once in the constructor. Every forwarded member goes through it, so a null value
		/// fails on first use.
		/// </summary>
		internal IESHome originalHome;
    private System.Collections.IList addedItems = new System.Collections.ArrayList();
    private System.Collections.IList _CustomFields = new System.Collections.ArrayList();

		public System.Collections.IList AddedItems
		{
			get { return addedItems; }
		}

		public void PreviewRow(PreviewRowBase row)
		{

		}

		public virtual void ChangeFields(IEconomicItem item)
		{
		}

    /// <summary>
    /// Grows by one per Add call and is never cleared here. The same list instance is returned
    /// every time.
    /// </summary>
    private IList<ISubject> _ChangedSubjects = new List<ISubject>();
    public IList<ISubject> ChangedSubjects
    {
      get { return _ChangedSubjects; }
    }

    public IList CustomFields
    {
      get { return _CustomFields; }
    }

    public virtual ICustomField AddCustomField(IEconomicItem em, string name, string value)
    {
      // Base behaviour creates no field. Subclasses may override it.
      return null;
    }

		public Home(IESHome original_home)
		{
			originalHome = original_home;
		}

		#region IHome Members

		public INaturalPerson AddNaturalPerson(ITransaction t)
		{
			// The wrapped store creates the object first. The same reference is then recorded and
			// returned, so later edits by the caller show up in ChangedSubjects.
			INaturalPerson res = originalHome.AddNaturalPerson(t);
			ChangedSubjects.Add(res);
			return res;
		}

		public ILegalPerson AddLegalPerson(ITransaction t)
		{
			ILegalPerson res = originalHome.AddLegalPerson(t);
			ChangedSubjects.Add(res);
			return res;
		}

		#endregion

		#region IHomeBase Members

		public IList EconomicItems
		{
			// Returns the wrapped store's list itself. It is not limited to the subjects recorded
			// by this wrapper.
			get { return originalHome.EconomicItems; }
		}

		public IEconomicItem FindDuplicate(IEconomicItem em)
		{
			return originalHome.FindDuplicate(em);
		}

    public bool UseInitialForDuplicates
    {
      get
      {
        return originalHome.UseInitialForDuplicates;
      }
      set
      {
        // Writes through, so the setting changes for every user of the wrapped store.
        originalHome.UseInitialForDuplicates = value;
      }
    }

    public ITransaction StartTransaction()
		{
			return originalHome.StartTransaction();
		}
    public OBVEVO.Common.CS.ITimeProvider TimeProvider
    {
      get { return originalHome.TimeProvider; }
    }
		#endregion
	}
}
