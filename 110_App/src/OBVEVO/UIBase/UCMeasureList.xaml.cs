/*
 * Shows measures as UCMeasureItem rows in a ListBox, with a sort combo box and a search box, and
 * passes row actions on as its own events. LoadMeasures registers handlers on the UCMeasureItem
 * and UCMeasureMailIn types, keeps the MeasureInfo objects for lookup by number, and builds one
 * row per entry. RefreshMeasures rebuilds the rows from a new BindingSource. Resort orders the
 * full and visible row lists, numbers the rows and binds the visible list; MakeSearch refills the
 * visible list from the full one.
 */
using Microsoft.VisualBasic.CompilerServices;
using App.Resources;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;

namespace OBVEVO.UIBase {
    [DesignerGenerated]
    [ComVisible(true)]
    public partial class UCMeasureList : UserControl {
        public UCMeasureList() {
            InitializeComponent();
        }
        #region "Events"
        public delegate void NewMeasureHandler();
        /// <summary>
        /// Each event is private and can only be joined or left through the Add/Remove pair that
        /// follows it, so outside code can never raise it.
        /// </summary>
        private event NewMeasureHandler NewMeasure;

        public void AddNewMeasureHandler(NewMeasureHandler Value) {
            NewMeasure += Value;
        }

        public void RemoveNewMeasureHandler(NewMeasureHandler Value) {
            NewMeasure -= Value;
        }

        public delegate void MeasureSelectedHandler(MeasureInfo item);
        private event MeasureSelectedHandler MeasureSelected;

        public void AddMeasureSelectedHandler(MeasureSelectedHandler Value) {
            MeasureSelected += Value;
        }

        public void RemoveMeasureSelectedHandler(MeasureSelectedHandler Value) {
            MeasureSelected -= Value;
        }

        public delegate void MeasureEditedHandler(MeasureInfo item);
        private event MeasureEditedHandler MeasureEdited;

        public void AddMeasureEditedHandler(MeasureEditedHandler Value) {
            MeasureEdited += Value;
        }

        public void RemoveMeasureEditedHandler(MeasureEditedHandler Value) {
            MeasureEdited -= Value;
        }

        public delegate void MeasureDeletedHandler(MeasureInfo item);
        private event MeasureDeletedHandler MeasureDeleted;

        public void AddMeasureDeletedHandler(MeasureDeletedHandler Value) {
            MeasureDeleted += Value;
        }

        public void RemoveMeasureDeletedHandler(MeasureDeletedHandler Value) {
            MeasureDeleted -= Value;
        }

        public delegate void MeasureOpenedHandler(Guid id);
        private event MeasureOpenedHandler MeasureOpened;

        public void AddMeasureOpenedHandler(MeasureOpenedHandler Value) {
            MeasureOpened += Value;
        }

        public void RemoveMeasureOpenedHandler(MeasureOpenedHandler Value) {
            MeasureOpened -= Value;
        }

        public delegate void MeasureUpdatedHandler(Guid id);
        private event MeasureUpdatedHandler MeasureUpdated;

        public void AddMeasureUpdatedHandler(MeasureUpdatedHandler Value) {
            MeasureUpdated += Value;
        }

        public void RemoveMeasureUpdatedHandler(MeasureUpdatedHandler Value) {
            MeasureUpdated -= Value;
        }

        public delegate void MeasureClosedHandler(Guid id);
        private event MeasureClosedHandler MeasureClosed;

        public void AddMeasureClosedHandler(MeasureClosedHandler Value) {
            MeasureClosed += Value;
        }

        public void RemoveMeasureClosedHandler(MeasureClosedHandler Value) {
            MeasureClosed -= Value;
        }

        #endregion
        /// <summary>
        /// _ShownItems holds every row in the current sort order; _AdditionalItems holds the rows
        /// bound to the list box, which is either all of them or only those matching the search
        /// text.
        /// </summary>
        private List<UCMeasureItem> _ShownItems;
        private List<UCMeasureItem> _AdditionalItems;
        /// <summary>
        /// Selected index of cbMeasureSort, 0 to 3, which picks the sort key used in Resort.
        /// </summary>
        private int _CurrentSortID;
        /// <summary>
        /// The MeasureInfo objects behind the rows, searched by Номер when a row reports an int id.
        /// </summary>
        private List<MeasureInfo> _Measures;

