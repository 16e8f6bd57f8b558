/*
 * Three buckets numbered zero through two, with Primary first.
 */
namespace App.CreditorDemands
{
	public enum Bucket
	{
		Primary = 0,
		Secondary = 1,
		Tertiary = 2
	}
}
