/*
 * Holds one imported row for the preview grid, together with its approval status, display colours
 * and column values. Each ValueForColumnN property reads the original DataRow through
 * column_values_map, so a preview column can point at any source column. ApprovedEnumerable and
 * ApprovedEnumerator wrap a list of such rows. They skip every row whose status is not isApproved
 * and yield the economic item built by each approved row.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Data;

namespace GALRIRIX.Economic.Import
{
	public abstract class PreviewRowBase
	{
        /// <summary>
        /// This matches the thirty ValueForColumn0..ValueForColumn29 properties declared below.
        /// </summary>
        internal static int COLUMN_COUNT = 30;

		public DataRow original_row;
        /// <summary>
        /// Index is the preview column and value is the column index in original_row; for example,
        /// column_values_map[0] = 3 makes ValueForColumn0 return original_row[3].
        /// </summary>
        public int[] column_values_map; // Карта соответствия колонок previewrows при смене типа импорта
		public Status status;// Подтверждение сущности
        public Type type;// Тип сущности

        public enum Status
        {
            isUndefined,
            isApproved,
            isRejected
        } 
		
		#region Declares

		public abstract IEconomicItem Item { get; }  // Создаем сущность
        public abstract string Type { get; }
        public abstract string Name { get; }   
        /// <summary>
        /// For undefined rows the text colour is the same grey that StatusBackColor returns as
        /// background, so text and background match.
        /// </summary>
        public Color StatusForeColor
        {
            get 
            {
                switch (status)
                {
                    case Status.isApproved: return cApprovedFore;
                    case Status.isRejected: return cRejectedFore;
                    default: return cUndefinedBack; // прячем строку в интерфейсе
                }
            }
        }
        /// <summary>
        /// Approved and rejected rows keep the caller's base background, and only undefined rows
        /// get the fixed grey.
        /// </summary>
        public Color StatusBackColor(Color baseBackColor)
        {
            if (status == Status.isUndefined) return cUndefinedBack;
            else return baseBackColor;
        }
		/// <summary>
		/// Text for the approval column: "да" for approved, "нет" for rejected, and empty for
		/// undefined.
		/// </summary>
		public string Approved
		{
            get
            {                
				switch(status)
				{
					case Status.isApproved: return "да";
					case Status.isRejected: return "нет";
					default: return "";
				}
			}
		}

        Color cApprovedFore = Color.FromArgb(0x00, 0x80, 0x00);
        Color cRejectedFore = Color.FromArgb(0xff, 0x00, 0x00);
        Color cUndefinedBack = Color.FromArgb(0xde, 0xde, 0xde);
		#endregion
		
		#region Values
        /// <summary>
        /// Both lookups are by index, so the map must have at least COLUMN_COUNT entries and each
        /// mapped index must exist in original_row, or the indexer throws.
        /// </summary>
        private string get_original_value(int column_index) {
            return original_row[column_values_map[column_index]].ToString();
        }
		public string ValueForColumn0 { get { return get_original_value(0); } }
		public string ValueForColumn1 { get { return get_original_value(1); } }
		public string ValueForColumn2 { get { return get_original_value(2); } }
		public string ValueForColumn3 { get { return get_original_value(3); } }
		public string ValueForColumn4 { get { return get_original_value(4); } }
		public string ValueForColumn5 { get { return get_original_value(5); } }
		public string ValueForColumn6 { get { return get_original_value(6); } }
		public string ValueForColumn7 { get { return get_original_value(7); } }
		public string ValueForColumn8 { get { return get_original_value(8); } }
		public string ValueForColumn9 { get { return get_original_value(9); } }
		public string ValueForColumn10 { get { return get_original_value(10); } }
		public string ValueForColumn11 { get { return get_original_value(11); } }
		public string ValueForColumn12 { get { return get_original_value(12); } }
		public string ValueForColumn13 { get { return get_original_value(13); } }
		public string ValueForColumn14 { get { return get_original_value(14); } }
		public string ValueForColumn15 { get { return get_original_value(15); } }
		public string ValueForColumn16 { get { return get_original_value(16); } }
		public string ValueForColumn17 { get { return get_original_value(17); } }
		public string ValueForColumn18 { get { return get_original_value(18); } }
		public string ValueForColumn19 { get { return get_original_value(19); } }
		public string ValueForColumn20 { get { return get_original_value(20); } }
		public string ValueForColumn21 { get { return get_original_value(21); } }
		public string ValueForColumn22 { get { return get_original_value(22); } }
		public string ValueForColumn23 { get { return get_original_value(23); } }
		public string ValueForColumn24 { get { return get_original_value(24); } }
		public string ValueForColumn25 { get { return get_original_value(25); } }
		public string ValueForColumn26 { get { return get_original_value(26); } }
		public string ValueForColumn27 { get { return get_original_value(27); } }
		public string ValueForColumn28 { get { return get_original_value(28); } }
		public string ValueForColumn29 { get { return get_original_value(29); } }
		#endregion
	}

	/// <summary>
	/// Filters lazily: the list is only walked when an enumerator is requested and advanced, so
	/// later status changes are seen by later enumerations.
	/// </summary>
	internal class ApprovedEnumerable : IEnumerable
	{
		IList previewRows;

		public ApprovedEnumerable(IList previewRows)
		{
			this.previewRows = previewRows;
		}

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return new ApprovedEnumerator(this.previewRows.GetEnumerator());
		}

		#endregion
	}

	/// <summary>
	/// Current holds the item taken from the last approved row; before the first MoveNext it is
	/// null.
	/// </summary>
	internal class ApprovedEnumerator : IEnumerator
	{
		IEnumerator enumerator;
		IEconomicItem current;

		public ApprovedEnumerator(IEnumerator enumerator)
		{
			this.enumerator = enumerator;
		}

		#region IEnumerator Members

		public void Reset()
		{
			this.enumerator.Reset();
		}

		public object Current
		{
			get { return this.current; }
		}

		/// <summary>
		/// Skips rows until one is approved or the list ends. Every element must be a non-null
		/// PreviewRowBase, or the cast or the status read throws.
		/// </summary>
		public bool MoveNext()
		{
			PreviewRowBase prow;
			do
			{
				if (!this.enumerator.MoveNext())
					return false;

				prow = (PreviewRowBase)this.enumerator.Current;
			} while (prow.status != PreviewRowBase.Status.isApproved);

			// Item is read here on each successful step, so it runs once per approved row per
			// enumeration.
			this.current = prow.Item;
			return true;
		}

		#endregion
	}

}
