/*
 * Base for import processes that run as a LongProcess, each built with an IImporterResolve and
 * implementing Do as its own read-and-write loop. Start and finish progress texts come from small
 * IMessageBuilder objects that store the numbers and format the Russian text only when MessageText
 * is read. Subclasses may replace the start text, while the finish text is shared by all of them.
 */
using System;
using System.Collections;

using GALRIRIX.Economic;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Поведение импортера -- его цикл.
	/// Вставляется в контроллер!!!!!!
	/// </summary>
	public abstract class AbstractImporterBase : OBVEVO.Common.CS.Common.LongProcess
	{
		#region string StartMessage(long length)
		/// <summary>
		/// Virtual so file-based and item-based importers can report their own start text; here
		/// length is printed as a plain byte count.
		/// </summary>
		protected virtual OBVEVO.Common.CS.Common.IMessageBuilder CreateStartMessage(long length)
		{
			return new __StartMessageBuilder(length);
		}
		private class __StartMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
		{
			private long m_TempDBSize;
			public __StartMessageBuilder(long length)
			{
				m_TempDBSize = length;
			}

			public string MessageText
			{
				get
				{
					return string.Format(
						"Начинается чтение ({0} байт).", 
						m_TempDBSize);
				}
			}
		}
        #endregion

        #region string FinishMessage(int read_count, int add_count)
        /// <summary>
        /// Not virtual, so every importer reports the same finish text; the noun after read_count
        /// is inflected by WordEnding for that number.
        /// </summary>
        protected OBVEVO.Common.CS.Common.IMessageBuilder CreateFinishMessage(int read_count, int add_count)
		{
			return new __FinishMessageBuilder(read_count, add_count);
		}
		private class __FinishMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
		{
			private int count;
			private int add_count;
			public __FinishMessageBuilder(int read_count, int add_count)
			{
				this.count = read_count;
				this.add_count = add_count;
			}
		
			public string MessageText
			{
				get
				{
					return string.Format(
						"Прочитано {0} {1}, {2} добавлено, чтение закончено.", 
						count, 
						OBVEVO.Common.CS.WordEnding.Objects.GetWordEnding(count),
						add_count
						);
				}
			}
		}
        #endregion
		
		public IImporterResolve ImporterResolve;

		public ArrayList m_Conflicts = new ArrayList();
		public bool WriteImportSourceToNote = true;

		public abstract override void Do();

		public string m_UseBlocker = String.Empty;

        public AbstractImporterBase(IImporterResolve importer_resolve)
		{
            ImporterResolve = importer_resolve;

		}
	}
}
