/*
 * Turns an editable WPF ComboBox into a type-to-filter box. Key handlers record the typed text in
 * s_oldText. FilterItems, hooked onto the default collection view of ItemsSource, then shows only
 * items whose value at SearchText contains that text, ignoring case. Tab and Return close the list
 * and clear the filter, Escape restores the last typed text with no selection, and losing focus
 * clears the filter and shows the selected item again.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Input;
using System.Windows.Data;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Resources.Controls
{
    public class FilteredComboBox : ComboBox
    {
        /// <summary>
        /// Text as it stood after the previous key-down, compared on key-up to detect typing.
        /// </summary>
        string s_curText = string.Empty;
        /// <summary>
        /// The active filter text; when it is empty, every non-null item passes.
        /// </summary>
        string s_oldText = string.Empty;

        public FilteredComboBox()
        {
            // turn off native auto complete feature
            this.IsTextSearchEnabled = false;
            IsEditable = true;
        }

        /// <summary>
        /// Registered under the name FilterMemberPath; holds a dot-separated property path read by
        /// GetPropertyValue.
        /// </summary>
        public static readonly DependencyProperty SearchTextProperty =
                DependencyProperty.Register("FilterMemberPath", typeof(string), typeof(FilteredComboBox), new PropertyMetadata(null));

        public string SearchText
        {
            get { return (string)this.GetValue(SearchTextProperty); }
            set { this.SetValue(SearchTextProperty, value); }
        }

        protected TextBox EditableTextBox
        {
            // Null until the template is applied.
            get { return this.GetTemplateChild("PART_EditableTextBox") as TextBox; }
        }

        /// <summary>
        /// The default view is shared by every binding to the same collection, so the filter
        /// applies there too; the handler moves from the old source's view to the new one.
        /// </summary>
        protected override void OnItemsSourceChanged(IEnumerable oldValue, IEnumerable newValue)
        {
            if (newValue != null)
            {
                ICollectionView view = CollectionViewSource.GetDefaultView(newValue);
                view.Filter += this.FilterItems;
            }

            if (oldValue != null)
            {
                ICollectionView view = CollectionViewSource.GetDefaultView(oldValue);
                view.Filter -= this.FilterItems;
            }

            base.OnItemsSourceChanged(oldValue, newValue);
        }


        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            // These keys skip the base handler.
            if (e.Key == Key.Tab || e.Key == Key.Return)
            {
                this.IsDropDownOpen = false;
            }
            else if (e.Key == Key.Escape)
            {
                this.IsDropDownOpen = false;
                SelectedIndex = -1;
                this.Text = s_oldText;
            }
            else
            {
                if (e.Key == Key.Down)
                {
                    this.IsDropDownOpen = true;
                }
                base.OnPreviewKeyDown(e);
            }

            s_curText = this.Text;
        }


        protected override void OnKeyUp(KeyEventArgs e)
        {
            // Arrow keys only move through the list, so the filter is left unchanged.
            if (e.Key == Key.Up || e.Key == Key.Down)
            {
                return;
            }

            if (e.Key == Key.Tab || e.Key == Key.Return)
            {
                this.HideDropDown();
                return;
            }

            if (this.Text != this.s_curText)
            {
                // Clearing SelectedItem may change Text, so the typed text is saved first and put
                // back afterwards.
                string autoCompleteTmp = this.Text;
                this.SelectedItem = null;
                if (!this.IsDropDownOpen)
                {
                    this.IsDropDownOpen = true;
                }
                else
                {
                    // When the text was cleared while the list was open, the list is closed and
                    // reopened.
                    if (this.Text == string.Empty)
                    {
                        this.IsDropDownOpen = false;
                        this.IsDropDownOpen = true;
                    }
                }
                this.Text = autoCompleteTmp;

                // Puts the caret after the last character.
                EditableTextBox.SelectionStart = Int32.MaxValue;
            }

            base.OnKeyUp(e);

            s_oldText = this.Text;

            // Empty text means no filter and no selection.
            if (s_oldText == string.Empty)
            {
                SelectedItem = null;
            }

            RefreshFilter();
        }

        /// <summary>
        /// Clearing the saved text makes the filter pass every item, then the old index
        /// is restored so the shown text comes from the chosen item again.
        /// </summary>
        protected override void OnPreviewLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            HideDropDown();

            int oldSelectedIndex = SelectedIndex;
            SelectedIndex = -1;
            Text = String.Empty;
            SelectedIndex = oldSelectedIndex;

            base.OnPreviewLostKeyboardFocus(e);
        }
        
        /// <summary>
        /// Re-runs FilterItems over every item.
        /// </summary>
        private void RefreshFilter()
        {
            if (ItemsSource != null)
            {
                CollectionViewSource.GetDefaultView(ItemsSource).Refresh();
            }
        }
        
        private void HideDropDown()
        {
            this.s_oldText = string.Empty;
            this.RefreshFilter();
        }

        /// <summary>
        /// Example: with s_oldText "app" and no SearchText, the items Apple, Pineapple and Cherry
        /// leave Apple and Pineapple shown.
        /// </summary>
        private bool FilterItems(object item)
        {
            if (item == null)
            {
                return false;
            }

            if (this.s_oldText.Length == 0)
            {
                return true;
            }

            // Items whose value on the path is null are hidden; an unset path uses the item itself.
            object value = string.IsNullOrEmpty(SearchText) ? item : this.GetPropertyValue(item, SearchText);
            if (value == null)
            {
                return false;
            }
            string itemValue = value.ToString();
            return itemValue.ToLower().Contains(this.s_oldText.ToLower());
        }

        /// <summary>
        /// Walks a path such as Owner.Name one name at a time, looking up each next name on the
        /// declared property type; a null part returns null, and an unknown name throws.
        /// </summary>
        private object GetPropertyValue(object x, string propertyName)
        {
            string[] names = propertyName.Split('.');

            Type type = x.GetType();
            foreach (string name in names)
            {
                if (x == null)
                {
                    return null;
                }
                PropertyInfo info = type.GetProperty(name);
                if (info != null)
                {
                    x = info.GetValue(x, null);
                    type = info.PropertyType;
                }
                else
                {
                    throw new ArgumentException("FilterMemberPath");
                }
            }
            return x;
        }
    }
}
