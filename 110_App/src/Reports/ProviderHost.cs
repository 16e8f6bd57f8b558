/*
 * Opens a search window for a request key. The key's first dot-separated segment selects a
 * provider from a fixed static list, the caller's ids are copied into each source of its spec, and
 * the spec's mode decides between SearchForm and SearchDialog. The host then relays the window's
 * closing as Finished and lets callers Fetch the current and filtered record ids through the
 * chosen provider. The listed provider instances are shared by every host, so each Build
 * overwrites the key that a shared instance stores.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using App.Resources;

namespace Reports {
	[ComVisible(true)]
	public class ProviderHost {
		private static readonly char[] KeySeparators;
		private readonly ProviderBase provider;
		static ProviderHost() {
			ProviderHost.KeySeparators = new char[1] { '.' };
			// Order matters because Open takes the first provider whose Key equals the segment.
			ProviderHost.Providers = new ProviderBase[11]
			{
				new global::Integration.Providers.StandardProvider(),
				new global::Integration.Providers.SummaryProvider(),
				new global::Integration.Providers.DetailProvider(),
				new global::Integration.Providers.ExtendedDetailProvider(),
				new global::Integration.Providers.ListProvider(),
				new global::Integration.Providers.KeyedProvider(),
				new global::Integration.Providers.SecondaryProvider(),
				new global::Addresses.ArchivedProvider(),
				new global::Integration.Providers.TertiaryProvider(),
				new global::Integration.Providers.QuaternaryProvider(),
				new global::Integration.Providers.QuinaryProvider()
			};
			// Compared with GuidToLong(uniqueId) in Open to send KeyedProvider's key to a new
			// StandardProvider.
			ProviderHost.StandardProductIds = new long[16]
			{
				412L,
				455L,
				456L,
				10315L,
				10523L,
				10524L,
				10525L,
				10526L,
				10527L,
				10528L,
				10529L,
				10530L,
				10531L,
				10532L,
				10533L,
				10534L
			};
		}
		public global::Dialogs2.BaseDialog Window { get; set; }
		public string GetProviderKey() {
			return this.provider.ShortKey;
		}
		public event FinishedHandler Finished;

		public delegate void FinishedHandler(ProviderHost sender, EventArgs e);

		/// <summary>
		/// Needs Window set. The provider converts the window's state rows into the current id and
		/// the filtered ids.
		/// </summary>
		public void Fetch(ref object current, ref ICollection items) {
			this.provider.FillCollections(this.Window.State(), ref current, ref items);
		}
		private ProviderHost(global::Dialogs2.ColumnSpec spec, ProviderBase provider) {
			// Clean and Deleted open a SearchForm and Dirty opens a SearchDialog. Any other mode
			// leaves Window null, and the subscription below then throws.
			switch (spec.Mode) {
				case global::Dialogs2.RecordState.Clean:
				case global::Dialogs2.RecordState.Deleted: {
					this.Window = new global::App.Search.SearchForm(spec);
					break;
				}
				case global::Dialogs2.RecordState.Dirty: {
					this.Window = new global::App.Search.SearchDialog(spec);
					break;
				}
			}
			this.provider = provider;
			this.Window.FormClosed += new FormClosedEventHandler(this.Window_FormClosed);
		}
		private void Window_FormClosed(object sender, FormClosedEventArgs e) {
			FinishedHandler handler = this.Finished;
			if (handler != null) {
				// EventArgs is passed as null, so handlers must not read it.
				handler(this, null);
			}
		}
		private static ProviderBase[] Providers { get; set; }
		public static ProviderHost Open(string key, Guid uniqueId, Guid groupId, Guid personId, Guid contactId, Guid typeId, bool isRequired = false) {
			KeyFilter filter = new KeyFilter(null);
			filter.Key = key.Split(ProviderHost.KeySeparators)[0].ToLower();
			ProviderBase selected;
			// For listed product ids a new StandardProvider handles this key, not a shared
			// instance, and it then reads the key's second segment.
			if (Operators.CompareString(filter.Key, StringTable.bjn(), false) == 0 && Enumerable.Contains<long>(ProviderHost.StandardProductIds, global::AmaCore.CommonHelpers.GuidToLong(uniqueId))) {
				selected = new global::Integration.Providers.StandardProvider();
			} else {
				// First throws InvalidOperationException when no Key matches; IsSupported runs the
				// same test beforehand.
				selected = ProviderHost.Providers.First<ProviderBase>(filter.MatchesKey);
			}
			global::Dialogs2.ColumnSpec spec = selected.Build(key);
			spec.IsRequired = isRequired;
			// Replaces whatever IsHidden Build chose: the result is true only for KeyedProvider's
			// key.
			spec.IsHidden = (Operators.CompareString(filter.Key, StringTable.bjn(), false) == 0);
			ProviderHost host;
			if (spec != null) {
				// Copies the caller's five ids onto each source of the spec.
				global::Dialogs2.ListSource[] sources = spec.SourceList;
				int index = 0;
				while (index < sources.Length) {
					global::Dialogs2.ListSource source = sources[index];
					source.UniqueId = uniqueId;
					source.GroupId = groupId;
					source.PersonId = personId;
					source.TypeId = typeId;
					source.ContactId = contactId;
					checked {
						++index;
					}
				}
				host = new ProviderHost(spec, selected);
			} else {
				host = null;
			}
			return host;
		}
		public static bool IsSupported(string key) {
			KeyMatcher matcher;
			matcher = new KeyMatcher();
			matcher.Key = key.Split(ProviderHost.KeySeparators)[0].ToLower();
			// Uses the same lowercase first-segment, case-sensitive match as Open, so true means
			// Open's First call finds a provider.
			return ProviderHost.Providers.Count<ProviderBase>(matcher.MatchesKey) > 0;
		}
		private static long[] StandardProductIds { get; set; }

		internal sealed class KeyFilter {
			public string Key;
			public KeyFilter(KeyFilter other) {
				if (other != null) {
					this.Key = other.Key;
				}
			}
			/// <summary>
			/// Binary comparison, so Key must equal the already lowercased segment exactly.
			/// </summary>
			internal bool MatchesKey(ProviderBase provider) {
				return Operators.CompareString(provider.Key, this.Key, false) == 0;
			}
		}

		internal sealed class KeyMatcher {
			public string Key;
			internal bool MatchesKey(ProviderBase provider) {
				return Operators.CompareString(provider.Key, this.Key, false) == 0;
			}
		}
	}
}
