/*
 * Wraps an existing IESHome and forwards most calls to it, while keeping its own record of every
 * subject created through it. AddNaturalPerson and AddLegalPerson create the subject in the
 * wrapped home and then append it to ChangedSubjects, so callers can later see what this wrapper
 * produced. EconomicItems, FindDuplicate, StartTransaction, TimeProvider and the duplicate flag
 * all read from or write to the wrapped home. AddedItems and CustomFields are separate lists owned
 * by this object, and its own code never adds to them.
 */
using System;
using System.Collections;
using System.Collections.Generic;

#pragma warning disable CS0169

using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Hook
{
    public class Home : IHome
    {
        /// <summary>
        /// Set once by the constructor. Every forwarding member dereferences it, so a home built
        /// with null fails on the first forwarded call.
        /// </summary>
        internal IESHome fOriginalHome = null;
        IList<ISubject> fChangedSubjects = new List<ISubject>();
        IList fCustomFields = new System.Collections.ArrayList();
        IList fAddedItems = new System.Collections.ArrayList();

        public Home(IESHome original_home)
        {
            fOriginalHome = original_home;
        }

        public INaturalPerson AddNaturalPerson(ITransaction t)
        {
            INaturalPerson npt = fOriginalHome.AddNaturalPerson(t);
            // The subject is recorded only after the wrapped home returns it, so a throwing call
            // leaves ChangedSubjects unchanged.
            fChangedSubjects.Add(npt);
            return npt;
        }

        public ILegalPerson AddLegalPerson(ITransaction t)
        {
            ILegalPerson lpt = fOriginalHome.AddLegalPerson(t);
            fChangedSubjects.Add(lpt);
            return lpt;
        }

        public System.Collections.IList AddedItems
        {
            get { return fAddedItems; }
        }

        public void PreviewRow(PreviewRowBase row)
        {
        }
        
        public virtual void ChangeFields(IEconomicItem item)
        {
        }
        
        public IList<ISubject> ChangedSubjects
        {
            get
            {
                return fChangedSubjects;
            }
        }

        public IList EconomicItems
        {
            get
            {
                // This comes from the wrapped home, so subjects created here show up both in this
                // list and in ChangedSubjects.
                return fOriginalHome.EconomicItems;
            }
        }

        public IList CustomFields
        {
            get { return fCustomFields; }
        }

        public virtual ICustomField AddCustomField(IEconomicItem em, string name, string value)
        {
            return null;
        }

        public IEconomicItem FindDuplicate(IEconomicItem em)
        {
            return fOriginalHome.FindDuplicate(em);
        }

        /// <summary>
        /// No local copy is kept, so setting the flag through this wrapper or through the wrapped
        /// home changes the same value.
        /// </summary>
        public bool UseInitialForDuplicates
        {
            get
            {
                return fOriginalHome.UseInitialForDuplicates;
            }
            set
            {
                fOriginalHome.UseInitialForDuplicates = value;
            }
        }

        public ITransaction StartTransaction()
        {
            return fOriginalHome.StartTransaction();
        }
    

        public ITimeProvider TimeProvider
        {
            get { return fOriginalHome.TimeProvider; }
        }
    }
}
