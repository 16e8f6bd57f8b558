/*
 * Five empty Product subclasses that add no members. CatalogSection types one of its arrays with
 * each.
 */
namespace App.Records
{
	using App.ClaimQueries;

	public class ProductVariant : Product
	{
	}

	public class ProductKit : Product
	{
	}

	public class ProductBundle : Product
	{
	}

	public class ProductSpecial : Product
	{
	}

	public class ProductSubscription : Product
	{
	}
}
