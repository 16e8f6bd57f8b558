/*
 * Option set for settings documents; its copy constructor takes another instance's values through
 * the base CopyFrom.
 */
using System;
using App.Import2;

namespace App.Forms3
{
	[Serializable]
	public class GridOptions : OptionSet
	{
		public GridOptions()
		{
		}
		public GridOptions(GridOptions source)
		{
			this.CopyFrom(source);
		}
		public void CopyFrom(GridOptions source)
		{
			base.CopyFrom(source);
		}
	}
}
