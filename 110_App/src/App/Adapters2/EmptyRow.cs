/*
 * A RecordBase with fixed answers: sort field Owner, quantity 0 and a fixed string-table comment.
 * HeaderSection sets its remaining values.
 */
using System;
using App.Csv;
using App.Access;
using App.Resources;


namespace App.Adapters2
{
	
	[System.Runtime.InteropServices.ComVisible(true)]
	public class EmptyRow:RecordBase, IRecordSource, System.ICloneable
	{
		public EmptyRow()
		{
		}
		
		[System.Runtime.CompilerServices.SpecialName]
		public override SortField Owner()
		{
			return SortField.Owner;
		}
		
		[System.Runtime.CompilerServices.SpecialName]
		public override double Quantity()
		{
			return 0;
		}
		
		[System.Runtime.CompilerServices.SpecialName]
		public override System.String Comment()
		{
			return StringTable.CachedString993();
		}
		
	}
}
