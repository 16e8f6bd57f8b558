/*
 * Describes invoices and invoice lines as passive data. InvoiceList wraps an Invoice array and
 * InvoiceLineList wraps an InvoiceLine array. Each item carries strings, decimals and a
 * DerivedRecord party, and each line also carries a Shipment. Catalog holds the two lists
 * separately, and nothing here links a line to its invoice.
 */
namespace App.ClaimQueries
{
	using System;
	using App.Records;

	public class InvoiceList
	{
		/// <summary>
		/// The setter keeps the caller's array itself, so later changes to its elements through
		/// either reference are seen by both.
		/// </summary>
		private Invoice[] invoicesField;

		public Invoice[] Invoices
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
	}

	public class Invoice
	{
		private string numberField;

		private DerivedRecord clientField;

		private string titleField;

		private string referenceField;

		private string statusField;

		private string memoField;

		/// <summary>
		/// DateTime is a value type, so an issue date that was never set reads as DateTime.MinValue
		/// rather than null.
		/// </summary>
		private System.DateTime issueDateField;

		/// <summary>
		/// Stored as given. Nothing here sums line Quantity times UnitPrice into it, so adding a
		/// line of 3 at 2.50 leaves Total unchanged.
		/// </summary>
		private decimal totalField;

		public string Number
		{
			get
			{
				return this.numberField;
			}
			set
			{
				this.numberField = value;
			}
		}

		public DerivedRecord Client
		{
			get
			{
				return this.clientField;
			}
			set
			{
				this.clientField = value;
			}
		}

		public string Title
		{
			get
			{
				return this.titleField;
			}
			set
			{
				this.titleField = value;
			}
		}

		public string Reference
		{
			get
			{
				return this.referenceField;
			}
			set
			{
				this.referenceField = value;
			}
		}

		public string Status
		{
			get
			{
				return this.statusField;
			}
			set
			{
				this.statusField = value;
			}
		}

		public string Memo
		{
			get
			{
				return this.memoField;
			}
			set
			{
				this.memoField = value;
			}
		}

		public System.DateTime IssueDate
		{
			get
			{
				return this.issueDateField;
			}
			set
			{
				this.issueDateField = value;
			}
		}

		public decimal Total
		{
			get
			{
				return this.totalField;
			}
			set
			{
				this.totalField = value;
			}
		}
	}

	public class InvoiceLineList
	{
		private InvoiceLine[] linesField;

		public InvoiceLine[] Lines
		{
			get
			{
				return this.linesField;
			}
			set
			{
				this.linesField = value;
			}
		}
	}

	public class InvoiceLine
	{
		private string skuField;

		private string descriptionField;

		private DerivedRecord vendorField;

		/// <summary>
		/// Quantity is decimal, so fractional amounts such as 0.5 fit. Both Quantity and UnitPrice
		/// default to 0.
		/// </summary>
		private decimal quantityField;

		private decimal unitPriceField;

		private Shipment deliveryField;

		public string Sku
		{
			get
			{
				return this.skuField;
			}
			set
			{
				this.skuField = value;
			}
		}

		public string Description
		{
			get
			{
				return this.descriptionField;
			}
			set
			{
				this.descriptionField = value;
			}
		}

		public DerivedRecord Vendor
		{
			get
			{
				return this.vendorField;
			}
			set
			{
				this.vendorField = value;
			}
		}

		public decimal Quantity
		{
			get
			{
				return this.quantityField;
			}
			set
			{
				this.quantityField = value;
			}
		}

		public decimal UnitPrice
		{
			get
			{
				return this.unitPriceField;
			}
			set
			{
				this.unitPriceField = value;
			}
		}

		public Shipment Delivery
		{
			get
			{
				return this.deliveryField;
			}
			set
			{
				this.deliveryField = value;
			}
		}
	}
}
