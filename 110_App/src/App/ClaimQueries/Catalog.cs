/*
 * Groups catalog data into one object graph. Catalog points to a CatalogSection of product arrays,
 * an Order of typed line arrays, invoice and invoice-line lists, and two record collections. Every
 * property is a plain get/set over a backing field, with no validation or copying. The graph can
 * be built by assigning parts in any order, and readers see whatever references were last set.
 */
namespace App.ClaimQueries
{
	public class Catalog
	{
		
		/// <summary>
		/// Null until assigned, and nothing here creates it, so code reading Main.Products must
		/// check both levels for null.
		/// </summary>
		private CatalogSection mainField;
		
		private Order ordersField;
		
		private InvoiceList invoicesField;
		
		private InvoiceLineList detailsField;
		
		private RecordList ledgerField;
		
		private RecordGroupList auditField;

		public CatalogSection Main
		{
			get
			{
				return this.mainField;
			}
			set
			{
				this.mainField = value;
			}
		}

		public Order Orders
		{
			get
			{
				return this.ordersField;
			}
			set
			{
				this.ordersField = value;
			}
		}

		public InvoiceList Invoices
		{
			get
			{
				return this.invoicesField;
			}
			set
			{
				this.invoicesField = value;
			}
		}

		public InvoiceLineList Details
		{
			get
			{
				return this.detailsField;
			}
			set
			{
				this.detailsField = value;
			}
		}

		public RecordList Ledger
		{
			get
			{
				return this.ledgerField;
			}
			set
			{
				this.ledgerField = value;
			}
		}

		public RecordGroupList Audit
		{
			get
			{
				return this.auditField;
			}
			set
			{
				this.auditField = value;
			}
		}
	}

	/// <summary>
	/// Each property wraps an array typed to a different Product subclass, so one slot cannot hold
	/// another slot's items.
	/// </summary>
	public class CatalogSection
	{
		
		private ProductList productsField;
		
		private ProductGroup groupsField;
		
		private ProductSet setsField;
		
		private ProductBatch batchesField;
		
		private ProductPack packsField;

		public ProductList Products
		{
			get
			{
				return this.productsField;
			}
			set
			{
				this.productsField = value;
			}
		}

		public ProductGroup Groups
		{
			get
			{
				return this.groupsField;
			}
			set
			{
				this.groupsField = value;
			}
		}

		public ProductSet Sets
		{
			get
			{
				return this.setsField;
			}
			set
			{
				this.setsField = value;
			}
		}

		public ProductBatch Batches
		{
			get
			{
				return this.batchesField;
			}
			set
			{
				this.batchesField = value;
			}
		}

		public ProductPack Packs
		{
			get
			{
				return this.packsField;
			}
			set
			{
				this.packsField = value;
			}
		}
	}
}
