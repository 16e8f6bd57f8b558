/*
 * Reuses SecondaryProvider's fixed short key and Dirty-mode spec, replacing only the Key that
 * ProviderHost matches requests against.
 */
using App.Resources;

using System.Runtime.InteropServices;

namespace Addresses {
	[ComVisible(true)]
	public class ArchivedProvider : global::Integration.Providers.SecondaryProvider {
		public ArchivedProvider() {
		}
		public override string Key {
			get {
				return StringTable.EUU();
			}
		}
	}
}
