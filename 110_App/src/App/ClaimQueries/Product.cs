/*
 * Defines the product record reused by five empty subclasses, plus the Shipment detail it points
 * to. Product holds identifying and descriptive strings, a DerivedRecord supplier, a decimal price
 * and weight, a Shipment and a Note contact. Shipment holds a carrier, a ship date and a tracking
 * code, and InvoiceLine.Delivery also refers to it.
 */
namespace App.ClaimQueries
{
	using System;
	using App.Records;

	public class Product
	{
		private string skuField;

		private string nameField;

		private string descriptionField;

		private string categoryField;

		private DerivedRecord supplierField;

		private decimal priceField;

		/// <summary>
		/// Holds a reference, so one Shipment assigned to several products or invoice lines is
		/// shared, and an edit to it shows in all of them.
		/// </summary>
		private Shipment shipmentField;

		/// <summary>
		/// Defaults to 0, and no unit is fixed here.
		/// </summary>
		private decimal weightField;

		private Note contactField;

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

		public string Name
		{
			get
			{
				return this.nameField;
			}
			set
			{
				this.nameField = value;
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

		public string Category
		{
			get
			{
				return this.categoryField;
			}
			set
			{
				this.categoryField = value;
			}
		}

		public DerivedRecord Supplier
		{
			get
			{
				return this.supplierField;
			}
			set
			{
				this.supplierField = value;
			}
		}

		public decimal Price
		{
			get
			{
				return this.priceField;
			}
			set
			{
				this.priceField = value;
			}
		}

		public Shipment Shipment
		{
			get
			{
				return this.shipmentField;
			}
			set
			{
				this.shipmentField = value;
			}
		}

		public decimal Weight
		{
			get
			{
				return this.weightField;
			}
			set
			{
				this.weightField = value;
			}
		}

		public Note Contact
		{
			get
			{
				return this.contactField;
			}
			set
			{
				this.contactField = value;
			}
		}
	}

	public class Shipment
	{
		private string carrierField;

		/// <summary>
		/// DateTime is a value type, so an unset ShipDate reads as DateTime.MinValue, not null.
		/// </summary>
		private System.DateTime shipDateField;

		private string trackingCodeField;

		public string Carrier
		{
			get
			{
				return this.carrierField;
			}
			set
			{
				this.carrierField = value;
			}
		}

		public System.DateTime ShipDate
		{
			get
			{
				return this.shipDateField;
			}
			set
			{
				this.shipDateField = value;
			}
		}

		public string TrackingCode
		{
			get
			{
				return this.trackingCodeField;
			}
			set
			{
				this.trackingCodeField = value;
			}
		}
	}
}
