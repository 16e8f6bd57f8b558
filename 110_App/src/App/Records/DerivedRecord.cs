/*
 * Extends RecordBase2 and hides four of its properties with new ones over separate fields, while
 * Notes is inherited unchanged.
 */
using App.ClaimQueries;


namespace App.Records
{
	public class DerivedRecord : RecordBase2
	{
		private string key;

		private string label;

		private string value;

		private string summary;

		/// <summary>
		/// This hides rather than overrides, so code holding a RecordBase2 reference reads and
		/// writes the base field instead.
		/// </summary>
		public new string Key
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

		public new string Label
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

		public new string Value
		{
			get
			{
				return this.value;
			}
			set
			{
				this.value = value;
			}
		}

		public new string Summary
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
	}
}