        /// <summary>
        /// Every entry of actionSeeds must be a MeasureInfo, because the list cast and the per-row
        /// cast both throw otherwise.
        /// </summary>
        public void LoadMeasures(System.Windows.Forms.BindingSource actionSeeds) {
            SubscribeItemEvents();
            _Measures = new List<MeasureInfo>();
            // An empty source skips the cast and leaves _Measures empty.
            if (actionSeeds.Count > 0) {
                _Measures.AddRange((IEnumerable<MeasureInfo>)actionSeeds.List);
            }

            _ShownItems = new List<UCMeasureItem>();
            var enumerator = actionSeeds.GetEnumerator();
            while (enumerator.MoveNext()) {
                object objectValue = RuntimeHelpers.GetObjectValue(enumerator.Current);
                var oItem = new UCMeasureItem();
                oItem.LoadMeasure((MeasureInfo)objectValue);
                _ShownItems.Add(oItem);
            }

            lbMeasureList.ItemsSource = _ShownItems;
            // Both fields refer to the same list instance here, until Resort replaces them with
            // the new lists built by ToList.
            _AdditionalItems = _ShownItems;
            cbMeasureSort.Items.Add(StringTable.Bnz());
            cbMeasureSort.Items.Add(StringTable.BOA());
            cbMeasureSort.Items.Add(StringTable.BOa());
            cbMeasureSort.Items.Add(StringTable.BOB());
            _CurrentSortID = 0;
            // Starts on the first entry, sort 0, which orders rows by measure type.
            cbMeasureSort.SelectedIndex = _CurrentSortID;
        }

        private void btnNewMeasure_Click(object sender, RoutedEventArgs e) {
            // Copying the event to a local before the null check means the invoked delegate cannot
            // become null between the test and the call.
            NewMeasureHandler newMeasureEvent = NewMeasure;
            if (newMeasureEvent != null)
                newMeasureEvent();
        }

        private void actionItem_OpenActionItemClick(int actionId) {
            // First throws InvalidOperationException if no stored measure has this Номер, for
            // example after the list was refreshed without it.
            var ActionTitle = _Measures.First((MeasureInfo x) => x.Номер == actionId);
            MeasureSelectedHandler measureSelectedEvent = MeasureSelected;
            if (measureSelectedEvent != null)
                measureSelectedEvent(ActionTitle);
        }

        private void actionItem_BtnMailInClick(int actionId) {
            var ActionTitle = _Measures.First((MeasureInfo x) => x.Номер == actionId);
            MeasureEditedHandler measureEditedEvent = MeasureEdited;
            if (measureEditedEvent != null)
                measureEditedEvent(ActionTitle);
        }

        /// <summary>
        /// Unlike the two int-based handlers, the Guid handlers pass the id on unchanged and do not
        /// look anything up in _Measures.
        /// </summary>
        private void actionItem_SelectActionItemClick(Guid actionId) {
            MeasureOpenedHandler measureOpenedEvent = MeasureOpened;
            if (measureOpenedEvent != null)
                measureOpenedEvent(actionId);
        }

        private void actionItem_NoActionItemClick(Guid actionId) {
            MeasureUpdatedHandler measureUpdatedEvent = MeasureUpdated;
            if (measureUpdatedEvent != null)
                measureUpdatedEvent(actionId);
        }

        private void actionItem_DeleteActionItemClick(Guid ActionId) {
            MeasureClosedHandler measureClosedEvent = MeasureClosed;
            if (measureClosedEvent != null)
                measureClosedEvent(ActionId);
        }

