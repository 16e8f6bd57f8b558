/*
 * A property column that differs from its base only by reporting itself as required.
 */
using System.Windows.Forms;

namespace App.Adapters2
{
	public class RequiredPropertyColumn : global::App.Forms3.PropertyColumn
	{
		public RequiredPropertyColumn(string title, string header, string propertyName) : base(title, header, propertyName)
		{
			RequiredFlag = true;
		}
	}
}
