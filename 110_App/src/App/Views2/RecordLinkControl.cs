/*
 * Shows one transaction's details read-only and lets the user handle it in one of two ways: link
 * it to another record under a tag, or treat it as a notice. The constructor takes the request
 * from the position, and DisplayRequest fills the fields, picks the kind and shows the matching
 * panel. Each panel switch detaches the event handlers, changes the controls and then reattaches
 * them, so changes made in code do not re-enter the handlers. UpdateShellState ends every switch
 * and every user edit. It sets the shell-enabled flag and raises the shell-state event, and the
 * host then collects the result through ApplyShellState.
 */
using App.Resources;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

namespace App.Views2
{
    /// <summary>
    /// Implements IShellState: the host reads IsShellEnabled, subscribes through AddShellHandler
    /// and pulls the user's choices out with ApplyShellState.
    /// </summary>
    internal class RecordLinkControl : UserControl, global::Accounting.IShellState
    {
        /// <summary>
        /// Id of the currently linked record, or null when there is none. ApplyShellState chooses
        /// AssignRequest or ResetRequest by it, and in link mode UpdateShellState enables the shell
        /// only when it has a value.
        /// </summary>
        private Guid? linkedRecordId;
        /// <summary>
        /// The transaction taken from the position at construction. It supplies the category
        /// fallback in SetLink and the posted date used in the summary line.
        /// </summary>
        private global::Accounting.Transaction2 request;
        /// <summary>
        /// True between AttachHandlers and DetachHandlers. UpdateLinkLabel checks it so that it
        /// only unhooks and rehooks the clear-link handler while that handler is actually hooked.
        /// </summary>
        private bool handlersAttached;
        private global::Accounting.LotPosition lotPosition;
        private readonly global::Accounting.IShellWindow shellWindow;

        /// <summary>
        /// Built in the constructor rather than in InitializeComponent. ShowNotice swaps it in and
        /// out of linkGroupBox in place of linkTable.
        /// </summary>
        private Label noticeLabel;

        private IContainer components;
        private Label amountUnitLabel;
        private Label amountLabel;
        private TextBox postedDateTextBox;
        private Label postedDateLabel;
        private TextBox payeeTextBox;
        private Label payeeLabel;
        private TextBox referenceTextBox;
        private Label referenceLabel;
        private TextBox amountTextBox;
        private TextBox sourceTextBox;
        private Label destinationLabel;
        private Label memoLabel;
        private Label sourceLabel;
        private global::Accounting.LabeledGroupBox requestGroupBox;
        private global::Accounting.LabeledGroupBox kindGroupBox;
        private RadioButton linkKindRadioButton;
        private RadioButton noticeKindRadioButton;
        private global::Accounting.LabeledGroupBox linkGroupBox;
        private ComboBox tagComboBox;
        private Label tagLabel;
        private Label summaryLabel;
        private Label summaryCaptionLabel;
        private LinkLabel recordLinkLabel;
        private Label optionSuffixLabel;
        private RadioButton clearLinkRadioButton;
        private RadioButton keepLinkRadioButton;
        private Label linkModeLabel;
        private TextBox memoTextBox;
        private TextBox destinationTextBox;
        private TextBox dueDateTextBox;
        private Label dueDateLabel;
        private TableLayoutPanel requestTable;
        private TableLayoutPanel amountTable;
        private TableLayoutPanel kindTable;
        private TableLayoutPanel linkTable;
        private TableLayoutPanel linkModeTable;
        private Label optionPrefixLabel;
        private TableLayoutPanel mainTable;
        private Label linkStatusLabel;

        /// <summary>
        /// Read by IsShellEnabled and written only by SetShellEnabled.
        /// </summary>
        private bool shellEnabled;

        public bool IsShellEnabled()
        {
            return shellEnabled;
        }
        public void SetShellEnabled(bool enabled)
        {
            shellEnabled = enabled;
            // The event field starts as an empty delegate, so it is never null here. The event is
            // raised on every call, even when the value has not changed.
            shellStateChanged((object)this, EventArgs.Empty);
        }
        /// <summary>
        /// Adds a handler without a lock. It combines the handler with a snapshot and publishes the
        /// result with CompareExchange, retrying if another thread replaced the delegate in the
        /// meantime, so no concurrent add or remove is lost.
        /// </summary>
        public void AddShellHandler(EventHandler<EventArgs> handler)
        {
            EventHandler<EventArgs> current = shellStateChanged;
            EventHandler<EventArgs> original;
            do
            {
                original = current;
                EventHandler<EventArgs> combined = (EventHandler<EventArgs>)Delegate.Combine(original, handler);
                current = Interlocked.CompareExchange<EventHandler<EventArgs>>(ref shellStateChanged, combined, original);
            }
            while ((object)current != original);
        }
        /// <summary>
        /// Same retry loop as AddShellHandler, using Delegate.Remove. Removing a handler that is
        /// not subscribed leaves the list unchanged.
        /// </summary>
        public void RemoveShellHandler(EventHandler<EventArgs> handler)
        {
            EventHandler<EventArgs> current = shellStateChanged;
            EventHandler<EventArgs> original;
            do
            {
                original = current;
                EventHandler<EventArgs> reduced = (EventHandler<EventArgs>)Delegate.Remove(original, handler);
                current = Interlocked.CompareExchange<EventHandler<EventArgs>>(ref shellStateChanged, reduced, original);
            }
            while ((object)current != original);
        }

        private readonly Color highlightColor = Color.FromArgb(255, 221, 196);

