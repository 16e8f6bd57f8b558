/*
 * Reconciles the exposure objects held locally for a procedure with the digests kept by the
 * exposure service, walking both lists in ID order at once like a merge join. Remote digests are
 * paged in lazily, and each pair of current items is handled as local only, remote only or present
 * on both sides. IDs to load, IDs to delete and document changes pile up in instance fields until
 * Flush sends them, either at a batch limit or once at the end of Synchronize.
 */
using System;
using System.Collections.Generic;
using App.Browser;
using gartaro.datamart;

namespace App.Bridge
{
	public class ExposureSyncer
	{
		#region declare

		public delegate void ProgressHandler(int p0);

		public delegate void CountHandler(int p0, int p1);

		public delegate void TotalHandler(int p0, int p1);

		public delegate void ItemsReadyHandler(List<ОбъектКМ_для_экспозиции> p0, List<string> p1);

		public delegate void DocumentLoadedHandler(Документ_для_экспозиции_на_загрузку p0);

		public delegate void DocumentsFoundHandler(string p0, List<string> p1);

		public delegate void ItemSavedHandler();

		public delegate void BatchCompletedHandler();

		/// <summary>
		/// Document differences for one object: removedDocuments holds names found only locally,
		/// which FlushDocuments builds and uploads one at a time, and addedDocuments holds names
		/// found only remotely, which it passes to AttachFiles.
		/// </summary>
		private class ChangeSet
		{
			internal string ItemId;

			internal List<string> addedDocuments;

			internal List<string> removedDocuments;
		}

		#endregion

		#region define event

		public event ProgressHandler ProgressChanged;

		public event CountHandler CountChanged;

		public event TotalHandler TotalChanged;

		public event ItemsReadyHandler ItemsReady;

		public event DocumentLoadedHandler DocumentLoaded;

		public event ItemSavedHandler ItemSaved;

		public event DocumentsFoundHandler DocumentsFound;

		public event BatchCompletedHandler BatchCompleted;

		#endregion

		/// <summary>
		/// These three match the sign convention of string.Compare, so the sign of its result can
		/// be used as the switch case.
		/// </summary>
		private const int RemoteOnly = 1;

		private const int LocalOnly = -1;

		private const int BothPresent = 0;

		private Процедура_над_должником procedure;

		private string procedureId;

		private IObjectLookup lookup;

		/// <summary>
		/// IDs of local objects to build and upload on the next Flush; reaching 100 entries
		/// triggers a flush.
		/// </summary>
		private List<string> pendingIds = new List<string>();

		/// <summary>
		/// Batch sent by Flush: deletions go in directly, while its object list is filled from
		/// pendingIds only at flush time; it is cleared and reused after each upload.
		/// </summary>
		private gartaro.datamart.Имущество_для_экспозиции pendingProperty = new gartaro.datamart.Имущество_для_экспозиции();

		private IExposureService service;

		/// <summary>
		/// Queued document changes, emptied by every FlushDocuments call whether or not each entry
		/// was sent.
		/// </summary>
		private List<ChangeSet> changes = new List<ChangeSet>();

		/// <summary>
		/// Merge cursors; localCurrent and remoteCurrent hold their current items, and null means
		/// that side is exhausted.
		/// </summary>
		private IEnumerator<ОбъектКМ_для_экспозиции_digest> localItems;

		private ОбъектКМ_для_экспозиции_digest localCurrent;

		private IEnumerator<ОбъектКМ_для_экспозиции_digest> remoteItems;

		private ОбъектКМ_для_экспозиции_digest remoteCurrent;

		public ExposureSyncer(IObjectLookup objectLookup, IExposureService exposureService)
		{
			lookup = objectLookup;
			service = exposureService;
		}

		public void Synchronize(Процедура_над_должником source)
		{
			procedure = source;
			// Items pair up correctly only when both sequences yield IDs in the same ascending
			// string.Compare order; otherwise matching IDs miss each other and turn into a load
			// plus a deletion.
			localItems = lookup.EnumerateObjects(procedure);
			remoteItems = EnumerateRemote(service, procedure);
			AdvanceLocal();
			// The first AdvanceRemote runs the iterator to its first yield, which loads page one
			// and sets procedureId, so it has to come before any Flush.
			AdvanceRemote();
			// Each ProcessPair call advances at least one non-null cursor, so the loop ends once
			// both are null.
			while (localCurrent != null || remoteCurrent != null)
			{
				ProcessPair(localCurrent, remoteCurrent);
			}
			// Sends what is left below the limits; with no objects or deletions pending it still
			// flushes the queued document changes.
			Flush(pendingProperty, service);
		}

