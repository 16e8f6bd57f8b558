/*
 * Extends RecordBase with a Text string kept in its own field.
 */
namespace App.Records
{
	using App.ClaimQueries;

	public class Note : RecordBase
	{
		private string textField;

		/// <summary>
		/// Being declared new, it overrides nothing, and a RecordBase-typed reference never reaches
		/// this field.
		/// </summary>
		public new string Text
		{
			get
			{
				return this.textField;
			}
			set
			{
				this.textField = value;
			}
		}
	}
}
