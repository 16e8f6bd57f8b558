/*
 * Imports items from an in-memory sequence, one transaction per item. Do asks the subclass's
 * AddedItem to prepare each item, then commits its transaction through CommitAddItem_DoStop, which
 * turns the outcome into a progress, warning or already-exists report and tells Do whether to
 * stop. A duplicate found during commit is rolled back and passed to the resolver as a conflict
 * instead of ending the import.
 */
using System.Collections;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for ImporterFromEconomicItem.
	/// </summary>
	public abstract class ImporterFromEconomicItem : AbstractImporterBase
	{
		protected IEnumerable m_ImportSource;
		protected int m_Count;

		public ImporterFromEconomicItem(
			IImporterResolve importer_resolve,
			IEnumerable source, 
			int count
			) : base(importer_resolve)
		{
			m_ImportSource = source;
			m_Count = count;
		}

		/// <summary>
		/// Returning null skips the item without a commit; otherwise the out transaction is
		/// committed, and name labels the item in messages.
		/// </summary>
		protected abstract IEconomicItem AddedItem(
			IEconomicItem item,
			out OBVEVO.Common.CS.BLL.ITransaction transaction,
			out string name);

		protected bool CommitAddItem_DoStop( string name_item, OBVEVO.Common.CS.BLL.ITransaction t, int i,
			ref int add_count)
		{
			try
			{
				t.Commit();
				add_count++;

				IEnumerable warnings = t.Warnings;
				if (warnings != null)
				{
					return ProcessWarning_DoStop(
						m_Count,
						i,
						FillStateMessage(
						name_item, 
						i, 
						warnings)
						);
				}
				else
				{
					return ProcessProgress_DoStop(
						m_Count,
						i,
						FillStateMessage(
						name_item, 
						i)
						);
				}
			}
			catch (DuplicatedEconomicItemException ex)
			{
				
				bool process_do_stop = ProcessWarning_DoStop(
					m_Count,
					i,
					StateMessage_AlreadyExists(
					name_item, 
					i)
					);

				// Rollback follows the warning report; a commit failure other than the duplicate
				// exception is not caught here and ends Do.
				t.Rollback();

				ImporterResolve.SafeRegisterConflict(ex);

				return process_do_stop;
			}
		}

		public override void Do()
		{
            ProcessProgress_Start(m_Count, CreateStartMessage(m_Count));

			int item = 0;
			int add_count = 0;
			int i = 0;
			foreach (IEconomicItem import_each in m_ImportSource)
			{
				OBVEVO.Common.CS.BLL.ITransaction ITran;
				string strName;
				IEconomicItem Item2 = this.AddedItem(import_each, out ITran, out strName);
				if (Item2 != null)
				{
					item++;
					if (CommitAddItem_DoStop(strName, ITran, i, ref add_count))
					{
						return;
					}
				}
				
				// i counts every source element, skipped ones too, so message numbers follow
				// source positions, while item counts only prepared ones.
				i++;
			}

            ProcessProgress_Finish(m_Count, m_Count, CreateFinishMessage(item, add_count));

		}

		protected override OBVEVO.Common.CS.Common.IMessageBuilder CreateStartMessage(long length)
		{
			return new StartMessageBuilder(length);
		}

		#region OBVEVO.Common.CS.Common.IMessageBuilder FillStateMessage...

		private OBVEVO.Common.CS.Common.IMessageBuilder FillStateMessage(string name_item, int i)
		{
			return new InfoMessageBuilder(name_item, i);
		}
		private OBVEVO.Common.CS.Common.IMessageBuilder FillStateMessage(string name_item, int i, IEnumerable warnings)
		{
			return new TransactionWarningsMessageBuilder(name_item, i, warnings);
		}
		private OBVEVO.Common.CS.Common.IMessageBuilder StateMessage_AlreadyExists(string name_item, int i)
		{
			return new AlreadyExistsMessageBuilder(name_item, i);
		}

		#endregion

	}
}
