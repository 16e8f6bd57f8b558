/*
 * A modal form that collects an import mode, a date, a cost-center choice and an asset-group row,
 * and offers them through getters after it closes. Each property setter for an input control wires
 * its change events, so every edit re-runs ValidateInputs and sets OkButton.Enabled from the
 * result. Choosing an item in KmImportCombo maps the item text to a SortField. RefreshAssetGroups
 * then filters the asset-group view for that mode, and CostCenterCombo is enabled only for
 * SortField.Name. Callers fill CostCenterCombo through PopulateGroupItems and set SelectedDate to
 * give the date its upper bound.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using AmaCore;
using AmaCore.FormValidation;
using App.Access;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Appointments
{
    [ComVisible(true)]
    public class MileageImportDialog : Form
    {
        /// <summary>
        /// Upper bound for the entered date; until SelectedDate is set it holds default(DateTime).
        /// </summary>
        private DateTime _selectedDate;

        /// <summary>
        /// Message shown when the date exceeds _selectedDate; it is null until SelectedDate is set.
        /// </summary>
        private string _dateLimitMessage;

        /// <summary>
        /// Loaded once in the constructor; its table A is the data source behind AssetGroupCombo.
        /// </summary>
        private ItemGroup _itemGroup;

        /// <summary>
        /// Last mode that RefreshAssetGroups acted on, compared against GetKmImportMode so the
        /// asset list is rebuilt only when the mode really changes.
        /// </summary>
        private SortField _kmImportMode;

        /// <summary>
        /// Owns the ValidationTooltip, so Dispose releases it through this container.
        /// </summary>
        private IContainer components;

        private Panel _panMain;

        private Button _btnCancel;

        private Button _btnOk;

        private Label _Label4;

        private Label _Label3;

        private Label _Label1;

        private ToolTip _tipValidation;

        private DatePickerControl _DateEndPicker;

        private ComboBox _ComboBoxKmImport;

        private ComboBox _ComboBoxAssetGroup;

        private Label _Label2;

        private ComboBox _ComboBox1cGroup;

        private TextBox _txtDate;

        public MileageImportDialog(Guid ownerId)
            : this(DateTime.Now, ownerId)
        {
        }

        public MileageImportDialog(DateTime date, Guid ownerId)
        {
            // SortField.Id is also what GetKmImportMode returns with nothing selected, so the
            // first refresh does nothing until the user picks a mode.
            _kmImportMode = SortField.Id;
            InitializeComponent();
            // Must run before any KmImportCombo change, because RefreshAssetGroups binds
            // AssetGroupCombo to this group's table.
            _itemGroup = BalanceRepository.LoadDescendants(ownerId);
            // Setting the text fires Input_Changed through the handler wired by the DateTextBox
            // setter, so validation already runs here.
            DateTextBox.Text = date.ToShortDateString();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        internal virtual Panel MainPanel
        {
            get
            {
                return _panMain;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _panMain = value;
            }
        }

        /// <summary>
        /// The new modifier hides Form.CancelButton, so assigning this property stores only the
        /// field and does not set the form's cancel button.
        /// </summary>
        internal new virtual Button CancelButton
        {
            get
            {
                return _btnCancel;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _btnCancel = value;
            }
        }

        internal virtual Button OkButton
        {
            get
            {
                return _btnOk;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _btnOk = value;
            }
        }

        internal virtual Label ImportTypeLabel
        {
            get
            {
                return _Label4;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Label4 = value;
            }
        }

        internal virtual Label DateRangeLabel
        {
            get
            {
                return _Label3;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Label3 = value;
            }
        }

        internal virtual Label AssetGroupLabel
        {
            get
            {
                return _Label1;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Label1 = value;
            }
        }

        internal virtual ToolTip ValidationTooltip
        {
            get
            {
                return _tipValidation;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _tipValidation = value;
            }
        }

        internal virtual DatePickerControl EndDatePicker
        {
            get
            {
                return _DateEndPicker;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _DateEndPicker = value;
            }
        }

        /// <summary>
        /// The setter moves the SelectedIndexChanged handler from the old combo to the new one.
        /// This is why assigning the control in InitializeComponent is enough to wire it.
        /// </summary>
        internal virtual ComboBox KmImportCombo
        {
            get
            {
                return _ComboBoxKmImport;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = KmImportCombo_SelectedIndexChanged;
                ComboBox comboBox = _ComboBoxKmImport;
                if (comboBox != null)
                {
                    comboBox.SelectedIndexChanged -= handler;
                }
                _ComboBoxKmImport = value;
                comboBox = _ComboBoxKmImport;
                if (comboBox != null)
                {
                    comboBox.SelectedIndexChanged += handler;
                }
            }
        }

        /// <summary>
        /// Disabling this combo raises EnabledChanged, which clears its selection. The resulting
        /// SelectedIndexChanged then revalidates through Input_Changed.
        /// </summary>
        internal virtual ComboBox AssetGroupCombo
        {
            get
            {
                return _ComboBoxAssetGroup;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = Input_Changed;
                EventHandler handler2 = Combo_EnabledChanged;
                ComboBox comboBox = _ComboBoxAssetGroup;
                if (comboBox != null)
                {
                    comboBox.SelectedIndexChanged -= handler;
                    comboBox.EnabledChanged -= handler2;
                }
                _ComboBoxAssetGroup = value;
                comboBox = _ComboBoxAssetGroup;
                if (comboBox != null)
                {
                    comboBox.SelectedIndexChanged += handler;
                    comboBox.EnabledChanged += handler2;
                }
            }
        }

        internal virtual Label CostCenterLabel
        {
            get
            {
                return _Label2;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Label2 = value;
            }
        }

        /// <summary>
        /// Wired the same way as AssetGroupCombo, so a disabled cost-center combo never keeps a
        /// stale selection.
        /// </summary>
        internal virtual ComboBox CostCenterCombo
        {
            get
            {
                return _ComboBox1cGroup;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = Input_Changed;
                EventHandler handler2 = Combo_EnabledChanged;
                ComboBox comboBox = _ComboBox1cGroup;
                if (comboBox != null)
                {
                    comboBox.SelectedIndexChanged -= handler;
                    comboBox.EnabledChanged -= handler2;
                }
                _ComboBox1cGroup = value;
                comboBox = _ComboBox1cGroup;
                if (comboBox != null)
                {
                    comboBox.SelectedIndexChanged += handler;
                    comboBox.EnabledChanged += handler2;
                }
            }
        }

        /// <summary>
        /// Every text edit triggers Input_Changed, so OkButton tracks date validity as the user
        /// types.
        /// </summary>
        internal virtual TextBox DateTextBox
        {
            get
            {
                return _txtDate;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = Input_Changed;
                TextBox textBox = _txtDate;
                if (textBox != null)
                {
                    textBox.TextChanged -= handler;
                }
                _txtDate = value;
                textBox = _txtDate;
                if (textBox != null)
                {
                    textBox.TextChanged += handler;
                }
            }
        }

        /// <summary>
        /// Builds and lays out the controls; assigning them through the properties is what attaches
        /// the event handlers. The KmImportCombo items are the same StringTable values that
        /// GetKmImportMode compares against, so their texts must stay in step. Both lower combos
        /// start disabled. OK and Cancel close the dialog through their DialogResult values.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new Container();
            MainPanel = new Panel();
            CancelButton = new Button();
            OkButton = new Button();
            KmImportCombo = new ComboBox();
            ImportTypeLabel = new Label();
            DateTextBox = new TextBox();
            EndDatePicker = new DatePickerControl();
            DateRangeLabel = new Label();
            AssetGroupCombo = new ComboBox();
            AssetGroupLabel = new Label();
            ValidationTooltip = new ToolTip(components);
            CostCenterLabel = new Label();
            CostCenterCombo = new ComboBox();
            MainPanel.SuspendLayout();
            SuspendLayout();
            MainPanel.Controls.Add(CancelButton);
            MainPanel.Controls.Add(OkButton);
            MainPanel.Dock = DockStyle.Bottom;
            MainPanel.Location = new Point(0, 221);
            MainPanel.Name = StringTable.BIa();
            MainPanel.Size = new Size(443, 36);
            MainPanel.TabIndex = 77;
            CancelButton.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            CancelButton.DialogResult = DialogResult.Cancel;
            CancelButton.FlatStyle = FlatStyle.System;
            CancelButton.Location = new Point(339, 5);
            CancelButton.Name = StringTable.bV();
            CancelButton.Size = new Size(96, 24);
            CancelButton.TabIndex = 1;
            CancelButton.Text = StringTable.CachedString792();
            OkButton.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            OkButton.DialogResult = DialogResult.OK;
            OkButton.FlatStyle = FlatStyle.System;
            OkButton.Location = new Point(234, 5);
            OkButton.Name = StringTable.CachedString864();
            OkButton.Size = new Size(96, 24);
            OkButton.TabIndex = 0;
            OkButton.Text = StringTable.CachedString865();
            KmImportCombo.DropDownStyle = ComboBoxStyle.DropDownList;
            KmImportCombo.Items.AddRange(new object[6]
            {
                StringTable.BGk(),
                StringTable.BIB(),
                StringTable.BIb(),
                StringTable.atH(),
                StringTable.atJ(),
                StringTable.BIC()
            });
            KmImportCombo.Location = new Point(11, 32);
            KmImportCombo.Name = StringTable.BIc();
            KmImportCombo.Size = new Size(422, 21);
            KmImportCombo.TabIndex = 3;
            ImportTypeLabel.AutoSize = true;
            ImportTypeLabel.FlatStyle = FlatStyle.System;
            ImportTypeLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
            ImportTypeLabel.Location = new Point(14, 14);
            ImportTypeLabel.Name = StringTable.BgS();
            ImportTypeLabel.Size = new Size(142, 17);
            ImportTypeLabel.TabIndex = 92;
            ImportTypeLabel.Text = StringTable.BID();
            DateTextBox.Location = new Point(14, 97);
            DateTextBox.MaxLength = 10;
            DateTextBox.Name = StringTable.BId();
            DateTextBox.Size = new Size(78, 20);
            DateTextBox.TabIndex = 4;
            DateTextBox.Text = StringTable.ao();
            EndDatePicker.DateFormat = CommonHelpers.DateMode.Short;
            EndDatePicker.Location = new Point(97, 99);
            EndDatePicker.Name = StringTable.BIE();
            EndDatePicker.Size = new Size(27, 24);
            EndDatePicker.TabIndex = 94;
            DateRangeLabel.FlatStyle = FlatStyle.System;
            DateRangeLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
            DateRangeLabel.Location = new Point(14, 59);
            DateRangeLabel.Name = StringTable.CachedString842();
            DateRangeLabel.Size = new Size(233, 31);
            DateRangeLabel.TabIndex = 95;
            DateRangeLabel.Text = StringTable.BIe();
            AssetGroupCombo.BackColor = SystemColors.Window;
            AssetGroupCombo.DropDownStyle = ComboBoxStyle.DropDownList;
            AssetGroupCombo.Enabled = false;
            AssetGroupCombo.Location = new Point(13, 194);
            AssetGroupCombo.Name = StringTable.BIF();
            AssetGroupCombo.Size = new Size(422, 21);
            AssetGroupCombo.TabIndex = 6;
            AssetGroupLabel.AutoSize = true;
            AssetGroupLabel.FlatStyle = FlatStyle.System;
            AssetGroupLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
            AssetGroupLabel.Location = new Point(13, 173);
            AssetGroupLabel.Name = StringTable.CachedString861();
            AssetGroupLabel.Size = new Size(231, 17);
            AssetGroupLabel.TabIndex = 97;
            AssetGroupLabel.Text = StringTable.BIf();
            CostCenterLabel.AutoSize = true;
            CostCenterLabel.FlatStyle = FlatStyle.System;
            CostCenterLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
            CostCenterLabel.Location = new Point(13, 125);
            CostCenterLabel.Name = StringTable.CachedString854();
            CostCenterLabel.Size = new Size(238, 17);
            CostCenterLabel.TabIndex = 98;
            CostCenterLabel.Text = StringTable.BIG();
            CostCenterCombo.BackColor = SystemColors.Window;
            CostCenterCombo.DropDownStyle = ComboBoxStyle.DropDownList;
            CostCenterCombo.Enabled = false;
            CostCenterCombo.Location = new Point(13, 146);
            CostCenterCombo.Name = StringTable.BIg();
            CostCenterCombo.Size = new Size(422, 21);
            CostCenterCombo.TabIndex = 5;
            AutoScaleBaseSize = new Size(5, 13);
            ClientSize = new Size(443, 257);
            Controls.Add(CostCenterCombo);
            Controls.Add(CostCenterLabel);
            Controls.Add(AssetGroupLabel);
            Controls.Add(DateTextBox);
            Controls.Add(ImportTypeLabel);
            Controls.Add(AssetGroupCombo);
            Controls.Add(DateRangeLabel);
            Controls.Add(EndDatePicker);
            Controls.Add(KmImportCombo);
            Controls.Add(MainPanel);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = StringTable.BIH();
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.BIh();
            MainPanel.ResumeLayout(false);
            ResumeLayout(false);
        }

        /// <summary>
        /// Runs every check on one ControlValidator, which reports errors via the tooltip. The
        /// result is true only when validator.IsEmpty() reports no recorded failures, and handlers
        /// assign it to OkButton.Enabled.
        /// </summary>
        private bool ValidateInputs()
        {
            ControlValidator validator = new ControlValidator(ValidationTooltip);
            // The not-after check runs only when the required check passed, so an empty box does
            // not also get a date-limit error.
            if (validator.ValidateRequired(DateTextBox, -1, false))
            {
                validator.ValidateDateNotAfter(DateTextBox, _selectedDate, _dateLimitMessage);
            }
            validator.ValidateListSelection(AssetGroupCombo);
            validator.ValidateListSelection(KmImportCombo);
            validator.ValidateListSelection(CostCenterCombo);
            return validator.IsEmpty();
        }

        /// <summary>
        /// RefreshAssetGroups must run first because it updates _kmImportMode, which the next line
        /// reads. Validation comes last, after both lower combos have their final enabled state and
        /// selection.
        /// </summary>
        private void KmImportCombo_SelectedIndexChanged(object sender, EventArgs e)
        {
            RefreshAssetGroups();
            CostCenterCombo.Enabled = _kmImportMode == SortField.Name;
            OkButton.Enabled = ValidateInputs();
        }

        private void Input_Changed(object sender, EventArgs e)
        {
            OkButton.Enabled = ValidateInputs();
        }

        /// <summary>
        /// Replaces all items, one per element of items, in enumeration order. GetSelectedGroup
        /// later casts the selected item to ITextProvider, so the elements should implement it.
        /// </summary>
        public void PopulateGroupItems(IList items)
        {
            CostCenterCombo.Items.Clear();
            IEnumerator enumerator = default(IEnumerator);
            try
            {
                enumerator = items.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    object objectValue = RuntimeHelpers.GetObjectValue(enumerator.Current);
                    CostCenterCombo.Items.Add(RuntimeHelpers.GetObjectValue(objectValue));
                }
            }
            finally
            {
                // The finally block disposes the enumerator only when it implements IDisposable.
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
        }

        /// <summary>
        /// Does nothing when the mode is unchanged, so repeated calls keep the user's asset choice.
        /// For example, picking the item equal to StringTable.BIb() gives SortField.Date, which
        /// selects AssetGroup.Resources for the filter.
        /// </summary>
        public void RefreshAssetGroups()
        {
            if (_kmImportMode != GetKmImportMode())
            {
                _kmImportMode = GetKmImportMode();
                RecordHelper.AssetGroup assetGroup;
                switch (_kmImportMode)
                {
                    case SortField.Name:
                        assetGroup = RecordHelper.AssetGroup.FixedAssets;
                        break;
                    case SortField.Date:
                        assetGroup = RecordHelper.AssetGroup.Resources;
                        break;
                    case SortField.Size:
                        assetGroup = RecordHelper.AssetGroup.CashAssets;
                        break;
                    case SortField.Owner:
                        assetGroup = RecordHelper.AssetGroup.IncompleteConstruction;
                        break;
                    case SortField.Priority:
                        assetGroup = RecordHelper.AssetGroup.ValueAddedTax;
                        break;
                    // Reached for SortField.Id (nothing selected) and SortField.Type, which have
                    // no asset group here. Disabling the combo also clears its selection through
                    // Combo_EnabledChanged, and _kmImportMode has already been updated.
                    default:
                        AssetGroupCombo.Enabled = false;
                        return;
                }
                // The view is bound only once; later mode changes only replace RowFilter and Sort
                // on that same DataView.
                if (AssetGroupCombo.DataSource == null)
                {
                    AssetGroupCombo.DisplayMember = StringTable.Ks();
                    AssetGroupCombo.ValueMember = StringTable.BII();
                    AssetGroupCombo.DataSource = _itemGroup.A.DefaultView;
                }
                ((DataView)AssetGroupCombo.DataSource).RowFilter = string.Format(StringTable.BIi(), RecordHelper.GetEnumGuid(assetGroup));
                ((DataView)AssetGroupCombo.DataSource).Sort = StringTable.BIJ();
                AssetGroupCombo.Enabled = true;
                // Items.Count reflects the filtered view, so a single matching row is preselected.
                // With several rows, or none, the selection is cleared so the user must choose.
                if (AssetGroupCombo.Items.Count == 1)
                {
                    AssetGroupCombo.SelectedIndex = 0;
                }
                else
                {
                    AssetGroupCombo.SelectedIndex = -1;
                }
            }
        }

        private void Combo_EnabledChanged(object sender, EventArgs e)
        {
            // A combo that is being disabled loses its selection, so the getters and validation
            // never see a value the user can no longer change.
            if (!((Control)sender).Enabled)
            {
                ((ListControl)sender).SelectedIndex = -1;
            }
        }

        public DateTime SelectedDate
        {
            get
            {
                return _selectedDate;
            }
            set
            {
                _selectedDate = value;
                // The message is formatted from the new limit and used by ValidateDateNotAfter on
                // later checks.
                _dateLimitMessage = string.Format(StringTable.BIj(), _selectedDate.ToShortDateString());
                // Runs the checks so the tooltip reflects the new limit; the result is not written
                // to OkButton.Enabled here.
                ValidateInputs();
            }
        }

        /// <summary>
        /// Maps the selected item's text back to a mode by exact, case-sensitive comparison against
        /// the StringTable values loaded in InitializeComponent. No selection gives SortField.Id,
        /// and text that matches none of them gives default(SortField).
        /// </summary>
        public SortField GetKmImportMode()
        {
            if (KmImportCombo.SelectedIndex < 0)
            {
                return SortField.Id;
            }
            string text = Conversions.ToString(KmImportCombo.SelectedItem);
            if (!(Operators.CompareString(text, StringTable.BGk(), false) == 0))
            {
                if (Operators.CompareString(text, StringTable.BIB(), false) == 0)
                {
                    return SortField.Owner;
                }
                if (Operators.CompareString(text, StringTable.BIb(), false) == 0)
                {
                    return SortField.Date;
                }
                if (Operators.CompareString(text, StringTable.atH(), false) == 0)
                {
                    return SortField.Size;
                }
                if (Operators.CompareString(text, StringTable.atJ(), false) == 0)
                {
                    return SortField.Type;
                }
                if (Operators.CompareString(text, StringTable.BIC(), false) == 0)
                {
                    return SortField.Priority;
                }
                return default(SortField);
            }
            return SortField.Name;
        }

        public ITextProvider GetSelectedGroup()
        {
            // Returns null when nothing is selected, and throws InvalidCastException if an item
            // added through PopulateGroupItems does not implement ITextProvider.
            return (ITextProvider)CostCenterCombo.SelectedItem;
        }

        public ItemGroup.AssetCategoryRow GetSelectedAssetRow()
        {
            // A disabled combo means the current mode has no asset group, so the caller gets null.
            if (!AssetGroupCombo.Enabled)
            {
                return null;
            }
            // If the combo is enabled but nothing is selected, SelectedItem is null and this line
            // throws.
            return (ItemGroup.AssetCategoryRow)((DataRowView)AssetGroupCombo.SelectedItem).Row;
        }

        public DateTime ParseDateText()
        {
            // Accepts either of the two formats under the current culture; text that matches
            // neither throws FormatException.
            return DateTime.ParseExact(DateTextBox.Text, new string[2]
            {
                StringTable.CachedString947(),
                StringTable.CachedString948()
            }, Thread.CurrentThread.CurrentCulture, DateTimeStyles.None);
        }
    }
}
