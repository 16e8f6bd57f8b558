/*
 * Item whose type tag is DebitEntry, which selects ItemSetBinder's expense branch.
 */
namespace App.Items
{
	public class DebitEntry : global::App.Commit.Item
	{
		
		
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public override System.Type GetErrorCount()
		{
			return typeof(global::App.Items.DebitEntry);
		}
	}
}
