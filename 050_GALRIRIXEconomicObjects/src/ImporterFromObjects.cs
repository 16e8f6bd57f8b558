/*
 * Copies economic items from a source collection into a target home. Each constructor reduces its
 * input to an enumerable and a count, and wraps the target in an ObjectsImporterResolve that is
 * handed to the base importer. AddedItem then handles one item at a time. It picks a branch by the
 * item's exact runtime Type, opens a transaction on the target, asks the target to add an empty
 * record of the matching kind, and fills that record through the source item's CopyTo.
 */
using System;
using System.Data.OleDb;
using System.Collections;
using System.Windows.Forms;

using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.AccountTransactions;
using GALRIRIX.Economic.Objects.Massa;
using OBVEVO.Common.CS.BLL;
using OBVEVO.Data;

namespace GALRIRIX.Economic.Objects
{
    #region классы используемые при импорте объектов из одной базы в другую
    public class ImporterFromObjects: ImporterFromEconomicItem
    {
        /// <summary>
        /// The list's Count is read once here, so the count passed on is the list size at
        /// construction time.
        /// </summary>
        public ImporterFromObjects(IEOHome home, IList list)
            : this(home, (IEnumerable)list, list.Count) { }
        /// <summary>
        /// Imports every economic item of another home. EconomicItems is read twice: once as the
        /// source and once for its Count.
        /// </summary>
        public ImporterFromObjects(IEOHome home, IEOHome home_src) : 
            this(home, (IEnumerable)home_src.EconomicItems, home_src.EconomicItems.Count) {}
        public ImporterFromObjects(IEOHome home, IEnumerable source, int count):
            base(new ObjectsImporterResolve(home), source, count) {}

        /// <summary>
        /// Returns the newly added record, the transaction it was added under, and a short Russian
        /// label of its kind. When the Type matches no branch, all three stay null. The abstract
        /// Massa reports typeof(Massa), so an item with that Type also ends up there.
        /// </summary>
        protected override IEconomicItem AddedItem(IEconomicItem item, out ITransaction transaction, out string name)
        {
            IEconomicItem resultItem = null;
            transaction = null;
            name= null;
            if( item.Type == typeof(Income) ) 
            { 
                Income i = (Income)item;
                // A transaction is opened only after a type matches, so no transaction is started
                // for unrecognised items. The cast to IEOHome holds because every constructor
                // passes an IEOHome into ObjectsImporterResolve.
                transaction = ImporterResolve.Home.StartTransaction();
                IAccountTransaction newItem = ((IEOHome)ImporterResolve.Home).AddIncome(transaction);
                i.CopyTo(newItem);
                resultItem = newItem;
                name = "доход";
            }
            else if( item.Type == typeof(Outcome) ) 
            { 
                Outcome i = (Outcome) item;
                transaction = ImporterResolve.Home.StartTransaction();
                IAccountTransaction newItem = ((IEOHome)ImporterResolve.Home).AddOutcome(transaction);
                i.CopyTo(newItem);
                resultItem = newItem;
                name = "расход";
            }
			else if( item.Type == typeof(MassaObject) ) 
			{ 
				MassaObject i = (MassaObject) item;
				transaction = ImporterResolve.Home.StartTransaction();
                IMassaObject newItem = ((IEOHome)ImporterResolve.Home).AddMassaObject(transaction);
				i.CopyTo(newItem);
				resultItem = newItem;
				name = "объект км";
			}
			else if( item.Type == typeof(MassaCash) ) 
			{ 
				MassaCash i = (MassaCash) item;
				transaction = ImporterResolve.Home.StartTransaction();
                IMassaCash newItem = ((IEOHome)ImporterResolve.Home).AddMassaCash(transaction);
				i.CopyTo(newItem);
				resultItem = newItem;
				name = "денежные средства";
			}
			else if( item.Type == typeof(MassaNDS) ) 
			{ 
				MassaNDS i = (MassaNDS) item;
				transaction = ImporterResolve.Home.StartTransaction();
                IMassaNDS newItem = ((IEOHome)ImporterResolve.Home).AddMassaNDS(transaction);
				i.CopyTo(newItem);
				resultItem = newItem;
				name = "ндс";
			}
			else if( item.Type == typeof(MassaDeptorsDebt) ) 
			{ 
				MassaDeptorsDebt i = (MassaDeptorsDebt) item;
				transaction = ImporterResolve.Home.StartTransaction();
                IMassaDeptorsDebt newItem = ((IEOHome)ImporterResolve.Home).AddMassaDeptorsDebt(transaction);
				i.CopyTo(newItem);
				resultItem = newItem;
				name = "дебиторская задолженность";
			}
            return resultItem;
        }
    }
    public class ObjectsImporterResolve: IImporterResolve
    {
        #region Члены IImporterResolve
        private IHomeBase m_Home;
        public IHomeBase Home
        {
            get { return m_Home; }
            set { m_Home = value; }
        }

        public ArrayList m_Conflicts = null;

        public ObjectsImporterResolve(IHomeBase home) 
        {
            m_Home = home;
        }
        public void SafeRegisterConflict(DuplicatedEconomicItemException de) { }
        public void SafeUpdateMergeBasedOnNewConflict(ITransaction t, DuplicatedEconomicItemException de, IResolver resolver) {  }
        #endregion
    }
    #endregion
}