        /// <summary>
        /// LoadMeasures must have run first, since this method clears the lists it creates and
        /// would otherwise hit null fields.
        /// </summary>
        public void RefreshMeasures(System.Windows.Forms.BindingSource actionSeeds) {
            _ShownItems.Clear();
            _AdditionalItems.Clear();
            _Measures.Clear();
            if (actionSeeds.Count > 0) {
                _Measures.AddRange((IEnumerable<MeasureInfo>)actionSeeds.List);
            }

            var enumerator = actionSeeds.GetEnumerator();
            while (enumerator.MoveNext()) {
                object objectValue = RuntimeHelpers.GetObjectValue(enumerator.Current);
                var oItem = new UCMeasureItem();
                oItem.LoadMeasure((MeasureInfo)objectValue);
                _ShownItems.Add(oItem);
                // Each new row gets a layout pass before it is bound.
                oItem.UpdateLayout();
            }

            // A new list object is bound so the ItemsSource reference changes and the list box
            // rebinds to the rebuilt rows.
            var new_source = new List<UCMeasureItem>();
            new_source.AddRange(_ShownItems);
            lbMeasureList.ItemsSource = new_source;
            _AdditionalItems.AddRange(_ShownItems);
            // Resort reapplies the current sort and numbering, then a non-empty search box filters
            // the visible list again.
            Resort();
            if (!string.IsNullOrEmpty(tbSelect.Text)) {
                MakeSearch();
            }
        }

        private void cbMeasureSort_SelectionChanged(object sender, SelectionChangedEventArgs e) {
            _CurrentSortID = cbMeasureSort.SelectedIndex;
            Resort();
        }

        /// <summary>
        /// Both lists are sorted with the same key so the filtered view keeps the full list's
        /// order; OrderBy is stable, so rows with equal keys keep their previous relative order.
        /// </summary>
        private void Resort() {
            int CurrentSortID = _CurrentSortID;
            switch (CurrentSortID) {
                case 0: {
                        _ShownItems = _ShownItems.OrderBy((UCMeasureItem x) => x.GetMeasureType()).ToList();
                        _AdditionalItems = _AdditionalItems.OrderBy((UCMeasureItem x) => x.GetMeasureType()).ToList();
                        break;
                    }
                case 1: {
                        _ShownItems = resort_by_datetime(_ShownItems);
                        _AdditionalItems = resort_by_datetime(_AdditionalItems);
                        break;
                    }
                case 2: {
                        _ShownItems = _ShownItems.OrderBy((UCMeasureItem x) => x.GetAcceptedMeasure()).ToList();
                        _AdditionalItems = _AdditionalItems.OrderBy((UCMeasureItem x) => x.GetAcceptedMeasure()).ToList();
                        break;
                    }
                case 3: {
                        _ShownItems = _ShownItems.OrderBy((UCMeasureItem x) => x.GetMeasureResult()).ToList();
                        _AdditionalItems = _AdditionalItems.OrderBy((UCMeasureItem x) => x.GetMeasureResult()).ToList();
                        break;
                    }
            }

            // Rows are numbered from 1 in _ShownItems order, so the third row gets the aas text
            // followed by 3, and a row keeps its full-list number while a search hides others.
            int g = 1;
            var enumerator = _ShownItems.GetEnumerator();
            while (enumerator.MoveNext()) {
                enumerator.Current.SetRecipientTitle(StringTable.aas() + g.ToString());
                g = checked(g + 1);
            }

            // An index outside 0 to 3, such as -1 with no selection, leaves both lists unsorted
            // but still renumbers and rebinds.
            lbMeasureList.ItemsSource = _AdditionalItems;
        }

        /// <summary>
        /// Returns undated rows first, ordered by type, then dated rows by date with type breaking
        /// ties; for rows U2 and U1 with no date (types 2 and 1) and D with a date, the result is
        /// U1, U2, D.
        /// </summary>
        private List<UCMeasureItem> resort_by_datetime(List<UCMeasureItem> source_list) {
            var undated = source_list.Where((x) => string.IsNullOrEmpty(x.GetMeasureDate())).OrderBy((UCMeasureItem x) => x.GetMeasureType()).ToList();
            // Conversions.ToDate throws InvalidCastException when a date string cannot be parsed,
            // which would abort the whole sort.
            var dated = source_list.Where((x) => !string.IsNullOrEmpty(x.GetMeasureDate())).OrderBy((x) => Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(x.GetMeasureDate())).ThenBy((UCMeasureItem x) => x.GetMeasureType()).ToList();
            var _ret_val = new List<UCMeasureItem>();
            _ret_val.AddRange(undated);
            _ret_val.AddRange(dated);
            return _ret_val;
        }

