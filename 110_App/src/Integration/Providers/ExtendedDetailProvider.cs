/*
 * Produces the same hidden Clean-mode spec as DetailProvider, with two catalog sources and the
 * default source. Only Key differs, so ProviderHost routes a different request key here.
 */
using App.Resources;

using System.Runtime.InteropServices;

namespace Integration.Providers {
	[ComVisible(true)]
	public class ExtendedDetailProvider : global::Reports.ProviderBase {
		public ExtendedDetailProvider() {
		}
		public override string Key {
			get {
				return StringTable.bPR();
			}
		}
		public override global::Dialogs2.ColumnSpec Build(string key) {
			// Stores the key for the inherited ShortKey; without it that property has no key to
			// split.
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