        /// <summary>
        /// Background that UpdateShellState restores on the tag combo box when link kind is not
        /// selected.
        /// </summary>
        private readonly Color defaultColor = Color.White;
        /// <summary>
        /// Starts with an empty handler so that SetShellEnabled can invoke it without a null check.
        /// </summary>
        private EventHandler<EventArgs> shellStateChanged = delegate
        {
        };

        /// <summary>
        /// The order matters here. InitializeComponent must run before the controls are touched,
        /// and noticeLabel must exist before DisplayRequest writes its text. Handlers are not
        /// attached yet, so the radio buttons set in DisplayRequest fire nothing until a panel
        /// method attaches them.
        /// </summary>
        public RecordLinkControl(global::Accounting.LotPosition position, global::Accounting.IShellWindow window)
        {
            request = position.Request;
            lotPosition = position;
            shellWindow = window;
            InitializeComponent();
            // A width of 0 means no width limit. The height is capped at the caption label's
            // height, so a long summary stays on one line and AutoEllipsis trims it.
            summaryLabel.MaximumSize = new Size(0, summaryCaptionLabel.Height);
            tagComboBox.Items.AddRange(lotPosition.ListCategoryNames().ToArray());

            noticeLabel = new Label()
            {
                Name = StringTable.EFK(),
                Location = new Point(0, 0),
                Dock = DockStyle.Fill,
                BackColor = Color.FromArgb(255, 192, 192),
                Font = new Font(Font.FontFamily, 12f),
                AutoSize = false
            };
            DisplayRequest(request);
        }

        /// <summary>
        /// Fills the read-only fields, decides the kind, sets the link and then shows the panel for
        /// that kind. If the stored kind is neither South nor East, no radio button is checked, no
        /// panel is shown and the handlers stay detached.
        /// </summary>
        private void DisplayRequest(global::Accounting.Transaction2 item)
        {
            requestGroupBox.Text = lotPosition.Caption;
            amountTextBox.Text = lotPosition.FormatAmount(item.Amount);
            referenceTextBox.Text = item.Reference;
            payeeTextBox.Text = item.Payee;
            postedDateTextBox.Text = item.PostedDate.ToString(StringTable.ci());
            // A blank or whitespace source falls back to Category, and destination falls back to
            // Subcategory. SetLink below rewrites both boxes, using request.Category when its
            // arguments are null.
            sourceTextBox.Text = !string.IsNullOrWhiteSpace(item.Source) ? item.Source : item.Category;
            destinationTextBox.Text = !string.IsNullOrWhiteSpace(item.Destination) ? item.Destination : item.Subcategory;
            memoTextBox.Text = item.Memo;
            dueDateTextBox.Text = item.DueDate.ToString(StringTable.ci());
            UpdateKindAvailability(item.State);
            global::Accounting.Region kind = global::Accounting.Region.North;
            // A default Kind counts as unset, so the kind is derived from the state instead. For
            // example, a Warning request gets East and any other state gets South.
            if (item.Kind == default(global::Accounting.Region))
            {
                kind = GetDefaultKind(item.State);
            }
            else
            {
                kind = item.Kind;
            }
            linkKindRadioButton.Checked = kind == global::Accounting.Region.South;
            noticeKindRadioButton.Checked = kind == global::Accounting.Region.East;
            noticeLabel.Text = lotPosition.BuildDescription();
            // Guid.Empty counts as no link. The label can still show item.Source as a caption
            // while linkedRecordId stays null.
            if (item.Id != Guid.Empty)
            {
                SetLink(item.Id, item.Source, item.Destination);
            }
            else
            {
                SetLink(null, item.Source, item.Destination);
            }
            switch (kind)
            {
                case global::Accounting.Region.South:
                    ShowLinkPanel(item);
                    return;
                case global::Accounting.Region.East:
                    ShowNoticePanel();
                    return;
                default:
                    return;
            }
        }

        /// <summary>
        /// Writes the user's choices into item. Kind is only overwritten when one of the kind radio
        /// buttons is checked. Tag comes from the combo text and Owner from the summary label. The
        /// remaining fields are set to fixed values.
        /// </summary>
        public void ApplyShellState(global::Accounting.Transaction2 item)
        {
            if (linkKindRadioButton.Checked)
            {
                item.Kind = global::Accounting.Region.South;
            }
            else if (noticeKindRadioButton.Checked)
            {
                item.Kind = global::Accounting.Region.East;
            }
            if (linkedRecordId.HasValue)
            {
                // The position receives the linked id, or resets the request when there is no
                // link.
                lotPosition.AssignRequest(item, linkedRecordId.Value);
            }
            else
            {
                lotPosition.ResetRequest(item);
            }
            item.Tag = tagComboBox.Text;
            item.Label = StringTable.ao();
            item.Owner = summaryLabel.Text;
            item.Currency = StringTable.ao();
            item.IsCleared = false;
            item.CategoryId = Guid.Empty;
            item.BudgetId = Guid.Empty;
            item.IsRecurring = false;
            item.Position = 0;
        }

        private void ShowLinkMode()
        {
            ShowLinkPanel(request);
        }

        /// <summary>
        /// Detaching first stops the assignment to tagComboBox.Text from firing OnTagTextChanged
        /// while the panel is being rebuilt. ShowNotice(false) also makes the group visible again
        /// after ShowNoticePanel has hidden it.
        /// </summary>
        private void ShowLinkPanel(global::Accounting.Transaction2 item)
        {
            DetachHandlers();
            ShowNotice(false);
            linkGroupBox.Text = StringTable.EFk();
            SetLinkControlsEnabled(true);
            tagComboBox.Text = item.Tag;
            summaryLabel.Text = lotPosition.ComposeSummaryLine(referenceTextBox.Text, request.PostedDate, payeeTextBox.Text, item.Tag, StringTable.ao());
            UpdateShellState();
            AttachHandlers();
        }

