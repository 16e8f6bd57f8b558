/*
 * Abstract base for a displayable list of rows. Subclasses supply the DataTable through GetTable
 * and may override CreateForm, FindRow and ShowForm, whose base versions return null or do
 * nothing. ToString returns DisplayText, so a source shows by that name in lists.
 */
using System.Data;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Grid;
using OBVEVO.Analytics.Serialization;

namespace Dialogs2;

[ComVisible(true)]
public abstract class ListSource
{
	/// <summary>
	/// Shared twelve-entry column set; only the DateColumn entry also passes an ascending sort
	/// direction and a trailing 0.
	/// </summary>
	public static ColumnDefinition[] StandardColumns = new ColumnDefinition[12]
	{
		new ColumnDefinition(ContactSyncManager.ColumnKeys.StatusColumn, "", 7, true, true),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.NameColumnAlt, "", 100, true, false, ColumnAction.Filter),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.EmailColumn, "", 100, true, false, ColumnAction.Filter),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.EmailColumnAlt, "", 100, true, false, ColumnAction.Filter),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.NameColumn, "", 100, true, false, ColumnAction.Filter),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.ValueColumn, "", 100, true, false, ColumnAction.Filter),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.LabelColumn, "", 100, true, false, ColumnAction.Filter),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.StatusColumnAlt, "", 100, true, false, ColumnAction.Filter),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.LabelColumnAlt, "", 100, true, false, ColumnAction.Filter),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.PhoneColumn, "", 100, true, false, ColumnAction.Filter),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.DateColumn, "", 100, true, false, ColumnAction.Filter, Xceed.Grid.SortDirection.Ascending, 0),
		new ColumnDefinition(ContactSyncManager.ColumnKeys.DateColumnAlt, "", 100, true, false, ColumnAction.Filter)
	};

	public string DisplayText;

	public bool IsDirty;

	public ViewOptions Options;

	public ColumnDefinition[] Columns;

	public ListSource[] Children;

	/// <summary>
	/// When true, ItemPickerControl appends an error-flagged entry that opens CreateForm's form
	/// when it is picked.
	/// </summary>
	public bool HasBlankRow;

	public System.Guid UniqueId;

	public System.Guid GroupId;

	public System.Guid PersonId;

	public System.Guid ContactId;

	public System.Guid TypeId;

	protected ListSource()
	{
		IsDirty = false;
		// Each source gets its own ViewOptions, which a ColumnSpec may collapse.
		Options = new ViewOptions();
	}

	public abstract DataTable GetTable();

	public override string ToString()
	{
		return DisplayText;
	}

	public virtual Form CreateForm()
	{
		// A null form makes ItemPickerControl skip the dialog.
		return null;
	}

	public virtual DataRow FindRow(ContactLite contact, bool exact, bool create = true)
	{
		// The base lookup finds nothing, whatever the arguments.
		return null;
	}

	public virtual void ShowForm(Form form, object value)
	{
	}
}
