/*
 * Holds one record as five independent string properties, each reading and writing its own private
 * field without validation.
 */
namespace App.ClaimQueries
{
	public class RecordBase2
	{
		private string key;

		private string label;

		private string value;

		private string summary;

		private string notes;

		public string Key
		{
			get
			{
				return this.key;
			}
			set
			{
				this.key = value;
			}
		}

		public string Label
		{
			get
			{
				return this.label;
			}
			set
			{
				this.label = value;
			}
		}

		public string Value
		{
			get
			{
				return this.value;
			}
			// In this setter `value` is the implicit parameter, so `this.value` is needed to reach
			// the field of the same name.
			set
			{
				this.value = value;
			}
		}

		public string Summary
		{
			get
			{
				return this.summary;
			}
			set
			{
				this.summary = value;
			}
		}

		public string Notes
		{
			get
			{
				return this.notes;
			}
			set
			{
				this.notes = value;
			}
		}
	}
}