        /// <summary>
        /// The notice text is shown only for Skipped or Warning requests. In any other state the
        /// whole link group is hidden until ShowLinkPanel shows it again.
        /// </summary>
        private void ShowNoticePanel()
        {
            DetachHandlers();
            linkGroupBox.Text = StringTable.EFL();
            if (request.State == global::Accounting.StatusCode.Skipped || request.State == global::Accounting.StatusCode.Warning)
            {
                ShowNotice(true);
                noticeLabel.Text = lotPosition.BuildDescription();
            }
            else
            {
                linkGroupBox.Visible = false;
            }
            UpdateShellState();
            AttachHandlers();
        }

        private void SetLinkControlsEnabled(bool enabled)
        {
            keepLinkRadioButton.Enabled = enabled;
            clearLinkRadioButton.Enabled = enabled;
            recordLinkLabel.Enabled = enabled;
            tagComboBox.Enabled = enabled;
        }

        /// <summary>
        /// A Warning request cannot choose link kind, which matches GetDefaultKind sending Warning
        /// requests to East.
        /// </summary>
        private void UpdateKindAvailability(global::Accounting.StatusCode state)
        {
            linkKindRadioButton.Enabled = !(state == global::Accounting.StatusCode.Warning);
        }

        private global::Accounting.Region GetDefaultKind(global::Accounting.StatusCode state)
        {
            if (state == global::Accounting.StatusCode.Warning)
            {
                return global::Accounting.Region.East;
            }

            return global::Accounting.Region.South;

        }

        /// <summary>
        /// Swaps the group's content between noticeLabel and linkTable. The Contains checks make
        /// repeated calls leave the controls as they are, so the group caption changes only when a
        /// swap actually happens.
        /// </summary>
        private void ShowNotice(bool visible)
        {
            if (visible)
            {
                if (!linkGroupBox.Controls.Contains(noticeLabel))
                {
                    linkGroupBox.Text = StringTable.EFl();
                    linkGroupBox.Controls.Remove((Control)linkTable);
                    linkGroupBox.Controls.Add(noticeLabel);
                }
            }
            else
            {
                if (!linkGroupBox.Controls.Contains((Control)linkTable))
                {
                    linkGroupBox.Text = StringTable.EFk();
                    linkGroupBox.Controls.Remove(noticeLabel);
                    Control control = linkTable;
                    linkGroupBox.Controls.Add(control);
                }
                linkGroupBox.Visible = true;
            }
        }

        private void ClearLink()
        {
            SetLink(null, null, null);
        }

        /// <summary>
        /// A null caption makes UpdateLinkLabel show its placeholder text and check clear-link.
        /// Null source or destination text falls back to request.Category.
        /// </summary>
        private void SetLink(Guid? recordId, string caption, string destination)
        {
            linkedRecordId = recordId;
            UpdateLinkLabel(caption);
            sourceTextBox.Text = caption ?? request.Category;
            destinationTextBox.Text = destination ?? request.Category;
        }

        /// <summary>
        /// A non-empty caption marks the record as linked and selects keep-link. Otherwise
        /// keep-link is disabled and clear-link is checked.
        /// </summary>
        private void UpdateLinkLabel(string caption)
        {
            if (!string.IsNullOrEmpty(caption))
            {
                recordLinkLabel.Text = caption;
                SetLinkStatus(true);
                keepLinkRadioButton.Enabled = true;
                keepLinkRadioButton.Checked = true;
                return;
            }
            recordLinkLabel.Text = StringTable.EFM();
            SetLinkStatus(false);
            keepLinkRadioButton.Enabled = false;
            // The handler is unhooked while clear-link is checked in code. If it ran, it would
            // call ClearLink and erase the id that SetLink has just stored, for example when a
            // looked-up record formats to an empty caption.
            if (handlersAttached)
            {
                clearLinkRadioButton.CheckedChanged -= new EventHandler(OnClearLinkCheckedChanged);
            }

            clearLinkRadioButton.Checked = true;
            if (handlersAttached)
            {
                clearLinkRadioButton.CheckedChanged += new EventHandler(OnClearLinkCheckedChanged);
            }
        }

        private void SetLinkStatus(bool linked)
        {
            linkStatusLabel.ForeColor = (linked ? Color.LimeGreen : Color.Red);
        }

        private void AttachHandlers()
        {
            linkKindRadioButton.CheckedChanged += new EventHandler(OnLinkKindCheckedChanged);
            noticeKindRadioButton.CheckedChanged += new EventHandler(OnNoticeKindCheckedChanged);
            clearLinkRadioButton.CheckedChanged += new EventHandler(OnClearLinkCheckedChanged);
            recordLinkLabel.LinkClicked += new LinkLabelLinkClickedEventHandler(OnRecordLinkClicked);
            tagComboBox.TextChanged += new EventHandler(OnTagTextChanged);
            handlersAttached = true;
        }

        private void DetachHandlers()
        {
            linkKindRadioButton.CheckedChanged -= new EventHandler(OnLinkKindCheckedChanged);
            noticeKindRadioButton.CheckedChanged -= new EventHandler(OnNoticeKindCheckedChanged);
            clearLinkRadioButton.CheckedChanged -= new EventHandler(OnClearLinkCheckedChanged);
            recordLinkLabel.LinkClicked -= new LinkLabelLinkClickedEventHandler(OnRecordLinkClicked);
            tagComboBox.TextChanged -= new EventHandler(OnTagTextChanged);
            handlersAttached = false;
        }

