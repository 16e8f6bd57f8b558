/*
 * Value box that ignores its name and always yields an empty string.
 */
namespace App.Import
{
	using App.Appointments;

	public class PlaceholderReport: IValueBox
	{
		public PlaceholderReport(string name)
		{}

		public object GetValue()
		{
			return string.Empty;
		}
	}
}
