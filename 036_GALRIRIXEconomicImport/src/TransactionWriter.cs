/*
 * Commits a batch of buffered items into the original home as one inner transaction. Commit first
 * runs the optional checker over every buffered item, then drains the buffer from the front,
 * rejecting duplicates and opening the inner transaction on the first accepted item. It then calls
 * the subclass Rollback, commits the inner transaction and merges its warnings with the checker's.
 */
using OBVEVO.Common.CS.BLL;

using System.Collections;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for TransactionWriter.
	/// </summary>
	public abstract class TransactionWriter : ITransaction
	{
		public abstract void Rollback();

		/// <summary>
		/// Кэшируемое исключение.
		/// </summary>
		protected DuplicatedEconomicItemException already_exist_exception = 
			new DuplicatedEconomicItemException();

		protected HomeWriter home;
		protected System.Collections.IEnumerable warnings;

		public TransactionWriter(HomeWriter home)
		{
			this.home = home;
		}

		public ITransaction StartTransaction()
		{
			return null;
		}

		protected abstract void AddItem(IEconomicItem em, ref ITransaction t);

		public void Commit()
		{
			IList items = home.buffer_home.EconomicItems;

			ArrayList warnings = null;
			if (home.checker != null)
			{
				foreach (IEconomicItem em in items)
				{
					home.checker.Check(em, ref warnings);
				}
			}

			ITransaction inner_transaction = null;

			// Items leave the buffer before they are checked: if the second of three is a
			// duplicate, the inner transaction holding the first is rolled back, the exception
			// propagates and only the third stays buffered.
			while (items.Count > 0)
			{
				IEconomicItem em = (IEconomicItem) items[0];
				items.RemoveAt(0);

				CheckAddItem(em, ref inner_transaction);
			}

			// отключить транзакцию (если ранее не была отключена)
			Rollback();

			// офомить транзакцию (если она была)
			if (inner_transaction != null)
			{
				inner_transaction.Commit();

				System.Collections.IEnumerable innersWarnings = 
					inner_transaction.Warnings;
				if (warnings == null)
				{
					this.warnings = innersWarnings;
				}
				else
				{
					if (innersWarnings != null)
					{
						foreach (object object1 in innersWarnings)
						{
							warnings.Add(object1);
						}
					}
					this.warnings = warnings;
				}

			}

		}

		public System.Collections.IEnumerable Warnings 
		{ get { return warnings; } }

		protected void CheckAddItem(IEconomicItem em, ref ITransaction t)
		{
			// The same cached exception object is reused, so its item fields are overwritten on
			// every duplicate.
			IEconomicItem find = home.CheckForDuplicates ? home.FindDuplicate(em) : null;

			if (find != null)
			{
				already_exist_exception.m_NewItem = em;
				already_exist_exception.m_OldItem = find;

				if (t != null) t.Rollback();
				throw already_exist_exception;
			}

			if (t == null) t = home.original_home.StartTransaction();

			AddItem(em, ref t);

		}

		/// <summary>
		/// Builds the replacement list first because the original cannot change while it is
		/// enumerated, then refills that same list in place; home must implement
		/// ICustomFieldsManipulation or the cast throws.
		/// </summary>
		public static void PrepareCustomFields(ICustomFields emWithCustomFields, IHomeBase home)
		{
			if (emWithCustomFields != null)
			{
				IList newList = new System.Collections.ArrayList();
				foreach (ICustomField cf in emWithCustomFields.CustomFields)
				{
					// Это пользовательские поля импорта -- они должны добавляться всегда
					newList.Add(((ICustomFieldsManipulation)home).AddCustomField(emWithCustomFields as IEconomicItem, cf.Name, cf.Value));
				}

				// сделать замену списка всюду
				emWithCustomFields.CustomFields.Clear();
				foreach (ICustomField cf in newList)
					emWithCustomFields.CustomFields.Add(cf);
			}

		}

	}
}
