/*
 * Picks one list source from the second dot-separated segment of the request key and wraps it in a
 * column spec. ProviderHost reaches it either by matching Key or, for KeyedProvider's key with a
 * listed product id, through a new instance. Unknown segments fall back to a default catalog
 * source, and one segment switches the mode to Dirty.
 */
using App.Resources;

using Microsoft.VisualBasic.CompilerServices;

using System.Runtime.InteropServices;

namespace Integration.Providers {
	[ComVisible(true)]
	public class StandardProvider : global::Reports.ProviderBase {
		public StandardProvider() {
		}
		public override string Key {
			get {
				return StringTable.bLG();
			}
		}
		public override global::Dialogs2.ColumnSpec Build(string key) {
			base.Build(key);
			global::Dialogs2.RecordState mode;
			mode = global::Dialogs2.RecordState.Clean;
			string subKey;
			// Needs at least one dot in key, otherwise index 1 is out of range. For a key
			// Abc.Def.Ghi the segment is def.
			subKey = key.Split(global::Reports.ProviderBase.Separators)[1].ToLower();
			global::Dialogs2.ListSource source;
			// Binary, case-sensitive comparisons against the lowercased segment, so a table entry
			// containing uppercase letters can never match.
			if (Operators.CompareString(subKey, StringTable.CLU(), false) == 0) {
				source = global::Dialogs2.SourceCatalog.Source11;
			} else if (Operators.CompareString(subKey, StringTable.CLt(), false) == 0) {
				source = global::Dialogs2.SourceCatalog.Source13;
			} else if (Operators.CompareString(subKey, StringTable.DGz(), false) == 0) {
				source = global::Dialogs2.SourceCatalog.Source12;
			} else if (Operators.CompareString(subKey, StringTable.DgA(), false) == 0) {
				source = global::Dialogs2.SourceCatalog.Source14;
			} else if (Operators.CompareString(subKey, StringTable.bTy(), false) == 0) {
				source = global::Dialogs2.SourceRegistry.DefaultSource;
			} else if (Operators.CompareString(subKey, StringTable.bmN(), false) == 0) {
				source = global::Dialogs2.SourceCatalog.Source16;
				// This is the only branch that selects Dirty, so ProviderHost shows a SearchDialog
				// here instead of a SearchForm.
				mode = global::Dialogs2.RecordState.Dirty;
			} else if (Operators.CompareString(subKey, StringTable.Dga(), false) == 0) {
				source = global::Dialogs2.SourceCatalog.Source17;
			} else if (Operators.CompareString(subKey, StringTable.DgB(), false) == 0) {
				source = global::Dialogs2.SourceCatalog.Source18;
			} else if (Operators.CompareString(subKey, StringTable.Dgb(), false) == 0) {
				source = global::Dialogs2.SourceCatalog.Source19;
			} else {
				// Any segment matching none of the entries above lands here, with the mode left
				// Clean.
				source = global::Dialogs2.SourceCatalog.Source04;
			}
			return new global::Dialogs2.ColumnSpec(StringTable.dvu(), new global::Dialogs2.ListSource[]
			{
				source
			}, mode);
		}
	}
}
