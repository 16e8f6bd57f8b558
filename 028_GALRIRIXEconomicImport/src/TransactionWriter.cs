using System.Collections;

using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Import
{
    /// <summary>
    /// Через трансакции(ITransaction) происходит ошибкоустойчивая работа Импортера:
    /// в случае обнаружения дубликата в старых или новых данных, или конфликтной ситуации
    /// - возможна остановка с сообщением о конфликте
    /// Трансакция набирает данные к записи в a Homewriter.
    /// <para/>И при коммите записывает данные из буфера набранных данных HomeWriter в родной
    /// OriginalHome
    /// </summary>
    public abstract class TransactionWriter : ITransaction
    {
        #region ITransaction Members

        protected HomeWriter home;
        protected IEnumerable warnings;

        public abstract void Rollback(); // абстрактный член из-за ошибки компиляции: TransactionWriter :  можно понизить видимость в 'Transaction.Rollback1''

        public ITransaction StartTransaction() // должен отсутствовать? у транзакции нельзя начинать транзакции и захватывать данные
        {
            return null;
        }

        /// <summary>
        /// сначала проверка, потом добавление
        /// </summary>
        public void Commit()
        {
            // This is the live buffer list, not a copy; the loop below empties it.
            IList added_items = home.buffer_home.EconomicItems;
            ArrayList warns = null;
            if (home.checker != null)
            {
                // Every buffered item is checked before any is added, so checker warnings cover
                // the whole batch.
                foreach (IEconomicItem item in added_items)
                    home.checker.Check(item, ref warns);
            }

            ITransaction trans = null;
            while (added_items.Count > 0)
            {
                // Items are taken from the front and removed before being added, so the buffer is
                // consumed in insertion order, and items already taken stay out of it if
                // CheckAddItem throws.
                IEconomicItem item = (IEconomicItem)added_items[0];
                added_items.RemoveAt(0);
                CheckAddItem(item, ref trans);
            }

            // Rollback runs on this writer after the buffer is drained and before the inner
            // transaction commits.
            Rollback(); // After add_item - or be unstable

            // When nothing was buffered, trans stays null: nothing is committed and warnings keep
            // their previous value.
            if (trans != null)
            {
                trans.Commit();
                IEnumerable trans_warnings = trans.Warnings;
                // Checker warnings come first, and warnings from the inner transaction are
                // appended after them.
                if (warns == null)
                {
                    warnings = trans_warnings;
                }
                else
                {
                    if (trans_warnings != null)
                    {
                        foreach (object o in trans_warnings)
                        {
                            warns.Add(o);
                        }
                    }
                    warnings = warns;
                }
            }
        }

        /// <summary>
        /// Преобразование ConstomName/CustomValue - в
        /// CustomFieldSample (у которых уже заполнен TemplateID)
        /// В функции используются вложенные функции нижних слоёв
        /// </summary>
        public static void PrepareCustomFields(ICustomFields emWithCustomFields, IHomeBase home)
        {
            if (emWithCustomFields != null)
            {
                IList new_fields = new ArrayList();
                foreach (ICustomField cf in emWithCustomFields.CustomFields)
                {
                    new_fields.Add(((ICustomFieldsManipulation)home).AddCustomField(emWithCustomFields as IEconomicItem, cf.Name, cf.Value));
                }
                // The list is cleared and refilled in place, so holders of the same list see the
                // converted fields in the original order.
                emWithCustomFields.CustomFields.Clear();
                foreach (ICustomField cf in new_fields)
                {
                    emWithCustomFields.CustomFields.Add(cf);
                }
            }
        }

        /// <summary>
        /// A single exception instance is reused for every duplicate; its items are overwritten on
        /// each throw.
        /// </summary>
        protected DuplicatedEconomicItemException already_exist_exception = new DuplicatedEconomicItemException();

        protected void CheckAddItem(IEconomicItem em, ref ITransaction t)
        {
            // With CheckForDuplicates off, no lookup is done and every item goes to AddItem.
            IEconomicItem duplicate = home.CheckForDuplicates ? home.FindDuplicate(em) : null;
            if (duplicate != null)
            {
                already_exist_exception.m_NewItem = em;
                already_exist_exception.m_OldItem = duplicate;

                // An inner transaction already started for earlier items of the batch is rolled
                // back before the throw.
                if (t != null)
                    t.Rollback();

                throw already_exist_exception; //DuplicatedEconomicItemException
            }

            // The inner transaction is opened lazily on the first item that is not a duplicate, on
            // the original home.
            if (t == null)
                t = home.original_home.StartTransaction();

            AddItem(em, ref t); // с обязательной проверкой
        }

        protected abstract void AddItem(IEconomicItem em, ref ITransaction t);

        public IEnumerable Warnings
        {
            get
            {
                return warnings;
            }
        }
        #endregion

        public TransactionWriter(HomeWriter home)
        {
            this.home = home;
        }
    }
}
