/*
 * Item whose type tag is CreditEntry, which selects ItemSetBinder's income branch.
 */
namespace App.Items
{
	public class CreditEntry : global::App.Commit.Item
	{
		
		
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public override System.Type GetErrorCount()
		{
			return typeof(global::App.Items.CreditEntry);
		}
	}
}
