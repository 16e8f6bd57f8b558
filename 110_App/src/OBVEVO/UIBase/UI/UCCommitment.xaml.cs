/*
 * Wraps an editable ComboBox whose items are RowRecords built from the rows of
 * CreditorTableAccess.LoadAllCreditors, followed by one trailing enabled placeholder item.
 * Configure must run first, because it stores the fields and primaryOnly settings that every
 * RowRecord is built from and then triggers loading. initialItems keeps the full loaded set, so
 * typed text can filter the list through Search and a later non-typed change can restore it.
 * Choosing an enabled item opens a form from the ListSource; on OK the list reloads and the row
 * that is new since the previous load is selected, and otherwise the previous selection is
 * restored. isTextChanging, set by the preview input handlers, tells tbSearch_TextChanged whether
 * a text change came from typing.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using AppointmentSync;
using Dialogs2;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace OBVEVO.UIBase.UI
{
    [DesignerGenerated]
    [System.Runtime.InteropServices.ComVisible(true)]
    public partial class UCCommitment : UserControl
    {
        /// <summary>
        /// Captured after loading; restored whenever filtered results are shown again.
        /// </summary>
        private double dropDownOpenHeight;
        /// <summary>
        /// Records whether the preceding PreviewMouseDown opened the drop-down, so that the Click
        /// that follows keeps it open.
        /// </summary>
        private bool dropDownOpenWentOut;
        private string[] fields;
        private List<RowRecord> initialItems;

        /// <summary>
        /// The first reloaded item whose name was absent from the previous load; it is selected
        /// after the form returns OK and then cleared.
        /// </summary>
        private RowRecord initializationCommitment;
        /// <summary>
        /// True from a keystroke until the selection next handles a change; it separates typed
        /// edits from programmatic ones.
        /// </summary>
        private bool isTextChanging;
        /// <summary>
        /// -1 means nothing selected; this index is restored when the form is cancelled.
        /// </summary>
        private int lastSelectedIndex;
        private bool primaryOnly;
        private ListSource uccInitializationInfo;

        public UCCommitment()
        {
            initialItems = new List<RowRecord>();

            dropDownOpenWentOut = false;
            isTextChanging = false;
            initializationCommitment = null;
            lastSelectedIndex = -1;

            InitializeComponent();
        }

        public ComboBox GetSearchComboBox()
        {
            return SearchComboBox;
        }

        public void Configure(string[] fields, ListSource ucInfo, bool primaryOnly)
        {
            this.fields = fields;
            uccInitializationInfo = ucInfo;
            this.primaryOnly = primaryOnly;

            InitializeItemSource();
        }

        /// <summary>
        /// The match is exact and case-sensitive against each item's ToString; with no match the
        /// text stays set but the selection is unchanged.
        /// </summary>
        public void SelectItemByText(string text)
        {
            SearchComboBox.Text = text;
            var query = SearchComboBox.Items.Cast<object>().Where(c => SearchComboBox.Text == c.ToString()).Select(c => c);
            var commitment = (RowRecord)query.FirstOrDefault();
            if (commitment != null)
            {
                SearchComboBox.SelectedItem = commitment;
                SearchComboBox.IsDropDownOpen = false;
            }
        }

        private void InitializeItemSource()
        {
            var dataView = CreditorTableAccess.LoadAllCreditors().Tables[0].DefaultView;

            SearchComboBox.Items.Clear();
            foreach (DataRowView dr in dataView)
                AddItem(dr.Row);

            // initialItems still holds the previous load at this point, so this finds the first
            // row not seen before. On the first load the list is empty, so the first row is
            // chosen. If every name already existed, initializationCommitment keeps its current
            // value.
            foreach (RowRecord itemType in SearchComboBox.Items)
                if (initialItems.Where(f => HasSameName(f, itemType)).FirstOrDefault() == null)
                {
                    initializationCommitment = itemType;
                    break;
                }

            // Rebuilt only after the comparison above, which needed the old contents.
            initialItems.Clear();
            foreach (DataRowView dr in dataView)
                PushInitItem(dr.Row);

            // The placeholder must stay last, because Search and tbSearch_TextChanged drop the
            // last item and append a new one.
            AddItem();

            SearchComboBox.Focus();

            dropDownOpenHeight = SearchComboBox.MaxDropDownHeight;
        }

        internal static bool HasSameName(RowRecord initial, RowRecord cmp)
        {
            // CompareString with textCompare false is a binary, case-sensitive comparison; 0 means
            // equal.
            var flag = 0 == Operators.CompareString(initial.GetName(), cmp.GetName(), false);
            return flag;
        }

        /// <summary>
        /// Without a row it adds an empty RowRecord marked enabled, which is the placeholder; with
        /// a row it builds the item from the configured fields.
        /// </summary>
        private void AddItem(DataRow dr = null)
        {
            if (dr == null)
            {
                var commitment = new RowRecord();
                commitment.SetEnabled(true);
                SearchComboBox.Items.Add(commitment);
                return;
            }

            SearchComboBox.Items.Add(new RowRecord(dr, fields, primaryOnly));
        }

        private void PushInitItem(DataRow dr)
        {
            initialItems.Add(new RowRecord(dr, fields, primaryOnly));
        }

        private void Search()
        {
            // For example, " Ab " becomes "ab", so "Abc Ltd" is kept and "Xyz" is removed, unless
            // "Xyz" is enabled.
            var filter = Strings.Trim(SearchTextBox.Text.ToLower());

            foreach (RowRecord itemType in SearchComboBox.Items.Cast<object>().ToList())
            {
                if (!itemType.ToString().ToLower().Contains(filter) && !itemType.IsEnabled())
                    SearchComboBox.Items.Remove(itemType);
            }

            // Drops the last item, which is expected to be the placeholder; an empty list would
            // make this throw.
            SearchComboBox.Items.RemoveAt(SearchComboBox.Items.Count - 1);

            // Re-adds rows from the full set that match the filter and are not already present by
            // exact text, so deleting characters widens the list again.
            foreach (RowRecord previous in initialItems)
            {
                var flag = true;
                var query = SearchComboBox.Items.Cast<object>().Where(p => 0 == Operators.CompareString(p.ToString(), previous.ToString(), false)).Select(p => p);
                flag = null == query.FirstOrDefault();
                if (previous.ToString().ToLower().Contains(filter) && flag)
                    SearchComboBox.Items.Add(previous);
            }

            AddItem();
        }

        private void cbSearch_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (SearchComboBox.SelectedItem != null && ((RowRecord)SearchComboBox.SelectedItem).IsEnabled())
            {
                // Cleared so that the text change caused by this selection is not handled as
                // typing.
                isTextChanging = false;
                // If CreateForm returns null, the selection is simply accepted.
                var cb = uccInitializationInfo.CreateForm();
                if (cb != null)
                {
                    if (System.Windows.Forms.DialogResult.OK == cb.ShowDialog())
                    {
                        InitializeItemSource();
                        SearchComboBox.SelectedItem = initializationCommitment;
                        initializationCommitment = null;
                    }
                    else
                    {
                        // The return leaves lastSelectedIndex at the earlier value.
                        SearchComboBox.SelectedIndex = lastSelectedIndex;
                        return;
                    }
                }
            }

            lastSelectedIndex = SearchComboBox.SelectedIndex;
        }

        private void cbSearch_Click(object sender, RoutedEventArgs e)
        {
            // Keeps the drop-down open only if PreviewMouseDown has just opened it, and otherwise
            // closes it.
            SearchComboBox.IsDropDownOpen = dropDownOpenWentOut;
        }

        private void cbSearch_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            if (!SearchComboBox.IsDropDownOpen && SearchComboBox.Items.Count > 0)
            {
                SearchComboBox.IsDropDownOpen = true;
                dropDownOpenWentOut = true;
            }
            else
            {
                dropDownOpenWentOut = false;
            }
        }

        private void CBSearch_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            isTextChanging = true;
        }

        private void CBSearch_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            // Back and Delete raise no PreviewTextInput, so they are flagged here instead.
            if (e.Key == Key.Back || e.Key == Key.Delete) isTextChanging = true;
        }

        private void tbSearch_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (isTextChanging)
            {
                // Once the typed text no longer equals the selected item's text, the selection is
                // cleared so that Search runs.
                if (SearchComboBox.SelectedItem != null)
                    if (0 != Operators.CompareString(SearchComboBox.SelectedItem.ToString(), SearchTextBox.Text, false))
                        SearchComboBox.SelectedIndex = -1;
                if (SearchComboBox.SelectedItem == null) Search();

                if (0 == SearchComboBox.Items.Count)
                {
                    // With no matches, the drop-down height shrinks to the control's own height.
                    SearchComboBox.MaxDropDownHeight = SearchComboBox.ActualHeight;
                }
                else
                {
                    SearchComboBox.MaxDropDownHeight = dropDownOpenHeight;
                    if (!SearchComboBox.IsDropDownOpen) SearchComboBox.IsDropDownOpen = true;
                }
            }
            else if (SearchComboBox.Items.Count > 0 && SearchComboBox.Items.Count < initialItems.Count)
            {
                // A non-typed change while the list is filtered rebuilds the full list: it drops
                // the placeholder, re-adds the missing rows and then appends a fresh placeholder.
                SearchComboBox.Items.RemoveAt(SearchComboBox.Items.Count - 1);

                foreach (RowRecord i in initialItems)
                {
                    RowRecord r;
                    r = i;
                    var query = SearchComboBox.Items.Cast<object>().Where(p => 0 == Operators.CompareString(p.ToString(), r.ToString(), false)).Select(p => p);
                    if (null == query.FirstOrDefault()) SearchComboBox.Items.Add(r);
                }

                AddItem();
            }

            // PART_EditableTextBox is the editable ComboBox's template text box; moving the caret
            // to the end lets further typing append to the text.
            var textBox = SearchComboBox.Template.FindName("PART_EditableTextBox", SearchComboBox) as TextBox;
            if (null != textBox)
            {
                textBox.Focus();
                textBox.SelectionStart = textBox.Text.Length;
            }
        }
    }
}
