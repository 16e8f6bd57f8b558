/*
 * Three comparers order ColumnSettings ascending by visible, group or sort index for
 * ArrayList.Sort in GridSettings. Equal indexes compare as 0, and -1 sorts ahead of every
 * non-negative index.
 */
using System;
using System.Collections;

namespace OBVEVO.Common.CS.USettings
{
	public class SortVisibleIndex : IComparer
	{
		/// <summary>
		/// Both arguments are cast, so the sorted list must hold only ColumnSettings.
		/// </summary>
		int IComparer.Compare( Object x, Object y )  
		{
			if(((ColumnSettings)x).VisibleIndex == ((ColumnSettings)y).VisibleIndex) return	0;
			if(((ColumnSettings)x).VisibleIndex >= ((ColumnSettings)y).VisibleIndex) return	1;
			return -1;
		}
	}

	public class SortGroupIndex : IComparer
	{
		int IComparer.Compare( Object x, Object y )  
		{
			if(((ColumnSettings)x).GroupIndex == ((ColumnSettings)y).GroupIndex) return	0;
			if(((ColumnSettings)x).GroupIndex >= ((ColumnSettings)y).GroupIndex) return	1;
			return -1;
		}
	}

	public class SortSortIndex : IComparer
	{
		int IComparer.Compare( Object x, Object y )  
		{
			if(((ColumnSettings)x).SortIndex == ((ColumnSettings)y).SortIndex) return	0;
			if(((ColumnSettings)x).SortIndex >= ((ColumnSettings)y).SortIndex) return	1;
			return -1;
		}
	}
}