		/// <summary>
		/// Pages remote digests 100 at a time, passing the last ID seen as the key for the next
		/// page, and sets procedureId from the first page. It stops on an empty page or once the
		/// yield count equals total_count: a total of 250 reads pages of 100, 100 and 50 and stops
		/// without a fourth request.
		/// </summary>
		private IEnumerator<ОбъектКМ_для_экспозиции_digest> EnumerateRemote(IExposureService exposureService, Процедура_над_должником source)
		{
			Имущество_для_экспозиции_digest имущество_для_экспозиции_digest = LoadDigest(exposureService, source);
			procedureId = имущество_для_экспозиции_digest.id_MProcedure;
			int total_count = имущество_для_экспозиции_digest.total_count;
			int num = 0;
			while (имущество_для_экспозиции_digest.portion.Count != 0)
			{
				string nextKey = null;
				foreach (ОбъектКМ_для_экспозиции_digest item in имущество_для_экспозиции_digest.portion)
				{
					yield return item;
					num++;
					nextKey = item.ID_Object;
				}
				if (num == total_count)
				{
					break;
				}
				имущество_для_экспозиции_digest = LoadDigest(exposureService, source, nextKey);
			}
		}

		private Имущество_для_экспозиции_digest LoadDigest(IExposureService exposureService, Процедура_над_должником source, string afterId = null)
		{
			// Raised with the constant 100 before each request, whatever number of items comes
			// back.
			this.ProgressChanged?.Invoke(100);
			Имущество_для_экспозиции_digest результат = exposureService.GetPropertyDigest(source, afterId, 100);
			this.CountChanged?.Invoke(результат.total_count, результат.portion.Count);
			return результат;
		}

		private static void Advance(IEnumerator<ОбъектКМ_для_экспозиции_digest> enumerator, out ОбъектКМ_для_экспозиции_digest current)
		{
			current = (enumerator.MoveNext() ? enumerator.Current : null);
		}

		private void AdvanceLocal()
		{
			Advance(localItems, out localCurrent);
		}

		private void AdvanceRemote()
		{
			Advance(remoteItems, out remoteCurrent);
		}

		private void ProcessPair(ОбъектКМ_для_экспозиции_digest local, ОбъектКМ_для_экспозиции_digest remote)
		{
			// A null side forces the other side's case; otherwise the sign of the ID comparison
			// picks it. With local "A" and remote "B" the result is negative, so "A" is handled as
			// local only and "B" waits for the next pair.
			int comparison = local == null ? RemoteOnly : (remote == null ? LocalOnly : Math.Sign(string.Compare(local.ID_Object, remote.ID_Object)));
			switch (comparison)
			{
				case LocalOnly:
					MarkForLoad(local);
					CollectDocuments(local);
					AdvanceLocal();
					break;
				case RemoteOnly:
					MarkForDeletion(remote);
					AdvanceRemote();
					break;
				case BothPresent:
					// A differing md5 queues the object for reload; documents are compared whether
					// or not the hashes match.
					if (local.md5 != remote.md5)
					{
						MarkForLoad(local);
					}
					CompareDocuments(local, remote);
					AdvanceLocal();
					AdvanceRemote();
					break;
			}
		}

		/// <summary>
		/// Compares attachments by file name: local a and b against remote b and c give
		/// removedDocuments [a] and addedDocuments [c]. When both lists stay null, no change set is
		/// queued.
		/// </summary>
		private void CompareDocuments(ОбъектКМ_для_экспозиции_digest local, ОбъектКМ_для_экспозиции_digest remote)
		{
			Dictionary<string, Документ_к_ОбъектуКМ> remoteDocuments = new Dictionary<string, Документ_к_ОбъектуКМ>();
			if (remote.Документы != null)
			foreach (Документ_к_ОбъектуКМ document in remote.Документы)
			{
				remoteDocuments[document.filename] = document;
			}
			List<string> localOnly = null;
			Dictionary<string, Документ_к_ОбъектуКМ> localDocuments = new Dictionary<string, Документ_к_ОбъектуКМ>();
			if (local.Документы != null)
			foreach (Документ_к_ОбъектуКМ document in local.Документы)
			{
				localDocuments[document.filename] = document;
				if (remoteDocuments.ContainsKey(document.filename))
				{
					continue;
				}
				localOnly = ((localOnly != null) ? localOnly : new List<string>());
				localOnly.Add(document.filename);
			}
			List<string> remoteOnly = null;
			if (remote.Документы != null)
			foreach (Документ_к_ОбъектуКМ document in remote.Документы)
			{
				if (localDocuments.ContainsKey(document.filename))
				{
					continue;
				}
				remoteOnly = ((remoteOnly != null) ? remoteOnly : new List<string>());
				remoteOnly.Add(document.filename);
			}
			if (localOnly == null && remoteOnly == null)
			{
				return;
			}
			ChangeSet item = new ChangeSet
			{
				ItemId = local.ID_Object,
				removedDocuments = localOnly,
				addedDocuments = remoteOnly
			};
			changes.Add(item);
		}