        /// <summary>
        /// When link kind is not selected, the shell is always enabled. When it is selected, the
        /// shell is enabled only if a record is linked, and the status label turns green or red to
        /// match. For example, link kind with linkedRecordId null gives enabled false and a red
        /// status.
        /// </summary>
        private void UpdateShellState()
        {
            if (!linkKindRadioButton.Checked)
            {
                SetShellEnabled(true);
                tagComboBox.BackColor = defaultColor;
                return;
            }
            bool enabled = true;
            if (!linkedRecordId.HasValue)
            {
                enabled = false;
                SetLinkStatus(false);
            }
            else
            {
                SetLinkStatus(true);
            }
            SetShellEnabled(enabled);
        }

        /// <summary>
        /// CheckedChanged fires for the button being unchecked as well as the one being checked, so
        /// only the newly checked button acts.
        /// </summary>
        private void OnLinkKindCheckedChanged(object sender, EventArgs e)
        {
            if (linkKindRadioButton.Checked)
            {
                ShowLinkMode();
            }
        }

        private void OnNoticeKindCheckedChanged(object sender, EventArgs e)
        {
            if (noticeKindRadioButton.Checked)
            {
                ShowNoticePanel();
            }
        }

        /// <summary>
        /// Rebuilds the summary line from the typed tag on every keystroke, then re-evaluates
        /// whether the shell is enabled.
        /// </summary>
        private void OnTagTextChanged(object sender, EventArgs e)
        {
            summaryLabel.Text = lotPosition.ComposeSummaryLine(referenceTextBox.Text, request.PostedDate, payeeTextBox.Text, tagComboBox.Text, StringTable.ao());
            UpdateShellState();
        }

        /// <summary>
        /// When a record is linked, this opens that record's window, passing the parent form, or
        /// null if the parent is not a Form. Otherwise it asks the shell for a window id.
        /// Guid.Empty leaves the link unchanged, and a failed lookup clears it.
        /// </summary>
        private void OnRecordLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            if (linkedRecordId.HasValue)
            {
                shellWindow.OpenShellWindow(linkedRecordId.Value, Parent as Form);
            }
            else
            {
                Guid guid = shellWindow.GetWindowId();
                if (guid != Guid.Empty)
                {
                    global::u.p.LinkedRecordInfo info = lotPosition.LookupKind(guid);
                    if (info != null)
                    {
                        string caption = lotPosition.FormatKind(info);
                        string destination = (!info.E() ? info.a : null);
                        SetLink(guid, caption, destination);
                    }
                    else
                    {
                        ClearLink();
                    }
                }
            }
            UpdateShellState();
        }

