/*
 * Response wrapper pairing a status flag with a plain array of T.
 */
namespace OBVEVO.Analytics.Serialization {
	public class MimelioServerContragentResponse<T> {
		public bool status{ set; get; }
		public T[] data{ set; get; }
	}
}