		private void MarkForDeletion(ОбъектКМ_для_экспозиции_digest item)
		{
			pendingProperty.ID_Object_ОбъектовКМ_для_удаления.Add(item.ID_Object);
			FlushIfFull(pendingProperty, service);
		}

		private Процедура_над_должником GetProcedure()
		{
			return procedure;
		}

		private void MarkForLoad(ОбъектКМ_для_экспозиции_digest item)
		{
			pendingIds.Add(item.ID_Object);
			FlushIfFull(pendingProperty, service);
		}

		private void CollectDocuments(ОбъектКМ_для_экспозиции_digest item)
		{
			// Every file of a new local object goes into removedDocuments, so FlushDocuments
			// uploads each; an object with no document list queues nothing, though the limit check
			// still runs.
			if (item.Документы != null)
			{
				List<string> list = new List<string>();
				foreach (Документ_к_ОбъектуКМ document in item.Документы)
				{
					list.Add(document.filename);
				}
				ChangeSet change = new ChangeSet
				{
					ItemId = item.ID_Object,
					removedDocuments = list
				};
				changes.Add(change);
			}
			FlushIfFull(pendingProperty, service);
		}

		private void Flush(gartaro.datamart.Имущество_для_экспозиции property, IExposureService exposureService)
		{
			if (pendingIds.Count <= 0 && property.ОбъектыКМ.Count <= 0 && property.ID_Object_ОбъектовКМ_для_удаления.Count <= 0)
			{
				FlushDocuments(property, exposureService);
				return;
			}
			IExposureBuilder builder;
			// A builder creates all pending objects in one call and replaces the list; without
			// one, each ID is looked up and appended in turn.
			if (pendingIds.Count > 0 && (builder = lookup as IExposureBuilder) != null)
			{
				property.ОбъектыКМ = builder.BuildObjects(GetProcedure(), pendingIds);
			}
			else
			{
				if (pendingIds.Count > 0)
				{
					foreach (string item in pendingIds)
					{
						ОбъектКМ_для_экспозиции found = lookup.FindObject(GetProcedure(), item);
						property.ОбъектыКМ.Add(found);
					}
				}
			}
			this.TotalChanged?.Invoke(property.ОбъектыКМ.Count, property.ID_Object_ОбъектовКМ_для_удаления.Count);
			exposureService.UploadProperty(procedureId, property);
			this.ItemsReady?.Invoke(property.ОбъектыКМ, property.ID_Object_ОбъектовКМ_для_удаления);
			property.Clear();
			pendingIds.Clear();
			// Runs after UploadProperty, so document uploads for this batch follow the objects
			// they belong to.
			FlushDocuments(property, exposureService);
		}

		private void FlushDocuments(gartaro.datamart.Имущество_для_экспозиции property, IExposureService exposureService)
		{
			if (0 < changes.Count)
			{
				IExposureBuilder builder;
				foreach (ChangeSet item in changes)
				{
					if (item.addedDocuments != null && 0 < item.addedDocuments.Count)
					{
						this.DocumentsFound?.Invoke(item.ItemId, item.addedDocuments);
						exposureService.AttachFiles(procedureId, item.ItemId, item.addedDocuments);
						this.BatchCompleted?.Invoke();
					}
					// Local-only files are uploaded only when the lookup is a builder; otherwise
					// the Clear below drops them.
					if ((builder = lookup as IExposureBuilder) != null && item.removedDocuments != null && 0 < item.removedDocuments.Count)
					{
						foreach (string fileName in item.removedDocuments)
						{
							Документ_для_экспозиции_на_загрузку документ_для_экспозиции_на_загрузку = builder.BuildDocument(procedure, item.ItemId, fileName);
							this.DocumentLoaded?.Invoke(документ_для_экспозиции_на_загрузку);
							exposureService.UploadDocument(procedureId, документ_для_экспозиции_на_загрузку);
							this.ItemSaved?.Invoke();
						}
					}
				}
			}
			changes.Clear();
		}

		private void FlushIfFull(gartaro.datamart.Имущество_для_экспозиции property, IExposureService exposureService)
		{
			int count = property.ID_Object_ОбъектовКМ_для_удаления.Count;
			int count2 = pendingIds.Count;
			// Either queue reaching its limit triggers a full flush, for example the tenth
			// deletion or the hundredth pending load.
			if (10 <= count || 100 <= count2)
			{
				Flush(property, exposureService);
			}
		}
	}
}
