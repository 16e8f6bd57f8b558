/*
 * Defines three data holders: an order record of strings plus three App.Forms2 values, a holder
 * for a GenericRecord header and an Outcome, and a contact record with first name, last name and
 * title. Each value is set and read through a pair of methods with the same name, with no
 * validation. DateRangeFilter derives from ContactRecord and declares its own fields with the same
 * three names.
 */
namespace Reports2
{
	/// <summary>
	/// Status and Priority are free strings, and nothing here limits them to a set of allowed
	/// values.
	/// </summary>
	public class OrderRecord
	{
		private string orderId;

		private string referenceNumber;

		private string customerName;

		private string customerEmail;

		private string status;

		/// <summary>
		/// Shipping uses ContactInfo2, which is a different type from the payment and refund
		/// fields.
		/// </summary>
		private global::App.Forms2.ContactInfo2 shippingAddress;

		/// <summary>
		/// Payment and Refund share the AddressInfo type but are separate fields, so setting one
		/// leaves the other unchanged.
		/// </summary>
		private global::App.Forms2.AddressInfo payment;

		private global::App.Forms2.AddressInfo refund;

		private string comments;

		private string trackingNumber;

		private string priority;

		public string OrderId()
		{
			return orderId;
		}

		public void OrderId(string value)
		{
			orderId = value;
		}

		public string ReferenceNumber()
		{
			return referenceNumber;
		}

		public void ReferenceNumber(string value)
		{
			referenceNumber = value;
		}

		public string CustomerName()
		{
			return customerName;
		}

		public void CustomerName(string value)
		{
			customerName = value;
		}

		public string CustomerEmail()
		{
			return customerEmail;
		}

		public void CustomerEmail(string value)
		{
			customerEmail = value;
		}

		public string Status()
		{
			return status;
		}

		public void Status(string value)
		{
			status = value;
		}

		public global::App.Forms2.ContactInfo2 ShippingAddress()
		{
			return shippingAddress;
		}

		public void ShippingAddress(global::App.Forms2.ContactInfo2 value)
		{
			shippingAddress = value;
		}

		public global::App.Forms2.AddressInfo Payment()
		{
			return payment;
		}

		public void Payment(global::App.Forms2.AddressInfo value)
		{
			payment = value;
		}

		public global::App.Forms2.AddressInfo Refund()
		{
			return refund;
		}

		public void Refund(global::App.Forms2.AddressInfo value)
		{
			refund = value;
		}

		public string Comments()
		{
			return comments;
		}

		public void Comments(string value)
		{
			comments = value;
		}

		public string TrackingNumber()
		{
			return trackingNumber;
		}

		public void TrackingNumber(string value)
		{
			trackingNumber = value;
		}

		public string Priority()
		{
			return priority;
		}

		public void Priority(string value)
		{
			priority = value;
		}
	}
	public class OrderLinks
	{
		private global::App.Forms2.GenericRecord header;

		private global::App.Forms2.Outcome items;

		public global::App.Forms2.GenericRecord Header()
		{
			return header;
		}

		public void Header(global::App.Forms2.GenericRecord value)
		{
			header = value;
		}

		public global::App.Forms2.Outcome Items()
		{
			return items;
		}

		public void Items(global::App.Forms2.Outcome value)
		{
			items = value;
		}
	}
	/// <summary>
	/// These accessors are not virtual, so a subclass method with the same name hides them instead
	/// of overriding them, and calls made through a ContactRecord reference still land here.
	/// </summary>
	public class ContactRecord
	{
		private string firstName;

		private string lastName;

		private string title;

		public string FirstName()
		{
			return firstName;
		}

		public void FirstName(string value)
		{
			firstName = value;
		}

		public string LastName()
		{
			return lastName;
		}

		public void LastName(string value)
		{
			lastName = value;
		}

		public string Title()
		{
			return title;
		}

		public void Title(string value)
		{
			title = value;
		}
	}
}
