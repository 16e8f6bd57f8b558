/*
 * Supplies a Dirty-mode spec with one catalog source and a constant ShortKey. ArchivedProvider
 * inherits all of this and changes only Key, so edits here affect both providers.
 */
using App.Resources;

using System.Runtime.InteropServices;

namespace Integration.Providers {
	[ComVisible(true)]
	public class SecondaryProvider : global::Reports.ProviderBase {
		public SecondaryProvider() {
		}
		public override string Key {
			get {
				return StringTable.dvW();
			}
		}
		/// <summary>
		/// Constant rather than derived from the stored key, so every request routed here reports
		/// the same short key.
		/// </summary>
		public override string ShortKey {
			get {
				return StringTable.aFK();
			}
		}
		public override global::Dialogs2.ColumnSpec Build(string key) {
			base.Build(key);
			return new global::Dialogs2.ColumnSpec(StringTable.dvw(), new global::Dialogs2.ListSource[]
			{
				global::Dialogs2.SourceCatalog.Source23
			}, global::Dialogs2.RecordState.Dirty);
		}
	}
}
