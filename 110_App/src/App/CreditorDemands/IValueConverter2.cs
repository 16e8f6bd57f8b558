/*
 * Converts one untyped value into another, both typed as object.
 */
namespace App.CreditorDemands
{
	public interface IValueConverter2
	{
		object Convert(object value);
	}
}
