/*
 * Builds a hidden Clean-mode spec with one catalog source and its own title entry, which
 * ProviderHost opens in a SearchForm.
 */
using App.Resources;

using System.Runtime.InteropServices;

namespace Integration.Providers {
	[ComVisible(true)]
	public class SummaryProvider : global::Reports.ProviderBase {
		public SummaryProvider() {
		}
		public override string Key {
			get {
				return StringTable.bPr();
			}
		}
		public override global::Dialogs2.ColumnSpec Build(string key) {
			base.Build(key);
			return new global::Dialogs2.ColumnSpec(StringTable.dvV(), new global::Dialogs2.ListSource[]
			{
				global::Dialogs2.SourceCatalog.Source24
			}, global::Dialogs2.RecordState.Clean)
			{
				IsHidden = true
			};
		}
	}
}
