/*
 * Pairs an id with a full ContactFull record.
 */
namespace OBVEVO.Analytics.Serialization {
	public class QueryContact {
		public string id;
		public ContactFull item;
	}
}
