/*
 * Base for one row of an import preview grid: it wraps a source DataRow and shows up to thirty of
 * its columns through fixed properties that a grid can bind to by name. column_values_map turns
 * each display column number into the DataRow column it reads. status sets the row's colors and
 * the yes/no text of Approved, while subclasses supply the imported item, its type text and its
 * name.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using OBVEVO.Common.CS.UI.Dialogs;
using System.Drawing;

namespace GALRIRIX.Economic.Import
{
	public abstract class PreviewRowBase
	{
		/// <summary>
		/// Matches the thirty properties ValueForColumn0 to ValueForColumn29; a display column past
		/// 29 has no property to read it.
		/// </summary>
		internal static int m_ColumnsCount = 30;

        private Color color_approved = Color.FromArgb( 0, 128, 0 );
        private Color color_rejected = Color.FromArgb( 255, 0, 0 );
        private Color color_undefined = Color.FromArgb( 222, 222, 222 );

        public DataRow original_row;
		public int[] column_values_map;
		/// <summary>
		/// Starts at isUndefined, the enum's first member, until something sets it.
		/// </summary>
		public Status status;
		public Type type;

		protected PreviewRowBase()
		{			
		}

		/// <summary>
		/// Green for approved, red for rejected, and light grey for any other status, including
		/// isUndefined.
		/// </summary>
		public Color StatusForeColor
		{
			get
			{
				switch ( status )
				{
					case Status.isApproved:
						return color_approved;
					case Status.isRejected:
						return color_rejected;
					default:
						return color_undefined;
				}
			}
		}

        /// <summary>
        /// Only undefined rows get the grey background; approved and rejected rows keep the color
        /// the caller passes in.
        /// </summary>
        public Color StatusBackColor( Color baseBackColor )
		{
            if ( status == Status.isUndefined )
				return color_undefined;
			else
				return baseBackColor;
		}

		public abstract IEconomicItem Item { get; }

		public enum Status
		{			
			isUndefined,
			isApproved,
			isRejected
		};

		#region Columns values
		/// <summary>
		/// Gives "да" for approved, "нет" for rejected and an empty string for undefined rows.
		/// </summary>
		public string Approved
		{
			get
			{
				switch ( status )
				{
					case Status.isApproved:
						return "да";
					case Status.isRejected:
						return "нет";
					default:
						return "";
				}
			}
		}

		/// <summary>
		/// Looks up the DataRow column by ordinal through the map. Example: with column_values_map
		/// {4, 0}, index 0 reads original_row[4] and index 1 reads original_row[0]. Both fields
		/// must be set and the map must be long enough for the index, or the read throws.
		/// </summary>
		private string GetValueForColumn( int index )
		{
			return original_row[ column_values_map[ index ] ].ToString();
		}

		public string ValueForColumn0 { get { return GetValueForColumn( 0 ); } }
		public string ValueForColumn1 { get { return GetValueForColumn( 1 ); } }
		public string ValueForColumn2 { get { return GetValueForColumn( 2 ); } }
		public string ValueForColumn3 { get { return GetValueForColumn( 3 ); } }
		public string ValueForColumn4 { get { return GetValueForColumn( 4 ); } }
		public string ValueForColumn5 { get { return GetValueForColumn( 5 ); } }
		public string ValueForColumn6 { get { return GetValueForColumn( 6 ); } }
		public string ValueForColumn7 { get { return GetValueForColumn( 7 ); } }
		public string ValueForColumn8 { get { return GetValueForColumn( 8 ); } }
		public string ValueForColumn9 { get { return GetValueForColumn( 9 ); } }
		public string ValueForColumn10 { get { return GetValueForColumn( 10 ); } }
		public string ValueForColumn11 { get { return GetValueForColumn( 11 ); } }
		public string ValueForColumn12 { get { return GetValueForColumn( 12 ); } }
		public string ValueForColumn13 { get { return GetValueForColumn( 13 ); } }
		public string ValueForColumn14 { get { return GetValueForColumn( 14 ); } }
		public string ValueForColumn15 { get { return GetValueForColumn( 15 ); } }
		public string ValueForColumn16 { get { return GetValueForColumn( 16 ); } }
		public string ValueForColumn17 { get { return GetValueForColumn( 17 ); } }
		public string ValueForColumn18 { get { return GetValueForColumn( 18 ); } }
		public string ValueForColumn19 { get { return GetValueForColumn( 19 ); } }
		public string ValueForColumn20 { get { return GetValueForColumn( 20 ); } }
		public string ValueForColumn21 { get { return GetValueForColumn( 21 ); } }
		public string ValueForColumn22 { get { return GetValueForColumn( 22 ); } }
		public string ValueForColumn23 { get { return GetValueForColumn( 23 ); } }
		public string ValueForColumn24 { get { return GetValueForColumn( 24 ); } }
		public string ValueForColumn25 { get { return GetValueForColumn( 25 ); } }
		public string ValueForColumn26 { get { return GetValueForColumn( 26 ); } }
		public string ValueForColumn27 { get { return GetValueForColumn( 27 ); } }
		public string ValueForColumn28 { get { return GetValueForColumn( 28 ); } }
		public string ValueForColumn29 { get { return GetValueForColumn( 29 ); } }
		#endregion

		public abstract string Type { get; }
		public abstract string Name { get; }
	}
}
