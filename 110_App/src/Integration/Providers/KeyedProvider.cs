/*
 * Builds a hidden Clean-mode spec over two catalog sources and the default source.
 * ProviderHost.Open compares requests against this same Key and may use StandardProvider instead
 * for listed product ids.
 */
using App.Resources;

using System.Runtime.InteropServices;

namespace Integration.Providers {
	[ComVisible(true)]
	public class KeyedProvider : global::Reports.ProviderBase {
		public KeyedProvider() {
		}
		public override string Key {
			get {
				return StringTable.bjn();
			}
		}
		public override global::Dialogs2.ColumnSpec Build(string key) {
			base.Build(key);
			return new global::Dialogs2.ColumnSpec(StringTable.dvv(), new global::Dialogs2.ListSource[]
			{
				global::Dialogs2.SourceCatalog.Source09,
				global::Dialogs2.SourceCatalog.Source10,
				global::Dialogs2.SourceRegistry.DefaultSource
			}, global::Dialogs2.RecordState.Clean)
			{
				IsHidden = true
			};
		}
	}
}
