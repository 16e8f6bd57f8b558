/*
 * Wraps arrays of the five Product subclasses so CatalogSection can keep each kind in its own
 * slot. Each wrapper stores the assigned array reference directly and defaults to null.
 */
namespace App.ClaimQueries
{
	using App.Records;

	public class ProductList
	{
		
		private ProductVariant[] itemsField;

		public ProductVariant[] Items
		{
			get
			{
				return this.itemsField;
			}
			set
			{
				this.itemsField = value;
			}
		}
	}

	public class ProductGroup
	{
		
		/// <summary>
		/// Items here holds ProductKit elements, so its type differs from ProductList.Items even
		/// though the property name is the same.
		/// </summary>
		private ProductKit[] itemsField;

		public ProductKit[] Items
		{
			get
			{
				return this.itemsField;
			}
			set
			{
				this.itemsField = value;
			}
		}
	}

	public class ProductSet
	{
		
		private ProductBundle[] membersField;

		public ProductBundle[] Members
		{
			get
			{
				return this.membersField;
			}
			set
			{
				this.membersField = value;
			}
		}
	}

	public class ProductBatch
	{
		
		private ProductSpecial[] recordsField;

		public ProductSpecial[] Records
		{
			get
			{
				return this.recordsField;
			}
			set
			{
				this.recordsField = value;
			}
		}
	}

	public class ProductPack
	{
		
		private ProductSubscription[] bundlesField;

		public ProductSubscription[] Bundles
		{
			get
			{
				return this.bundlesField;
			}
			set
			{
				this.bundlesField = value;
			}
		}
	}
}
