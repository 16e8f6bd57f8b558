/*
 * Holds an arbitration manager's details as auto-properties, grouping name and SRO values into
 * composite text types.
 */
namespace Interop.Mimelio.efrsb 
{
	public class ArbitrManagerV2 
	{
		public App.Calendar2.TextTriple FullName
		{
			get;
			set;
		}
		public string Inn
		{
			get;
			set;
		}
		public string Snils
		{
			get;
			set;
		}
		public string CorrespondenceAddress
		{
			get;
			set;
		}
		public App.Calendar2.TextQuad SroInfo
		{
			get;
			set;
		}
	}
}