        /// <summary>
        /// Reacts only when clear-link becomes checked, because unchecking it also raises
        /// CheckedChanged.
        /// </summary>
        private void OnClearLinkCheckedChanged(object sender, EventArgs e)
        {
            if (clearLinkRadioButton.Checked)
            {
                ClearLink();
                UpdateShellState();
            }
        }
        /// <summary>
        /// Disposes the designer's component container when disposing, then lets the base class
        /// release the child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Designer layout. mainTable stacks the request group, the kind group and the link group,
        /// with the last group filling the remaining height. linkTable uses four rows plus a fifth
        /// row of zero height. Layout is suspended until every control has been placed.
        /// </summary>
        private void InitializeComponent()
        {
            linkGroupBox = new global::Accounting.LabeledGroupBox();
            linkTable = new TableLayoutPanel();
            linkModeTable = new TableLayoutPanel();
            optionSuffixLabel = new Label();
            keepLinkRadioButton = new RadioButton();
            clearLinkRadioButton = new RadioButton();
            optionPrefixLabel = new Label();
            summaryLabel = new Label();
            tagComboBox = new ComboBox();
            recordLinkLabel = new LinkLabel();
            linkModeLabel = new Label();
            summaryCaptionLabel = new Label();
            tagLabel = new Label();
            linkStatusLabel = new Label();
            kindGroupBox = new global::Accounting.LabeledGroupBox();
            kindTable = new TableLayoutPanel();
            noticeKindRadioButton = new RadioButton();
            linkKindRadioButton = new RadioButton();
            requestGroupBox = new global::Accounting.LabeledGroupBox();
            requestTable = new TableLayoutPanel();
            amountTable = new TableLayoutPanel();
            amountUnitLabel = new Label();
            amountTextBox = new TextBox();
            dueDateTextBox = new TextBox();
            dueDateLabel = new Label();
            payeeLabel = new Label();
            payeeTextBox = new TextBox();
            postedDateLabel = new Label();
            postedDateTextBox = new TextBox();
            destinationLabel = new Label();
            destinationTextBox = new TextBox();
            memoTextBox = new TextBox();
            sourceTextBox = new TextBox();
            amountLabel = new Label();
            memoLabel = new Label();
            referenceTextBox = new TextBox();
            referenceLabel = new Label();
            sourceLabel = new Label();
            mainTable = new TableLayoutPanel();
            linkGroupBox.SuspendLayout();
            linkTable.SuspendLayout();
            linkModeTable.SuspendLayout();
            kindGroupBox.SuspendLayout();
            kindTable.SuspendLayout();
            requestGroupBox.SuspendLayout();
            requestTable.SuspendLayout();
            amountTable.SuspendLayout();
            mainTable.SuspendLayout();
            SuspendLayout();
            linkGroupBox.AutoSize = true;
            linkGroupBox.BorderColor = Color.Black;
            linkGroupBox.Controls.Add(linkTable);
            linkGroupBox.Dock = DockStyle.Fill;
            linkGroupBox.FlatStyle = FlatStyle.Flat;
            linkGroupBox.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            linkGroupBox.Location = new Point(3, 209);
            linkGroupBox.Name = StringTable.EFm();
            linkGroupBox.Size = new Size(773, 111);
            linkGroupBox.TabIndex = 15;
            linkGroupBox.TabStop = false;
            linkGroupBox.Text = StringTable.EFk();
            linkTable.AutoSize = true;
            linkTable.ColumnCount = 2;
            linkTable.ColumnStyles.Add(new ColumnStyle());
            linkTable.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            linkTable.Controls.Add(linkModeTable, 1, 0);
            linkTable.Controls.Add(summaryLabel, 1, 3);
            linkTable.Controls.Add(tagComboBox, 1, 2);
            linkTable.Controls.Add(recordLinkLabel, 1, 1);
            linkTable.Controls.Add(linkModeLabel, 0, 0);
            linkTable.Controls.Add(summaryCaptionLabel, 0, 3);
            linkTable.Controls.Add(tagLabel, 0, 2);
            linkTable.Controls.Add(linkStatusLabel, 0, 1);
            linkTable.Dock = DockStyle.Fill;
            linkTable.Location = new Point(3, 17);
            linkTable.Margin = new Padding(0);
            linkTable.Name = StringTable.EFN();
            linkTable.RowCount = 5;
            linkTable.RowStyles.Add(new RowStyle());
            linkTable.RowStyles.Add(new RowStyle());
            linkTable.RowStyles.Add(new RowStyle());
            linkTable.RowStyles.Add(new RowStyle());
            linkTable.RowStyles.Add(new RowStyle(SizeType.Absolute, 0f));
            linkTable.Size = new Size(767, 91);
            linkTable.TabIndex = 18;
            linkModeTable.AutoSize = true;
            linkModeTable.ColumnCount = 4;
            linkModeTable.ColumnStyles.Add(new ColumnStyle());
            linkModeTable.ColumnStyles.Add(new ColumnStyle());
            linkModeTable.ColumnStyles.Add(new ColumnStyle());
            linkModeTable.ColumnStyles.Add(new ColumnStyle());
            linkModeTable.Controls.Add(optionSuffixLabel, 3, 0);
            linkModeTable.Controls.Add(keepLinkRadioButton, 1, 0);
            linkModeTable.Controls.Add(clearLinkRadioButton, 2, 0);
            linkModeTable.Controls.Add(optionPrefixLabel, 0, 0);
            linkModeTable.Location = new Point(140, 0);
            linkModeTable.Margin = new Padding(0);
            linkModeTable.Name = StringTable.EFn();
            linkModeTable.RowCount = 1;
            linkModeTable.RowStyles.Add(new RowStyle());
            linkModeTable.Size = new Size(386, 23);
            linkModeTable.TabIndex = 19;
            optionSuffixLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            optionSuffixLabel.AutoSize = true;
            optionSuffixLabel.Location = new Point(372, 0);
            optionSuffixLabel.Margin = new Padding(0, 0, 3, 0);
            optionSuffixLabel.Name = StringTable.EFO();
            optionSuffixLabel.Size = new Size(11, 23);
            optionSuffixLabel.TabIndex = 3;
            optionSuffixLabel.Text = StringTable.aB();
            optionSuffixLabel.TextAlign = ContentAlignment.MiddleLeft;
            keepLinkRadioButton.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            keepLinkRadioButton.AutoSize = true;
            keepLinkRadioButton.Checked = true;
            keepLinkRadioButton.Enabled = false;
            keepLinkRadioButton.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Underline, GraphicsUnit.Point, 204);
            keepLinkRadioButton.Location = new Point(14, 3);
            keepLinkRadioButton.Margin = new Padding(0, 3, 3, 3);
            keepLinkRadioButton.Name = StringTable.EFo();
            keepLinkRadioButton.Size = new Size(171, 17);
            keepLinkRadioButton.TabIndex = 1;
            keepLinkRadioButton.TabStop = true;
            keepLinkRadioButton.Text = StringTable.EFP();
            keepLinkRadioButton.UseVisualStyleBackColor = true;
            clearLinkRadioButton.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            clearLinkRadioButton.AutoSize = true;
            clearLinkRadioButton.Enabled = false;
            clearLinkRadioButton.Location = new Point(191, 3);
            clearLinkRadioButton.Margin = new Padding(3, 3, 0, 3);
            clearLinkRadioButton.Name = StringTable.EFp();
            clearLinkRadioButton.Size = new Size(181, 17);
            clearLinkRadioButton.TabIndex = 2;
            clearLinkRadioButton.Text = StringTable.EFQ();
            clearLinkRadioButton.UseVisualStyleBackColor = true;
            optionPrefixLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right);
            optionPrefixLabel.AutoSize = true;
            optionPrefixLabel.Location = new Point(3, 0);
            optionPrefixLabel.Margin = new Padding(3, 0, 0, 0);
            optionPrefixLabel.Name = StringTable.EFq();
            optionPrefixLabel.Size = new Size(11, 23);
            optionPrefixLabel.TabIndex = 4;
            optionPrefixLabel.Text = StringTable.nx();
            optionPrefixLabel.TextAlign = ContentAlignment.MiddleLeft;
            summaryLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            summaryLabel.AutoEllipsis = true;
            summaryLabel.AutoSize = true;
            summaryLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            summaryLabel.ForeColor = Color.Black;
            summaryLabel.Location = new Point(143, 66);
            summaryLabel.Name = StringTable.EFR();
            summaryLabel.Size = new Size(129, 18);
            summaryLabel.TabIndex = 1;
            summaryLabel.TabStop = true;
            summaryLabel.Text = StringTable.EFr();
            summaryLabel.TextAlign = ContentAlignment.MiddleLeft;
            summaryLabel.UseCompatibleTextRendering = true;
            tagComboBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            tagComboBox.BackColor = Color.White;
            tagComboBox.Location = new Point(143, 42);
            tagComboBox.Name = StringTable.EFS();
            tagComboBox.Size = new Size(621, 21);
            tagComboBox.TabIndex = 3;
            recordLinkLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            recordLinkLabel.AutoSize = true;
            recordLinkLabel.Location = new Point(140, 23);
            recordLinkLabel.Margin = new Padding(0, 0, 3, 0);
            recordLinkLabel.Name = StringTable.EFs();
            recordLinkLabel.Size = new Size(139, 16);
            recordLinkLabel.TabIndex = 4;
            recordLinkLabel.TabStop = true;
            recordLinkLabel.Text = StringTable.EFT();
            recordLinkLabel.TextAlign = ContentAlignment.MiddleLeft;
            linkModeLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            linkModeLabel.AutoSize = true;
            linkModeLabel.Location = new Point(3, 0);
            linkModeLabel.Name = StringTable.EFt();
            linkModeLabel.Size = new Size(134, 23);
            linkModeLabel.TabIndex = 0;
            linkModeLabel.Text = StringTable.EFU();
            linkModeLabel.TextAlign = ContentAlignment.MiddleLeft;
            summaryCaptionLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            summaryCaptionLabel.AutoSize = true;
            summaryCaptionLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            summaryCaptionLabel.Location = new Point(3, 66);
            summaryCaptionLabel.Name = StringTable.EFu();
            summaryCaptionLabel.Size = new Size(125, 18);
            summaryCaptionLabel.TabIndex = 0;
            summaryCaptionLabel.Text = StringTable.EFV();
            summaryCaptionLabel.TextAlign = ContentAlignment.MiddleLeft;
            tagLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            tagLabel.AutoSize = true;
            tagLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            tagLabel.Location = new Point(3, 39);
            tagLabel.Name = StringTable.EFv();
            tagLabel.Size = new Size(127, 27);
            tagLabel.TabIndex = 0;
            tagLabel.Text = StringTable.EFW();
            tagLabel.TextAlign = ContentAlignment.MiddleLeft;
            linkStatusLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right);
            linkStatusLabel.AutoSize = true;
            linkStatusLabel.Font = new Font(StringTable.bs(), 9.75f, FontStyle.Regular, GraphicsUnit.Point, 204);
            linkStatusLabel.ForeColor = Color.Lime;
            linkStatusLabel.Location = new Point(127, 23);
            linkStatusLabel.Margin = new Padding(3, 0, 0, 0);
            linkStatusLabel.Name = StringTable.EFw();
            linkStatusLabel.Size = new Size(13, 16);
            linkStatusLabel.TabIndex = 20;
            linkStatusLabel.Text = StringTable.TC();
            linkStatusLabel.TextAlign = ContentAlignment.MiddleRight;
            kindGroupBox.AutoSize = true;
            kindGroupBox.BorderColor = Color.Black;
            kindGroupBox.Controls.Add(kindTable);
            kindGroupBox.Dock = DockStyle.Fill;
            kindGroupBox.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            kindGroupBox.Location = new Point(3, 137);
            kindGroupBox.Name = StringTable.EFX();
            kindGroupBox.Size = new Size(773, 66);
            kindGroupBox.TabIndex = 14;
            kindGroupBox.TabStop = false;
            kindGroupBox.Text = StringTable.EFx();
            kindTable.AutoSize = true;
            kindTable.ColumnCount = 1;
            kindTable.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            kindTable.Controls.Add(noticeKindRadioButton, 0, 1);
            kindTable.Controls.Add(linkKindRadioButton, 0, 0);
            kindTable.Dock = DockStyle.Fill;
            kindTable.Location = new Point(3, 17);
            kindTable.Margin = new Padding(0);
            kindTable.Name = StringTable.EFY();
            kindTable.RowCount = 2;
            kindTable.RowStyles.Add(new RowStyle());
            kindTable.RowStyles.Add(new RowStyle());
            kindTable.Size = new Size(767, 46);
            kindTable.TabIndex = 18;
            noticeKindRadioButton.AutoSize = true;
            noticeKindRadioButton.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            noticeKindRadioButton.Location = new Point(3, 26);
            noticeKindRadioButton.Name = StringTable.EFy();
            noticeKindRadioButton.Size = new Size(348, 17);
            noticeKindRadioButton.TabIndex = 2;
            noticeKindRadioButton.TabStop = true;
            noticeKindRadioButton.Text = StringTable.EFZ();
            noticeKindRadioButton.UseVisualStyleBackColor = true;
            linkKindRadioButton.AutoSize = true;
            linkKindRadioButton.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            linkKindRadioButton.Location = new Point(3, 3);
            linkKindRadioButton.Name = StringTable.EFz();
            linkKindRadioButton.Size = new Size(242, 17);
            linkKindRadioButton.TabIndex = 1;
            linkKindRadioButton.TabStop = true;
            linkKindRadioButton.Text = StringTable.EfA();
            linkKindRadioButton.UseVisualStyleBackColor = true;
            requestGroupBox.AutoSize = true;
            requestGroupBox.BorderColor = Color.Black;
            requestGroupBox.Controls.Add(requestTable);
            requestGroupBox.Dock = DockStyle.Fill;
            requestGroupBox.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            requestGroupBox.Location = new Point(3, 3);
            requestGroupBox.Name = StringTable.Efa();
            requestGroupBox.Size = new Size(773, 128);
            requestGroupBox.TabIndex = 13;
            requestGroupBox.TabStop = false;
            requestGroupBox.Text = StringTable.EfB();
            requestTable.AutoSize = true;
            requestTable.ColumnCount = 6;
            requestTable.ColumnStyles.Add(new ColumnStyle());
            requestTable.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            requestTable.ColumnStyles.Add(new ColumnStyle());
            requestTable.ColumnStyles.Add(new ColumnStyle());
            requestTable.ColumnStyles.Add(new ColumnStyle());
            requestTable.ColumnStyles.Add(new ColumnStyle());
            requestTable.Controls.Add(amountTable, 1, 0);
            requestTable.Controls.Add(dueDateTextBox, 5, 0);
            requestTable.Controls.Add(payeeLabel, 2, 1);
            requestTable.Controls.Add(payeeTextBox, 3, 1);
            requestTable.Controls.Add(postedDateLabel, 4, 1);
            requestTable.Controls.Add(postedDateTextBox, 5, 1);
            requestTable.Controls.Add(destinationLabel, 4, 2);
            requestTable.Controls.Add(destinationTextBox, 5, 2);
            requestTable.Controls.Add(memoTextBox, 1, 3);
            requestTable.Controls.Add(sourceTextBox, 1, 2);
            requestTable.Controls.Add(amountLabel, 0, 0);
            requestTable.Controls.Add(memoLabel, 0, 3);
            requestTable.Controls.Add(referenceTextBox, 1, 1);
            requestTable.Controls.Add(referenceLabel, 0, 1);
            requestTable.Controls.Add(sourceLabel, 0, 2);
            requestTable.Controls.Add(dueDateLabel, 3, 0);
            requestTable.Dock = DockStyle.Fill;
            requestTable.Location = new Point(3, 17);
            requestTable.Margin = new Padding(0);
            requestTable.Name = StringTable.Efb();
            requestTable.RowCount = 4;
            requestTable.RowStyles.Add(new RowStyle());
            requestTable.RowStyles.Add(new RowStyle());
            requestTable.RowStyles.Add(new RowStyle());
            requestTable.RowStyles.Add(new RowStyle());
            requestTable.Size = new Size(767, 108);
            requestTable.TabIndex = 18;
            amountTable.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            amountTable.AutoSize = true;
            amountTable.ColumnCount = 2;
            requestTable.SetColumnSpan(amountTable, 2);
            amountTable.ColumnStyles.Add(new ColumnStyle());
            amountTable.ColumnStyles.Add(new ColumnStyle());
            amountTable.Controls.Add(amountUnitLabel, 1, 0);
            amountTable.Controls.Add(amountTextBox, 0, 0);
            amountTable.Location = new Point(128, 0);
            amountTable.Margin = new Padding(0);
            amountTable.Name = StringTable.EfC();
            amountTable.RowCount = 1;
            amountTable.RowStyles.Add(new RowStyle());
            amountTable.Size = new Size(124, 27);
            amountTable.TabIndex = 19;
            amountUnitLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            amountUnitLabel.AutoSize = true;
            amountUnitLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            amountUnitLabel.Location = new Point(92, 0);
            amountUnitLabel.Name = StringTable.Efc();
            amountUnitLabel.Size = new Size(29, 27);
            amountUnitLabel.TabIndex = 3;
            amountUnitLabel.Text = StringTable.nH();
            amountUnitLabel.TextAlign = ContentAlignment.MiddleLeft;
            amountTextBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            amountTextBox.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            amountTextBox.Location = new Point(3, 3);
            amountTextBox.MaximumSize = new Size(100, 0);
            amountTextBox.Name = StringTable.EfD();
            amountTextBox.ReadOnly = true;
            amountTextBox.Size = new Size(83, 21);
            amountTextBox.TabIndex = 2;
            amountTextBox.TabStop = false;
            amountTextBox.TextAlign = HorizontalAlignment.Right;
            dueDateTextBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            dueDateTextBox.Location = new Point(641, 3);
            dueDateTextBox.Name = StringTable.Efd();
            dueDateTextBox.ReadOnly = true;
            dueDateTextBox.Size = new Size(123, 21);
            dueDateTextBox.TabIndex = 19;
            dueDateTextBox.TabStop = false;
            dueDateLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right);
            dueDateLabel.AutoSize = true;
            requestTable.SetColumnSpan(dueDateLabel, 2);
            dueDateLabel.Location = new Point(551, 0);
            dueDateLabel.Name = StringTable.EfE();
            dueDateLabel.Size = new Size(84, 27);
            dueDateLabel.TabIndex = 18;
            dueDateLabel.Text = StringTable.Efe();
            dueDateLabel.TextAlign = ContentAlignment.MiddleLeft;
            payeeLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right);
            payeeLabel.AutoSize = true;
            payeeLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            payeeLabel.Location = new Point(515, 27);
            payeeLabel.Name = StringTable.EfF();
            payeeLabel.Size = new Size(20, 27);
            payeeLabel.TabIndex = 2;
            payeeLabel.Text = StringTable.@and();
            payeeLabel.TextAlign = ContentAlignment.MiddleLeft;
            payeeTextBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            payeeTextBox.Location = new Point(541, 30);
            payeeTextBox.Name = StringTable.Eff();
            payeeTextBox.ReadOnly = true;
            payeeTextBox.Size = new Size(56, 21);
            payeeTextBox.TabIndex = 3;
            payeeTextBox.TabStop = false;
            postedDateLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right);
            postedDateLabel.AutoSize = true;
            postedDateLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            postedDateLabel.Location = new Point(616, 27);
            postedDateLabel.Name = StringTable.EfG();
            postedDateLabel.Size = new Size(19, 27);
            postedDateLabel.TabIndex = 4;
            postedDateLabel.Text = StringTable.Efg();
            postedDateLabel.TextAlign = ContentAlignment.MiddleLeft;
            postedDateTextBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            postedDateTextBox.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            postedDateTextBox.Location = new Point(641, 30);
            postedDateTextBox.Name = StringTable.EfH();
            postedDateTextBox.ReadOnly = true;
            postedDateTextBox.Size = new Size(123, 21);
            postedDateTextBox.TabIndex = 5;
            postedDateTextBox.TabStop = false;
            destinationLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right);
            destinationLabel.AutoSize = true;
            destinationLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            destinationLabel.Location = new Point(603, 54);
            destinationLabel.Name = StringTable.Efh();
            destinationLabel.Size = new Size(32, 27);
            destinationLabel.TabIndex = 0;
            destinationLabel.Text = StringTable.CCr();
            destinationLabel.TextAlign = ContentAlignment.MiddleLeft;
            destinationTextBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            destinationTextBox.Location = new Point(641, 57);
            destinationTextBox.Name = StringTable.dny();
            destinationTextBox.ReadOnly = true;
            destinationTextBox.Size = new Size(123, 21);
            destinationTextBox.TabIndex = 2;
            destinationTextBox.TabStop = false;
            memoTextBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            requestTable.SetColumnSpan(memoTextBox, 5);
            memoTextBox.Location = new Point(131, 84);
            memoTextBox.Name = StringTable.EfI();
            memoTextBox.ReadOnly = true;
            memoTextBox.Size = new Size(633, 21);
            memoTextBox.TabIndex = 1;
            memoTextBox.TabStop = false;
            sourceTextBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            requestTable.SetColumnSpan(sourceTextBox, 3);
            sourceTextBox.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            sourceTextBox.Location = new Point(131, 57);
            sourceTextBox.Name = StringTable.Efi();
            sourceTextBox.ReadOnly = true;
            sourceTextBox.Size = new Size(466, 21);
            sourceTextBox.TabIndex = 1;
            sourceTextBox.TabStop = false;
            amountLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            amountLabel.AutoSize = true;
            amountLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            amountLabel.Location = new Point(3, 0);
            amountLabel.Name = StringTable.EfJ();
            amountLabel.Size = new Size(89, 27);
            amountLabel.TabIndex = 1;
            amountLabel.Text = StringTable.Efj();
            amountLabel.TextAlign = ContentAlignment.MiddleLeft;
            memoLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            memoLabel.AutoSize = true;
            memoLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            memoLabel.Location = new Point(3, 81);
            memoLabel.Name = StringTable.EfK();
            memoLabel.Size = new Size(118, 27);
            memoLabel.TabIndex = 0;
            memoLabel.Text = StringTable.Efk();
            memoLabel.TextAlign = ContentAlignment.MiddleLeft;
            referenceTextBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            referenceTextBox.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            referenceTextBox.Location = new Point(131, 30);
            referenceTextBox.Name = StringTable.EfL();
            referenceTextBox.ReadOnly = true;
            referenceTextBox.Size = new Size(378, 21);
            referenceTextBox.TabIndex = 1;
            referenceTextBox.TabStop = false;
            referenceLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            referenceLabel.AutoSize = true;
            referenceLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            referenceLabel.Location = new Point(3, 27);
            referenceLabel.Name = StringTable.Efl();
            referenceLabel.Size = new Size(122, 27);
            referenceLabel.TabIndex = 0;
            referenceLabel.Text = StringTable.EfM();
            referenceLabel.TextAlign = ContentAlignment.MiddleLeft;
            sourceLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left);
            sourceLabel.AutoSize = true;
            sourceLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            sourceLabel.Location = new Point(3, 54);
            sourceLabel.Name = StringTable.Efm();
            sourceLabel.Size = new Size(75, 27);
            sourceLabel.TabIndex = 0;
            sourceLabel.Text = StringTable.EfN();
            sourceLabel.TextAlign = ContentAlignment.MiddleLeft;
            mainTable.AutoSize = true;
            mainTable.ColumnCount = 1;
            mainTable.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            mainTable.Controls.Add(linkGroupBox, 0, 2);
            mainTable.Controls.Add(requestGroupBox, 0, 0);
            mainTable.Controls.Add(kindGroupBox, 0, 1);
            mainTable.Dock = DockStyle.Fill;
            mainTable.Location = new Point(0, 0);
            mainTable.Margin = new Padding(0);
            mainTable.Name = StringTable.CSy();
            mainTable.RowCount = 3;
            mainTable.RowStyles.Add(new RowStyle());
            mainTable.RowStyles.Add(new RowStyle());
            mainTable.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            mainTable.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
            mainTable.Size = new Size(779, 323);
            mainTable.TabIndex = 16;
            AutoScaleMode = AutoScaleMode.Inherit;
            AutoSize = true;
            Controls.Add(mainTable);
            Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            Margin = new Padding(0);
            Name = StringTable.Efn();
            Size = new Size(712, 323);
            linkGroupBox.ResumeLayout(false);
            linkGroupBox.PerformLayout();
            linkTable.ResumeLayout(false);
            linkTable.PerformLayout();
            linkModeTable.ResumeLayout(false);
            linkModeTable.PerformLayout();
            kindGroupBox.ResumeLayout(false);
            kindGroupBox.PerformLayout();
            kindTable.ResumeLayout(false);
            kindTable.PerformLayout();
            requestGroupBox.ResumeLayout(false);
            requestGroupBox.PerformLayout();
            requestTable.ResumeLayout(false);
            requestTable.PerformLayout();
            amountTable.ResumeLayout(false);
            amountTable.PerformLayout();
            mainTable.ResumeLayout(false);
            mainTable.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
