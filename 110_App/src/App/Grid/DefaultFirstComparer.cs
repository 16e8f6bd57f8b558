/*
 * Sorts grid layouts so that those flagged IsDefault come before the rest, while two layouts with
 * the same flag compare equal and keep no set order.
 */
using System.Collections;

namespace App.Grid
{
	public class DefaultFirstComparer : IComparer
	{
		#region IComparer Members

		int IComparer.Compare(object x , object y)
		{
			if(((GridLayout)x).IsDefault && ((GridLayout)y).IsDefault)
			{
				return 0 ;
			}

			if(((GridLayout)x).IsDefault && !((GridLayout)y).IsDefault)
			{
				return -1;
			}

			if(!((GridLayout)x).IsDefault && ((GridLayout)y).IsDefault)
			{
				return 1;
			}

			return 0 ;
		}


		#endregion
	}
}
