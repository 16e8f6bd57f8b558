/*
 * Generic paged response: a status flag plus data holding limit, offset, total and the list of
 * items.
 */
using System.Collections.Generic;

namespace OBVEVO.Analytics.Serialization {
	public class MimelioServerResponse<T> {
		public bool status;
		public MimelioServerResponseData<T> data;
	}

	public class MimelioServerResponseData<T> {
		public int limit;
		public int offset;
		public int total;
		public IList<T> items;
	}

	public class MimelioSRO {
	}
}
