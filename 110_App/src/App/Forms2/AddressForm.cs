/*
 * Holds ten mutable address and contact strings, each read and written through a pair of methods
 * with the same name instead of a property.
 */
namespace App.Forms2
{
	/// <summary>
	/// No setter validates or trims its input, so every field can hold null, empty or any format
	/// the caller supplies.
	/// </summary>
	public class AddressForm
	{
		private string line1;

		private string line2;

		private string city;

		private string region;

		private string postalCode;

		private string country;

		private string phone;

		private string email;

		private string fax;

		private string website;

		/// <summary>
		/// Fields start as null, so each getter returns null until its matching setter runs.
		/// </summary>
		public string Line1()
		{
			return line1;
		}

		public void Line1(string value)
		{
			line1 = value;
		}

		public string Line2()
		{
			return line2;
		}

		public void Line2(string value)
		{
			line2 = value;
		}

		public string City()
		{
			return city;
		}

		public void City(string value)
		{
			city = value;
		}

		public string Region()
		{
			return region;
		}

		public void Region(string value)
		{
			region = value;
		}

		public string PostalCode()
		{
			return postalCode;
		}

		public void PostalCode(string value)
		{
			postalCode = value;
		}

		public string Country()
		{
			return country;
		}

		public void Country(string value)
		{
			country = value;
		}

		public string Phone()
		{
			return phone;
		}

		public void Phone(string value)
		{
			phone = value;
		}

		public string Email()
		{
			return email;
		}

		public void Email(string value)
		{
			email = value;
		}

		public string Fax()
		{
			return fax;
		}

		public void Fax(string value)
		{
			fax = value;
		}

		/// <summary>
		/// Because these are method pairs and not properties, tools that read public properties,
		/// such as Newtonsoft.Json by default, skip these values.
		/// </summary>
		public string Website()
		{
			return website;
		}

		public void Website(string value)
		{
			website = value;
		}
	}
}