        private void tbSelect_TextChanged(object sender, TextChangedEventArgs e) {
            MakeSearch();
        }


        /// <summary>
        /// Rebuilds _AdditionalItems in place from _ShownItems, so the filtered list keeps the
        /// current sort order.
        /// </summary>
        private void MakeSearch() {
            _AdditionalItems.Clear();
            // Lower-casing both the search text and the compared fields makes the match
            // case-insensitive.
            string search_text = tbSelect.Text.ToLower();
            if (string.IsNullOrEmpty(search_text)) {
                _AdditionalItems.AddRange(_ShownItems);
                lbMeasureList.ItemsSource = _AdditionalItems;
                // The same plain List instance may already be the ItemsSource, and List raises no
                // change notifications, so Refresh is needed for the list box to show the new
                // contents.
                lbMeasureList.Items.Refresh();
                lbMeasureList.UpdateLayout();
                return;
            }

            var enumerator = _ShownItems.GetEnumerator();
            while (enumerator.MoveNext()) {
                UCMeasureItem item = enumerator.Current;
                // A row matches on its accepted measure or result text, or on its recipient name
                // only when it comes from records and has a recipient; the short-circuit skips
                // GetRecipientName in other cases.
                if (item.GetAcceptedMeasure().ToLower().Contains(search_text) || item.GetMeasureResult().ToLower().Contains(search_text) || (item.GetFromRecords() && !item.GetNoRecipient() && item.GetRecipientName().ToLower().Contains(search_text))) {
                    _AdditionalItems.Add(item);
                }
            }

            lbMeasureList.ItemsSource = _AdditionalItems;
            lbMeasureList.Items.Refresh();
            lbMeasureList.UpdateLayout();
        }

        public void FocusList() {
            lbMeasureList.Focus();
        }

        /// <summary>
        /// Handlers are registered through static methods on the UCMeasureItem and UCMeasureMailIn
        /// types, not on the row instances built here, and LoadMeasures calls this on every load.
        /// </summary>
        public void SubscribeItemEvents() {
            UCMeasureItem.AddEditRequested(new UCMeasureItem.EditRequestedHandler(actionItem_OpenActionItemClick));
            UCMeasureItem.AddDeleteRequested(new UCMeasureItem.DeleteRequestedHandler(actionItem_DeleteActionItemClick));
            UCMeasureItem.AddMailOutRequested(new UCMeasureItem.MailOutRequestedHandler(actionItem_SelectActionItemClick));
            UCMeasureItem.AddMailInRequested(new UCMeasureItem.MailInRequestedHandler(actionItem_NoActionItemClick));
            UCMeasureMailIn.AddMailInIdHandler(new UCMeasureMailIn.MailInIdHandler(actionItem_BtnMailInClick));
        }

        /// <summary>
        /// Mirrors the five registrations above, building new delegates with the same target method
        /// for each removal.
        /// </summary>
        public void UnsubscribeItemEvents() {
            UCMeasureItem.RemoveEditRequested(new UCMeasureItem.EditRequestedHandler(actionItem_OpenActionItemClick));
            UCMeasureItem.RemoveDeleteRequested(new UCMeasureItem.DeleteRequestedHandler(actionItem_DeleteActionItemClick));
            UCMeasureItem.RemoveMailOutRequested(new UCMeasureItem.MailOutRequestedHandler(actionItem_SelectActionItemClick));
            UCMeasureItem.RemoveMailInRequested(new UCMeasureItem.MailInRequestedHandler(actionItem_NoActionItemClick));
            UCMeasureMailIn.RemoveMailInIdHandler(new UCMeasureMailIn.MailInIdHandler(actionItem_BtnMailInClick));
        }
    }
}
