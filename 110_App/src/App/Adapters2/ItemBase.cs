/*
 * Abstract base for named records. It keeps a primary and a secondary name, leaves the runtime
 * type tag to subclasses through GetErrorCount, and can remove itself from the entry list of the
 * provider it was built with.
 */
namespace App.Adapters2
{
	public abstract class ItemBase : global::App.Forms3.IEditableRecord, global::App.Import2.ITypeProvider, global::App.Import2.INameHolder, global::App.Core2.IDetachable, global::App.Core2.IItemVisitor, global::App.Import2.INamedItem
	{
		
		
		/// <summary>
		/// Only the one-argument constructor sets this. After the parameterless constructor it
		/// stays null, and Unbind then does nothing.
		/// </summary>
		private global::App.Core2.IItemProvider provider;
		
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public abstract global::System.Type GetErrorCount();
		string secondaryName = global::App.Resources.StringTable.ao();
		string name = global::App.Resources.StringTable.ao();
		public					ItemBase()
						{
		}
		
		public					ItemBase(global::App.Core2.IItemProvider itemProvider)
						{
			provider	=	itemProvider;
		}
		
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public string Name3()
		{
			return secondaryName;
		}
		
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public string Name()
		{
			return name;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void Name4(string value)
		{
			secondaryName = value;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void Name(string value)
		{
			name = value;
		}
		
		public virtual void Accept(global::App.Core2.INode node)
		{
		}
		
		public virtual void Unbind(global::App.Core2.INode node)
		{
			// Only an ItemRegistry provider is handled; any other provider type, or none, leaves
			// every list untouched.
			global::App.Commit.ItemRegistry registry	=	provider as global::App.Commit.ItemRegistry;
			if(registry != null)
			{
				registry.GetEntries().Remove(this);
			}
		}
	}
}
