/*
 * Holds the fields shared by every order line kind: code, label, title, comment, reference, status
 * and kind strings, a DerivedRecord customer, a decimal amount and a Note. The seven empty
 * subclasses in App.Records inherit it unchanged, so all seven of Order's arrays carry this same
 * shape.
 */
namespace App.ClaimQueries
{
	using App.Records;

	public class Line
	{
		private string codeField;

		private string labelField;

		private string titleField;

		private string commentField;

		private string referenceField;

		private string statusField;

		/// <summary>
		/// Kind is a free string set apart from the subclass type, and nothing here keeps the two
		/// in step.
		/// </summary>
		private string kindField;

		private DerivedRecord customerField;

		/// <summary>
		/// Defaults to 0. Its sign is not restricted, so negative amounts are stored as given.
		/// </summary>
		private decimal amountField;

		private Note collectionField;

		public string Code
		{
			get
			{
				return this.codeField;
			}
			set
			{
				this.codeField = value;
			}
		}

		public string Label
		{
			get
			{
				return this.labelField;
			}
			set
			{
				this.labelField = value;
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

		public string Comment
		{
			get
			{
				return this.commentField;
			}
			set
			{
				this.commentField = value;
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

		public string Kind
		{
			get
			{
				return this.kindField;
			}
			set
			{
				this.kindField = value;
			}
		}

		public DerivedRecord Customer
		{
			get
			{
				return this.customerField;
			}
			set
			{
				this.customerField = value;
			}
		}

		public decimal Amount
		{
			get
			{
				return this.amountField;
			}
			set
			{
				this.amountField = value;
			}
		}

		public Note Collection
		{
			get
			{
				return this.collectionField;
			}
			set
			{
				this.collectionField = value;
			}
		}
	}
}
