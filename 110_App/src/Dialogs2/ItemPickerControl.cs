/*
 * Shows the rows of a ListSource's table as ResultRow entries in an owner-drawn combo box. Bind
 * and BindFiltered store the source, display format, columns and group, then rebuild the list. The
 * filtered variant drops rows by flag and group columns. A leading empty entry is optional, and a
 * source with a blank row gets a trailing error-flagged entry. Committing that entry opens the
 * source's form and, on OK, reloads and selects an entry that matches nothing listed before. Index
 * changes reach ItemChanged subscribers, committed picks reach RowSelected ones, and a tooltip
 * shows wrapped item text.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using App.Grid;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Dialogs2;

[ComVisible(true)]
[DesignerGenerated]
public class ItemPickerControl : UserControl
{
	[AccessedThroughProperty("cbItemsList")]
	private ComboBox _itemsList;

	[AccessedThroughProperty("ToolTip1")]
	private ToolTip _toolTip;

	public delegate void RowSelectedHandler(DataRow row);

	public delegate void ItemChangedHandler(object sender, EventArgs e);

	private RowSelectedHandler rowSelected;

	private ItemChangedHandler itemChanged;

	private ListSource source;

	/// <summary>
	/// Entries snapshotted before a reload, so that RestoreSelection can choose one that was not
	/// there.
	/// </summary>
	private List<ResultRow> pickedItems;

	private IContainer components;

	private string displayFormat;

	private string[] displayColumns;

	/// <summary>
	/// Index recorded by the last SelectedIndexChanged, -1 for none; it is put back when the user
	/// cancels the form opened by the trailing entry.
	/// </summary>
	private int previousIndex;

	private bool addEmptyItem;

	/// <summary>
	/// Group number for filtered loads; -1 turns group filtering off.
	/// </summary>
	private int groupFilter;

	/// <summary>
	/// Chooses which loader runs again after the source's form closes with OK.
	/// </summary>
	private bool filteredBinding;

	public ItemPickerControl()
	{
		previousIndex = -1;
		groupFilter = -1;
		this.InitializeComponent();
	}

	[DebuggerNonUserCode]
	protected override void Dispose(bool disposing)
	{
		try
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
		}
		finally
		{
			base.Dispose(disposing);
		}
	}

	[DebuggerStepThrough]
	private void InitializeComponent()
	{
		components = new Container();
		this.SetItemsList(new ComboBox());
		this.SetToolTip(new ToolTip(components));
		SuspendLayout();
		ItemsList().Dock = DockStyle.Fill;
		ItemsList().DrawMode = DrawMode.OwnerDrawFixed;
		ItemsList().DropDownStyle = ComboBoxStyle.DropDownList;
		ItemsList().FormattingEnabled = true;
		ItemsList().Location = new Point(0, 0);
		ItemsList().Name = StringTable.Bnw();
		ItemsList().Size = new Size(195, 21);
		ItemsList().TabIndex = 0;
		AutoScaleDimensions = new SizeF(6f, 13f);
		AutoScaleMode = AutoScaleMode.Font;
		Controls.Add(ItemsList());
		Name = StringTable.BnX();
		Size = new Size(195, 24);
		ResumeLayout(false);
	}

	[SpecialName]
	internal virtual ComboBox ItemsList()
	{
		return _itemsList;
	}

	[SpecialName]
	[MethodImpl(MethodImplOptions.Synchronized)]
	internal virtual void SetItemsList(ComboBox comboBox)
	{
		// Handlers are removed from the old combo before the new one is wired, so a swap leaves no
		// handlers on the old box and does not attach them twice.
		EventHandler value = OnSelectionChangeCommitted;
		DrawItemEventHandler value2 = OnDrawItem;
		EventHandler value3 = OnSelectedIndexChanged;
		EventHandler value4 = OnTextChanged;
		EventHandler value5 = OnMouseHover;
		EventHandler value6 = OnMouseLeave;
		EventHandler value7 = OnDropDownClosed;
		ComboBox val = _itemsList;
		if (val != null)
		{
			val.SelectionChangeCommitted -= value;
			val.DrawItem -= value2;
			val.SelectedIndexChanged -= value3;
			val.TextChanged -= value4;
			val.MouseHover -= value5;
			val.MouseLeave -= value6;
			val.DropDownClosed -= value7;
		}
		_itemsList = comboBox;
		val = _itemsList;
		if (val != null)
		{
			val.SelectionChangeCommitted += value;
			val.DrawItem += value2;
			val.SelectedIndexChanged += value3;
			val.TextChanged += value4;
			val.MouseHover += value5;
			val.MouseLeave += value6;
			val.DropDownClosed += value7;
		}
	}

	[SpecialName]
	internal virtual ToolTip ToolTip()
	{
		return _toolTip;
	}

	[SpecialName]
	[MethodImpl(MethodImplOptions.Synchronized)]
	internal virtual void SetToolTip(ToolTip toolTip)
	{
		_toolTip = toolTip;
	}

	[SpecialName]
	public DataRow SelectedRow()
	{
		// Requires a selected entry; the selected item is cast to ResultRow and its row is
		// returned.
		return ((ResultRow)ItemsList().SelectedItem).Row();
	}

	[SpecialName]
	public ComboBox ItemsListView()
	{
		return ItemsList();
	}

	[SpecialName]
	public void AddRowSelected(RowSelectedHandler handler)
	{
		// Lock-free add: if another thread replaced the delegate between the read and
		// CompareExchange, the loop retries with the newer value; the other three accessors use
		// the same loop.
		RowSelectedHandler value = rowSelected;
		RowSelectedHandler obj;
		do
		{
			obj = value;
			RowSelectedHandler value2 = (RowSelectedHandler)Delegate.Combine(obj, handler);
			value = Interlocked.CompareExchange(ref rowSelected, value2, obj);
		}
		while (value != obj);
	}

	[SpecialName]
	public void RemoveRowSelected(RowSelectedHandler handler)
	{
		RowSelectedHandler value = rowSelected;
		RowSelectedHandler obj;
		do
		{
			obj = value;
			RowSelectedHandler value2 = (RowSelectedHandler)Delegate.Remove(obj, handler);
			value = Interlocked.CompareExchange(ref rowSelected, value2, obj);
		}
		while (value != obj);
	}

	[SpecialName]
	public void AddItemChanged(ItemChangedHandler handler)
	{
		ItemChangedHandler value = itemChanged;
		ItemChangedHandler obj;
		do
		{
			obj = value;
			ItemChangedHandler value2 = (ItemChangedHandler)Delegate.Combine(obj, handler);
			value = Interlocked.CompareExchange(ref itemChanged, value2, obj);
		}
		while (value != obj);
	}

	[SpecialName]
	public void RemoveItemChanged(ItemChangedHandler handler)
	{
		ItemChangedHandler value = itemChanged;
		ItemChangedHandler obj;
		do
		{
			obj = value;
			ItemChangedHandler value2 = (ItemChangedHandler)Delegate.Remove(obj, handler);
			value = Interlocked.CompareExchange(ref itemChanged, value2, obj);
		}
		while (value != obj);
	}

	public void Bind(ListSource listSource, bool dropDownList, string format, string[] columns, bool withEmptyItem = false, int group = -1)
	{
		filteredBinding = false;
		source = listSource;
		displayFormat = format;
		displayColumns = columns;
		addEmptyItem = withEmptyItem;
		groupFilter = group;
		// DropDownList allows picking only; DropDown also accepts typed text.
		if (dropDownList)
		{
			ItemsList().DropDownStyle = ComboBoxStyle.DropDownList;
		}
		else
		{
			ItemsList().DropDownStyle = ComboBoxStyle.DropDown;
		}
		this.LoadItems();
	}

	public void Reset()
	{
		// SetText also clears the control's Tag; the selection is cleared after the text.
		this.SetText("");
		ItemsList().SelectedIndex = -1;
	}

	public void SetText(string text)
	{
		this.SetTextAndTag(text, null);
	}

	public void SetTextAndTag(string text, object tag)
	{
		// The tag is stored on this control, not on the combo box.
		Tag = RuntimeHelpers.GetObjectValue(tag);
		ItemsList().Text = text;
	}

	private void LoadItems()
	{
		// Entry order is fixed: the optional empty entry, one entry per table row, then the
		// error-flagged entry. RestoreSelection's fallback depends on the last entry being that
		// one.
		ItemsList().Items.Clear();
		if (addEmptyItem)
		{
			ComboBox.ObjectCollection items = ItemsList().Items;
			ResultRow val = new ResultRow(null, null, string.Empty);
			val.SetIsEmpty(true);
			items.Add(val);
		}
		foreach (DataRow item in source.GetTable().Rows)
		{
			// With no display columns, the source's first column is shown instead.
			if (Enumerable.Count<string>(displayColumns) == 0)
			{
				ItemsList().Items.Add(new ResultRow(item, new string[1] { source.Columns[0].FieldName }, displayFormat));
			}
			else
			{
				ItemsList().Items.Add(new ResultRow(item, displayColumns, displayFormat));
			}
		}
		if (source.HasBlankRow)
		{
			ComboBox.ObjectCollection items2 = ItemsList().Items;
			ResultRow val = new ResultRow(null, null, string.Empty);
			val.SetHasError(true);
			items2.Add(val);
		}
	}

	public void BindFiltered(ListSource listSource, bool dropDownList, string format, string[] columns, bool withEmptyItem = false, int group = -1)
	{
		filteredBinding = true;
		source = listSource;
		displayFormat = format;
		displayColumns = columns;
		addEmptyItem = withEmptyItem;
		groupFilter = group;
		if (dropDownList)
		{
			ItemsList().DropDownStyle = ComboBoxStyle.DropDownList;
		}
		else
		{
			ItemsList().DropDownStyle = ComboBoxStyle.DropDown;
		}
		this.LoadFilteredItems();
	}

	private void LoadFilteredItems()
	{
		ItemsList().Items.Clear();
		if (addEmptyItem)
		{
			ComboBox.ObjectCollection items = ItemsList().Items;
			ResultRow val = new ResultRow(null, null, string.Empty);
			val.SetIsEmpty(true);
			items.Add(val);
		}
		// A row is kept when the Visual Basic Not of its StringTable.Bnx() value is true and, if a
		// group is set, when its StringTable.BnY() text equals the group number or the value is
		// DBNull. With group 3, values 3 and DBNull are kept and 4 is dropped.
		foreach (DataRow item in source.GetTable().Rows)
		{
			if (Enumerable.Count<string>(displayColumns) == 0)
			{
				if (groupFilter != -1)
				{
					if (Conversions.ToBoolean(Operators.NotObject(item[StringTable.Bnx()])) && (item[StringTable.BnY()].ToString().Equals(groupFilter.ToString()) || item[StringTable.BnY()] == DBNull.Value))
					{
						ItemsList().Items.Add(new ResultRow(item, new string[1] { source.Columns[0].FieldName }, displayFormat));
					}
				}
				else if (Conversions.ToBoolean(Operators.NotObject(item[StringTable.Bnx()])))
				{
					ItemsList().Items.Add(new ResultRow(item, new string[1] { source.Columns[0].FieldName }, displayFormat));
				}
			}
			else if (groupFilter != -1)
			{
				if (Conversions.ToBoolean(Operators.NotObject(item[StringTable.Bnx()])) && (item[StringTable.BnY()].ToString().Equals(groupFilter.ToString()) || item[StringTable.BnY()] == DBNull.Value))
				{
					ItemsList().Items.Add(new ResultRow(item, displayColumns, displayFormat));
				}
			}
			else if (Conversions.ToBoolean(Operators.NotObject(item[StringTable.Bnx()])))
			{
				ItemsList().Items.Add(new ResultRow(item, displayColumns, displayFormat));
			}
		}
		if (source.HasBlankRow)
		{
			ComboBox.ObjectCollection items2 = ItemsList().Items;
			ResultRow val = new ResultRow(null, null, string.Empty);
			val.SetHasError(true);
			items2.Add(val);
		}
	}

	private void RestoreSelection()
	{
		// Only real row entries are candidates; the empty and error-flagged entries are skipped.
		IEnumerable<ResultRow> candidates = Enumerable.Where(Enumerable.Cast<ResultRow>((IEnumerable)ItemsList().Items), item => !item.HasError() && !item.IsEmpty());
		foreach (ResultRow candidate in candidates)
		{
			// The first candidate that matches no snapshotted entry on every source column is
			// taken, so a row that is new since the reload gets selected.
			if (!Enumerable.Any(pickedItems, picked => Enumerable.All(source.Columns, column => ColumnsMatch(picked, candidate, column))))
			{
				ItemsList().SelectedItem = candidate;
				break;
			}
		}
		if (ItemsList().SelectedIndex == -1)
		{
			// With no new row found, the entry before the trailing error-flagged one is chosen. An
			// empty entry, three rows and the trailing entry give a Count of 5, so index 3, the
			// last row, is selected.
			ItemsList().SelectedIndex = checked(ItemsList().Items.Count - 2);
		}
	}

	private static bool ColumnsMatch(ResultRow picked, ResultRow candidate, ColumnDefinition column)
	{
		// When both values are present they are compared with Visual Basic equality using binary
		// text comparison. Two DBNull values match, a single DBNull does not, and an empty picked
		// entry never matches.
		if (!picked.IsEmpty() && !Information.IsDBNull(picked.Row()[column.FieldName]) && !Information.IsDBNull(candidate.Row()[column.FieldName]))
		{
			return Operators.ConditionalCompareObjectEqual(picked.Row()[column.FieldName], candidate.Row()[column.FieldName], false);
		}
		return !picked.IsEmpty() && Information.IsDBNull(picked.Row()[column.FieldName]) && Information.IsDBNull(candidate.Row()[column.FieldName]);
	}

	private List<ResultRow> GetPickedItems()
	{
		// Keeps entries whose late-bound property named by StringTable.djJ() is false under Not;
		// the Select is an identity step before the cast.
		IEnumerable<object> source = Enumerable.Where(Enumerable.Cast<object>((IEnumerable)ItemsList().Items), item => Conversions.ToBoolean(Operators.NotObject(NewLateBinding.LateGet(item, null, StringTable.djJ(), new object[0], null, null, null))));
		Func<object, object> selector = item => item;
		return Enumerable.ToList(Enumerable.Cast<ResultRow>(Enumerable.Select(source, selector)));
	}

	private void OnSelectionChangeCommitted(object sender, EventArgs e)
	{
		if (ItemsList().SelectedItem == null)
		{
			return;
		}
		// Committing the error-flagged entry opens the source's form instead of reporting a row.
		if (((ResultRow)ItemsList().SelectedItem).HasError())
		{
			Form form = source.CreateForm();
			if (form != null)
			{
				// The snapshot must come before the reload replaces the entries.
				if (form.ShowDialog(this) == DialogResult.OK)
				{
					pickedItems = this.GetPickedItems();
					if (filteredBinding)
					{
						this.LoadFilteredItems();
					}
					else
					{
						this.LoadItems();
					}
					this.RestoreSelection();
				}
				else
				{
					// Cancel puts back the earlier selection and raises no RowSelected.
					ItemsList().SelectedIndex = previousIndex;
					return;
				}
			}
		}
		RowSelectedHandler handler = rowSelected;
		if (handler != null)
		{
			// SelectedItem is read again because a reload may have changed it.
			handler(((ResultRow)ItemsList().SelectedItem).Row());
		}
	}

	private void OnDrawItem(object sender, DrawItemEventArgs e)
	{
		e.DrawBackground();
		// Index -1 is the edit area with no entry, so only the background and focus are drawn.
		if (e.Index >= 0)
		{
			ResultRow val = (ResultRow)ItemsList().Items[e.Index];
			// Error-flagged entries are drawn blue and underlined; the others use the item's fore
			// colour.
			if (val.HasError())
			{
				e.Graphics.DrawString(val.ToString(), new Font(ItemsList().Font, FontStyle.Underline), Brushes.Blue, (RectangleF)e.Bounds);
			}
			else
			{
				e.Graphics.DrawString(val.ToString(), ItemsList().Font, new SolidBrush(e.ForeColor), (RectangleF)e.Bounds);
			}
			// The tooltip follows the highlighted entry and is shown at the bottom right of its
			// bounds.
			if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
			{
				string itemText = ItemsList().GetItemText(RuntimeHelpers.GetObjectValue(ItemsList().Items[e.Index]));
				this.ToolTip().Show(this.WrapText(itemText), ItemsList(), e.Bounds.Right, e.Bounds.Bottom);
			}
		}
		e.DrawFocusRectangle();
	}

	private string WrapText(string text)
	{
		StringBuilder stringBuilder = new StringBuilder();
		// Text shorter than 80 characters is returned unchanged.
		if (text.Length < 80)
		{
			stringBuilder.Append(text);
		}
		else
		{
			// An empty separator array splits on white space.
			string[] array = text.Split(new char[0]);
			StringBuilder stringBuilder2 = new StringBuilder();
			string[] array2 = array;
			checked
			{
				for (int i = 0; i < array2.Length; i++)
				{
					string word = array2[i];
					// A line is flushed when the next word would push the buffer past 80
					// characters, counting the separator added after each word. A 78-character
					// buffer and a 5-character word start a new line. A single word longer than 80
					// is kept whole.
					if (stringBuilder2.Length > 0 && stringBuilder2.Length + word.Length > 80)
					{
						stringBuilder.Append(stringBuilder2.ToString().Trim()).Append(StringTable.CachedString745());
						stringBuilder2 = new StringBuilder();
					}
					stringBuilder2.Append(word);
					stringBuilder2.Append(StringTable.d());
				}
				stringBuilder.Append(stringBuilder2);
			}
		}
		return stringBuilder.ToString();
	}

	private void OnSelectedIndexChanged(object sender, EventArgs e)
	{
		// Every index change, including those set in code during reloads, is recorded and
		// forwarded to ItemChanged.
		previousIndex = ItemsList().SelectedIndex;
		ItemChangedHandler handler = itemChanged;
		if (handler != null)
		{
			handler(RuntimeHelpers.GetObjectValue(sender), e);
		}
	}

	private void OnTextChanged(object sender, EventArgs e)
	{
		// Mirrors the combo text into this control's Text.
		Text = ItemsList().Text;
	}

	private void OnMouseHover(object sender, EventArgs e)
	{
		this.ToolTip().Show(this.WrapText(ItemsList().Text), ItemsList());
	}

	private void OnMouseLeave(object sender, EventArgs e)
	{
		// Leaving the box and closing the list both hide the tooltip that hovering or drawing
		// showed.
		this.ToolTip().Hide(ItemsList());
	}

	private void OnDropDownClosed(object sender, EventArgs e)
	{
		this.ToolTip().Hide(ItemsList());
	}
}
