/*
 * Holds mutable selection and printing state as public fields. The constructor creates each
 * collection and the dataset, so none of them starts null.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using OBVEVO.Domain.CreditorMeetings.Document;

namespace Reports {
	[ComVisible(true)]
	public class SelectionState {
		public global::CreditorRegistry.InternalDataSet Data;
		public ArrayList PendingItems;
		public ArrayList SelectedItems;
		public ArrayList ExcludedItems;
		public List<Guid> SelectedIds;
		public List<Guid> ExcludedIds;
		public int SelectedIndex;
		public int FocusIndex;
		public ArrayList ChangedItems;
		public ArrayList RemovedItems;
		public int PageNumber;
		public List<Guid> PrintedIds;
		public List<PrintMemberInfo> PrintMembers;
		public IList Entries;
		public SelectionState() {
			this.Data = new global::CreditorRegistry.InternalDataSet();
			this.PendingItems = new ArrayList();
			this.SelectedItems = new ArrayList();
			this.ExcludedItems = new ArrayList();
			this.SelectedIds = new List<Guid>();
			this.ExcludedIds = new List<Guid>();
			this.ChangedItems = new ArrayList();
			this.RemovedItems = new ArrayList();
			this.PrintedIds = new List<Guid>();
			this.PrintMembers = new List<PrintMemberInfo>();
		}
		/// <summary>
		/// Clears the pending, selected, changed, removed and excluded lists and sets both indexes
		/// to -1. Data, PageNumber, the Guid lists, PrintMembers and Entries keep their contents.
		/// </summary>
		public void Reset() {
			this.PendingItems.Clear();
			this.SelectedItems.Clear();
			this.ChangedItems.Clear();
			this.RemovedItems.Clear();
			// ExcludedItems may be null here; the other cleared lists are dereferenced directly.
			if (this.ExcludedItems != null) {
				this.ExcludedItems.Clear();
			}
			this.SelectedIndex = -1;
			this.FocusIndex = -1;
		}
	}
}
