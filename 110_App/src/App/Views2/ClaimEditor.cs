/*
 * Shows one claim record as an editable form and writes the user's choices back into a record. The
 * constructor reads the claim, its pledge details and its lease entries from the LotPosition.
 * LoadClaim then fills the read-only claim fields, enables the registry-kind radio buttons that
 * the record's status allows, and calls one of four Show* methods. Each Show* method detaches the
 * event handlers, rebuilds the holder section, updates the confirmation flag and reattaches the
 * handlers. The fields registryCreditorId, sourceRecordId and pledgeHolderId carry the current
 * linking between those views, and ApplyShellState copies them into a record. UpdateConfirmation
 * drives the confirmed flag, which the host observes through the IShellState handler methods.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using App.Resources;

namespace App.Views2 {
    /// <summary>
    /// Анкета кредитора
    /// </summary>
    internal class ClaimEditor : UserControl, Accounting.IShellState {
        private const string LegalEntityQueue1 = "в 1-ю очередь (судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)";
        private const string LegalEntityQueue2 = "в 2-ю очередь (заработная плата)";
        private const string LegalEntityQueue3 = "в 3-ю очередь (оплата деятельности лиц, привлеченных АУ)";
        private const string LegalEntityQueue4 = "в 4-ю очередь (эксплуатационные платежи)";
        private const string LegalEntityQueue5 = "в 5-ю очередь (иные платежи)";
        private const string CitizenQueue1 = "в 1-ю очередь (алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)";
        private const string CitizenQueue2 = "в 2-ю очередь (заработная плата)";
        private const string CitizenQueue3 = "в 3-ю очередь (плата за жилое помещение и коммунальные услуги)";
        private const string CitizenQueue4 = "в 4-ю очередь (иные платежи)";

        /// <summary>
        /// Filled once in the constructor. FillPledgeHolders adds combo items in this list's order,
        /// so ShowPledgeHolder can index this list with holderComboBox.SelectedIndex.
        /// </summary>
        private IList<Accounting.RecordDetail> pledgeDetails; /// Реквизиты сведений во вкладке "Сведения о залоге"
        private IList<Accounting.LedgerEntry> leaseEntries; /// Реквизиты сведений во вкладке "Сведения о правах аренды"        

        /// <summary>
        /// Id of the record that openRecordLinkLabel opens. It comes from a pledge detail's
        /// ParentKey or a lease entry's Id and is null in the general group. ApplyShellState saves
        /// it as CategoryId, writing Guid.Empty for null.
        /// </summary>
        private Guid? sourceRecordId;
        /// <summary>
        /// Linked creditor id. When it is set, ApplyShellState calls AssignRequest with it, and
        /// otherwise ResetRequest. The general group counts as confirmed only while it has a value.
        /// </summary>
        private Guid? registryCreditorId; 
        /// <summary>
        /// Saved as BudgetId, which FillPledgeHolders matches against each pledge detail's Key to
        /// restore the selection.
        /// </summary>
        private Guid? pledgeHolderId; /// GUID второго кредитора владельца залога или арендодателя

        /// <summary>
        /// Record loaded in the constructor. Summary lines read its PostedDate, pledge and lease
        /// warnings read its Amount, and SetRegistryData falls back to its Category and
        /// Subcategory.
        /// </summary>
        private Accounting.Transaction2 claim; ///<summary>Кредитор</summary>

        /// <summary>
        /// True between AttachHandlers and DetachHandlers. SetRegistryLink uses it to unhook and
        /// rehook the unverified handler only while that handler is actually subscribed.
        /// </summary>
        private bool handlersAttached = false;

        private Accounting.LotPosition position;
        private readonly Accounting.IShellWindow shellWindow;

        private Label warningLabel;

        private bool confirmed = false;

        /// <summary>Флаг успешной проверки сведений о кредиторе в ЕФРСБ</summary>
        public bool IsShellEnabled() {
            return confirmed;
        }

        /// <summary>
        /// Raises confirmedChanged on every call, even when the value does not change.
        /// </summary>
        public void SetShellEnabled(bool value) {
            this.confirmed = value;
            this.confirmedChanged?.Invoke(this, EventArgs.Empty);
        }

        public void AddShellHandler(EventHandler<EventArgs> handler) {
            this.confirmedChanged += handler;
        }

        public void RemoveShellHandler(EventHandler<EventArgs> handler) {
            this.confirmedChanged -= handler;
        }

        /// <summary>
        /// Starts as an empty delegate, so the event still has a target after every external
        /// handler is removed.
        /// </summary>
        private System.EventHandler<System.EventArgs> confirmedChanged = delegate { return; };

        private System.ComponentModel.IContainer components;

        private readonly Color highlightColor = Color.FromArgb(255, 221, 196);
        /// <summary>
        /// UpdateConfirmation resets the holder name and address backgrounds to this colour
        /// whenever the general group is not selected.
        /// </summary>
        private readonly Color normalColor = Color.White;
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
        private Label memoLabel;
        private Label sourceLabel;
        private Accounting.LabeledGroupBox claimGroupBox;
        private Accounting.LabeledGroupBox registryGroupBox;
        private ComboBox holderComboBox;
        private RadioButton securedRadioButton;
        private RadioButton generalRadioButton;
        private RadioButton individualRadioButton;
        private Accounting.LabeledGroupBox holderGroupBox;
        private CheckBox queueCheckBox;
        private ComboBox queueComboBox;
        private Label queueLabel;
        private Label holderFlagHintLabel;
        private CheckBox holderFlagCheckBox;
        private Label holderNameLabel;
        private TextBox holderDetailsTextBox;
        private Label holderDetailsLabel;
        private Dialogs2.ItemPickerControl holderAddressPicker;
        private Label holderAddressLabel;
        private Label propertyLocationLabel;
        private Label propertyLocationCaption;
        private LinkLabel openRecordLinkLabel;
        private ComboBox holderNameComboBox;
        private TextBox memoTextBox;
        private Label destinationLabel;
        private TextBox destinationTextBox;
        private LinkLabel registryLinkLabel;
        private Label registrySuffixLabel;
        private RadioButton unverifiedRadioButton;
        private RadioButton verifiedRadioButton;
        private Label registryCaptionLabel;
        private TextBox dueDateTextBox;
        private Label dueDateLabel;
        private Label pledgeWarningLabel;
        private TableLayoutPanel claimLayout;
        private TableLayoutPanel amountLayout;
        private TableLayoutPanel registryLayout;
        private TableLayoutPanel holderLayout;
        private TableLayoutPanel verificationLayout;
        private Label registryPrefixLabel;
        private TableLayoutPanel holderFlagLayout;
        private FlowLayoutPanel queueFlowPanel;
        private TableLayoutPanel queueLayout;
        private TableLayoutPanel mainLayout;
        private Label verificationMarkLabel;
        private RadioButton leaseRadioButton;
        private Label leaseWarningLabel;

        /// <summary>Инициализация анкеты кредитора</summary>
        public ClaimEditor(Accounting.LotPosition lotPosition, Accounting.IShellWindow window) {
            position = lotPosition;

            // The record and both lists are read before InitializeComponent, and the controls are
            // filled only by LoadClaim at the end.
            claim = position.Request(); /// Инициализируем анкету кредитора

            pledgeDetails = position.BuildLots(); /// Реквизиты сведений во вкладке "Сведения о залоге"
            leaseEntries = position.GetEntries();  /// Реквизиты сведений во вкладке "Сведения о правах аренды"

            shellWindow = window; 

            Boolean canEdit = position.CanEdit();

            // Must run before the MaximumSize lines below, which read the heights of
            // designer-created controls.
            this.InitializeComponent();
            // A width of 0 means no width cap. The height cap of one caption row stops a long
            // summary from growing the row; the label's AutoEllipsis clips it instead.
            this.propertyLocationLabel.MaximumSize = new System.Drawing.Size(0, this.propertyLocationCaption.Height);
            // Caps the warning to the secured radio button's height plus its vertical margins, so
            // the warning stays on that button's row.
            this.pledgeWarningLabel.MaximumSize = new Size(0, this.securedRadioButton.Height + this.securedRadioButton.Margin.Vertical);
            this.leaseWarningLabel.MaximumSize = new Size(0, this.leaseRadioButton.Height + this.leaseRadioButton.Margin.Vertical);

            // Editable positions get five queue entries and read-only ones get six.
            // ApplyShellState stores only the selected index, so one stored Position can show a
            // different caption depending on CanEdit.
            if (canEdit) {
                this.queueComboBox.Items.AddRange(new object[] {
                StringTable.EfO(),
                StringTable.Efo(),
                StringTable.EfP(),
                StringTable.Efp(),
                StringTable.EfQ() });
            }
            else {
                this.queueComboBox.Items.AddRange(new object[] {
                StringTable.EfO(),
                StringTable.Efq(),
                StringTable.EfP(),
                StringTable.EfR(),
                StringTable.Efr(),
                StringTable.EfS()});
            }

            // Replaces the designer's 525 with the widest item's measured text width.
            queueComboBox.DropDownWidth = this.MeasureDropDownWidth(queueComboBox);

            // Suggestions for the holder name. The user can still type any text, because the combo
            // keeps its default editable style.
            holderNameComboBox.Items.AddRange(position.ListStatusNames().ToArray());

            this.holderAddressPicker.Bind(Dialogs2.SourceCatalog.Source22, false, string.Empty, new string[0], false, -1);

            // Created in code and not added to any container here. ShowWarningPanel swaps it into
            // holderGroupBox in place of holderLayout.
            this.warningLabel = new Label {
                Name = StringTable.EFK(),
                Location = new Point(0, 0),
                Dock = DockStyle.Fill,
                BackColor = Color.FromArgb(255, 192, 192),
                Font = new Font(this.Font.FontFamily, 12.0f),
                AutoSize = false
            };

            // Runs while no handlers are attached, so setting Checked on the radio buttons does
            // not trigger a second Show* call. The chosen Show* method attaches the handlers at
            // its end.
            this.LoadClaim(this.claim);
        }

        #region YRegion_5

        /// <summary>Инициализация интерфейса</summary>
        private void LoadClaim(Accounting.Transaction2 record) {
            claimGroupBox.Text = position.Caption();
            amountTextBox.Text = position.FormatAmount(record.Amount);
            referenceTextBox.Text = record.Reference;
            payeeTextBox.Text = record.Payee;
            postedDateTextBox.Text = record.PostedDate.ToString(StringTable.ci());
            // SetRegistryData below rewrites this box. It uses record.Source whenever Source is
            // non-null, and Category only when Source is null.
            sourceTextBox.Text = !string.IsNullOrWhiteSpace(record.Source) ? record.Source : record.Category;
            destinationTextBox.Text = !string.IsNullOrWhiteSpace(record.Destination) ? record.Destination : record.Subcategory;
            memoTextBox.Text = record.Memo;
            dueDateTextBox.Text = record.DueDate.ToString(StringTable.ci());

            // Enables radio buttons before any is checked, so the choice below respects the
            // record's status.
            this.EnableRegistryOptions(record.State);

            // North means no stored kind. In that case the kind comes from the status; for
            // example, Ok maps to East, which checks individualRadioButton.
            Accounting.Region kind = Accounting.Region.North;
            if (record.Kind == Accounting.Region.North) { 
                kind = GetDefaultKind(record.State);
            } else { 
                kind = record.Kind;
            }

            // Exactly one button is checked for South, East, West or Central. Any other kind
            // leaves all four unchecked, and the switch below then shows no group.
            generalRadioButton.Checked = kind == Accounting.Region.South;
            individualRadioButton.Checked = kind == Accounting.Region.East;
            securedRadioButton.Checked = kind == Accounting.Region.West;
            leaseRadioButton.Checked = kind == Accounting.Region.Central;

            warningLabel.Text = position.BuildDescription();

            // Guid.Empty counts as not linked, so registryCreditorId stays null and a general
            // claim starts unconfirmed.
            if (record.Id != Guid.Empty) {
                SetRegistryData(record.Id, record.Source, record.Destination);
            }
            else { 
                SetRegistryData(null, record.Source, record.Destination);
            }
          
            switch (kind) {
                case Accounting.Region.South:
                    ShowGeneralGroup(record);
                    break;
                case Accounting.Region.East:
                    ShowIndividual();
                    break;
                case Accounting.Region.West:
                    ShowPledgeGroup();
                    break;
                case Accounting.Region.Central:
                    ShowLeaseGroup();
                    break;
            }
        }

        /// <summary>
        /// Copies the control state into the record. If no radio button is checked, record.Kind
        /// keeps its previous value.
        /// </summary>
        public void ApplyShellState(Accounting.Transaction2 record) {
            if (generalRadioButton.Checked) {
                record.Kind = Accounting.Region.South;
            }
            else if (individualRadioButton.Checked) { 
                record.Kind = Accounting.Region.East;
            }
            else if (securedRadioButton.Checked) {
                record.Kind = Accounting.Region.West;
            }
            else if (leaseRadioButton.Checked) {
                record.Kind = Accounting.Region.Central;
            }

            if (registryCreditorId.HasValue) {
                position.AssignRequest(record, registryCreditorId.Value);
            } else { 
                position.ResetRequest(record);
            }

            // The holder fields are copied from the controls whatever kind is selected.
            record.Tag = holderNameComboBox.Text;
            record.Label = holderAddressPicker.ItemsListView().Text;
            record.Owner = propertyLocationLabel.Text;
            record.Currency = holderDetailsTextBox.Text;
            record.IsCleared = holderFlagCheckBox.Checked;
            // Null is stored as Guid.Empty, which FillLessors and FillPledgeHolders treat as no
            // saved selection.
            record.CategoryId = sourceRecordId.HasValue ? sourceRecordId.Value : Guid.Empty;
            record.BudgetId = pledgeHolderId.HasValue ? pledgeHolderId.Value : Guid.Empty;
            // Index 0 and -1 both mean no queue. For example, SelectedIndex 3 gives IsRecurring
            // true and Position 3, while SelectedIndex 0 gives false and 0.
            record.IsRecurring = queueComboBox.SelectedIndex > 0;

            record.Position = record.IsRecurring ? queueComboBox.SelectedIndex : 0;
        }

        #endregion

        #region YRegion_6

        /// <summary>Заполнить поля в соответствии с главным кредитором мажорной группы</summary>
        private void ShowGeneralGroup() {
            // Parameterless form used by the radio-button handler, reloading from the stored
            // claim.
            ShowGeneralGroup(claim);
        }

        /// <summary>Инициализация мажорной группы</summary>
        private void ShowGeneralGroup(Accounting.Transaction2 record) {
            // Detaching first stops the Text and Checked assignments below from firing
            // OnHolderTextChanged or OnHolderSelected midway. Unlike the pledge and lease views,
            // this view leaves the holder fields editable.
            this.DetachHandlers(); this.ShowWarningPanel(false); holderGroupBox.Text = StringTable.Efs(); this.SetFieldsEnabled(true); this.ClearHolderList();

            holderNameComboBox.Text = record.Tag;
            holderAddressPicker.ItemsListView().Text = record.Label;
            // Built with StringTable.ao() in place of the holder name and address just set.
            // OnHolderTextChanged rebuilds it from the real name and address after the next edit.
            propertyLocationLabel.Text = position.ComposeSummaryLine(referenceTextBox.Text, claim.PostedDate, payeeTextBox.Text, StringTable.ao(), StringTable.ao());
            holderDetailsTextBox.Text = record.Currency;
            holderFlagCheckBox.Checked = record.IsCleared;
            // The general group has no source record or pledge holder, so the open-record link is
            // hidden and neither id is saved.
            sourceRecordId = null;
            queueLayout.Visible = true;
            this.openRecordLinkLabel.Visible = false;
            pledgeHolderId = null;
            leaseWarningLabel.Visible = false;
            this.pledgeWarningLabel.Visible = false;

            // Restores the saved queue only when it is marked recurring and still in range. For
            // example, Position 5 with five items falls back to 0.
            queueComboBox.SelectedIndex = record.IsRecurring && record.Position < this.queueComboBox.Items.Count ? record.Position : 0;

            // The confirmation is computed before handlers return, so no handler reacts to its own
            // setup.
            this.UpdateConfirmation(); this.AttachHandlers();
        }

        /// <summary>Инициализация "Индивидуальный кредитор"</summary>
        private void ShowIndividual() {
            this.DetachHandlers(); holderGroupBox.Text = StringTable.EFL(); 
            this.ClearHolderList();
            // For Retry or Ok, the holder layout is swapped for the warning label, and
            // ShowWarningPanel also replaces the title just set. For other statuses, the whole
            // group box is hidden until a later ShowWarningPanel(false) call shows it again.
            if (this.claim.State == Accounting.StatusCode.Retry || this.claim.State == Accounting.StatusCode.Ok) {
                ShowWarningPanel(true);
                this.warningLabel.Text = position.BuildDescription();
            }
            else {
                holderGroupBox.Visible = false;
            }
            leaseWarningLabel.Visible = false;
            this.pledgeWarningLabel.Visible = false;
            // With general unchecked, UpdateConfirmation always marks the form confirmed.
            this.UpdateConfirmation();this.AttachHandlers();
        }

        /// <summary>Инициализация мажорной группы с правом залога</summary>
        private void ShowPledgeGroup() {
            this.DetachHandlers();this.ShowWarningPanel(false); holderGroupBox.Text = StringTable.EfT();

            Accounting.RecordDetail detail = null;
            // With no pledge details, detail stays null, and ShowPledgeHolder takes its empty
            // branch.
            if (pledgeDetails.Any()) {
                FillPledgeHolders();
                Accounting.NamedValue item = this.holderComboBox.SelectedItem as Accounting.NamedValue;
                if (item != null) {
                    detail = item.Value as Accounting.RecordDetail;
                }
            }
            // Fields are disabled before ShowPledgeHolder runs, so SetRegistryLink inside it can
            // still re-enable verifiedRadioButton when the detail has contact text.
            this.SetFieldsEnabled(false); this.ShowPledgeHolder(detail); this.UpdateConfirmation(); this.AttachHandlers();
        }

        /// <summary>Инициализация "Добавить залогодержателя"</summary>
        private void ShowPledgeHolder(Accounting.RecordDetail detail) { 
            if (detail != null) {
                // The detail's Contact becomes the link text and its Region becomes the
                // destination. The creditor id is null, so the registry link is not treated as a
                // linked creditor.
                SetRegistryData(null, detail.Contact, detail.Region);
                holderNameComboBox.Text = detail.Name;
                holderAddressPicker.ItemsListView().Text = detail.Alias;
                propertyLocationLabel.Text = position.ComposeSummaryLine(referenceTextBox.Text, claim.PostedDate, payeeTextBox.Text, detail.Name, detail.Alias);
                holderDetailsTextBox.Text = detail.City;
                holderFlagCheckBox.Checked = detail.IsArchived;
                // The open-record link appears only when the detail has a parent record.
                sourceRecordId = detail.ParentKey;
                queueLayout.Visible = false;
                openRecordLinkLabel.Visible = sourceRecordId.HasValue;
                // Saved later as BudgetId, so reopening the claim reselects this detail.
                pledgeHolderId = detail.Key;

                Decimal claimAmount = claim.Amount;
                // Depends on the combo items mirroring pledgeDetails. FillPledgeHolders always
                // leaves an index of at least 0 when the list is non-empty.
                Decimal pledgeAmount = pledgeDetails[holderComboBox.SelectedIndex].Total;

                this.pledgeWarningLabel.Text = FormatPledgeWarning(claimAmount, pledgeAmount);
                // Shown only when the claim is smaller than the pledge total. For example, a claim
                // of 100 and a total of 150 shows the warning, while equal amounts hide it.
                this.pledgeWarningLabel.Visible = (claimAmount < pledgeAmount);
                leaseWarningLabel.Visible = false;
            }else {
                // Empty branch: clears the registry link, blanks the holder fields and shows the
                // queue selector again.
                this.ClearRegistryData(); 
                holderNameComboBox.Text = string.Empty; 
                holderAddressPicker.ItemsListView().Text = StringTable.ao(); 
                propertyLocationLabel.Text = position.ComposeSummaryLine(referenceTextBox.Text, claim.PostedDate, payeeTextBox.Text, StringTable.ao(), StringTable.ao());
                holderDetailsTextBox.Text = StringTable.ao(); 
                holderFlagCheckBox.Checked = false; 
                sourceRecordId = null;
                openRecordLinkLabel.Visible = false;
                queueLayout.Visible = true;
                this.pledgeWarningLabel.Visible = false;
                leaseWarningLabel.Visible = false;
            }
        }

        /// <summary>Инициализация мажорной группы с правом аренды</summary>
        private void ShowLeaseGroup() {/// Выполняется при выборе RadioButton     
            this.DetachHandlers(); ShowWarningPanel(false); holderGroupBox.Text = StringTable.Eft();
            
            // Holds the selected lessor entry. It stays null when there are no entries or the
            // selection is not a NamedValue wrapping a LedgerEntry.
            Accounting.LedgerEntry entry = null;/// Арендодатель 
            if (leaseEntries.Any()) {
                FillLessors();
                if (this.holderComboBox.SelectedItem != null) {
                    Accounting.NamedValue item = this.holderComboBox.SelectedItem as Accounting.NamedValue;
                    if (item != null) {
                        entry = item.Value as Accounting.LedgerEntry;
                    }
                }
            }
            // Same order as the pledge view: fields are disabled first, then ShowLessor may
            // re-enable the verification button through SetRegistryLink.
            SetFieldsEnabled(false); ShowLessor(entry); this.UpdateConfirmation(); this.AttachHandlers();
        }

        private void ShowLessor(Accounting.LedgerEntry entry) {/// Выполняется при смене выбора в ComboBox  
            if (entry != null) {/// Иное лицо, передавшее имущество в аренду должнику …

                // A lease entry with an owner id is resolved through ApplyLinkedRecord, which may
                // set registryCreditorId. Without one, the registry data is cleared.
                if (entry.OwnerId != Guid.Empty) { 
                    this.ApplyLinkedRecord(entry.OwnerId); // Инициализируем анкету кредитора
                } else { 
                    this.ClearRegistryData();
                }

                holderNameComboBox.Text = entry.Title;// Наименование арендодателя
                holderAddressPicker.ItemsListView().Text = entry.Description;// Адрес арендодателя
                propertyLocationLabel.Text = position.ComposeSummaryLine(referenceTextBox.Text, claim.PostedDate, payeeTextBox.Text, entry.Title, entry.Description); // Местоположение залогового имущества
                holderDetailsTextBox.Text = StringTable.ao();
                holderFlagCheckBox.Checked = false;
                queueLayout.Visible = false;
                // Always visible here, because sourceRecordId is set to the entry's own Id, which
                // FillLessors later matches against claim.CategoryId.
                openRecordLinkLabel.Visible = true;
                sourceRecordId = entry.Id;
                pledgeHolderId = null;

                Decimal claimAmount = claim.Amount;
                // Indexes leaseEntries by combo position, which matches because FillLessors adds
                // items in list order.
                Decimal leaseAmount = leaseEntries[holderComboBox.SelectedIndex].Amount;
                leaseWarningLabel.Text = this.FormatLeaseWarning(claimAmount, leaseAmount);
                // For example, a claim of 200 against a lease amount of 250 shows the warning,
                // while 250 against 250 hides it.
                leaseWarningLabel.Visible = (claimAmount < leaseAmount);
                this.pledgeWarningLabel.Visible = false;
            }
            else {/// для пустой записи             
                this.ClearRegistryData(); 
                holderNameComboBox.Text = string.Empty; 
                holderAddressPicker.ItemsListView().Text = StringTable.ao(); 
                propertyLocationLabel.Text = position.ComposeSummaryLine(referenceTextBox.Text, claim.PostedDate, payeeTextBox.Text, StringTable.ao(), StringTable.ao());
                holderDetailsTextBox.Text = StringTable.ao(); 
                holderFlagCheckBox.Checked = false; 
                sourceRecordId = null;
                openRecordLinkLabel.Visible = false;
                queueLayout.Visible = true;
                leaseWarningLabel.Visible = false;
                this.pledgeWarningLabel.Visible = false;
            }
        }

        /// <summary>Заполнить combobox залогодержателями или арендодателями</summary>
        private void FillPledgeHolders() {
            // Clearing the items resets SelectedIndex to -1. Handlers are detached by the caller,
            // so the selections made here do not reach OnHolderSelected.
            this.holderComboBox.Items.Clear();
            if (this.pledgeDetails.Any()) {
                string displayName = position.GetDisplayName(); 
                foreach (Accounting.RecordDetail detail in pledgeDetails) {
                    this.holderComboBox.Items.Add(new Accounting.NamedValue {
                        Name = string.Format(StringTable.EfU(), displayName, detail.Total, detail.Name, detail.CreatedAt),
                        Value = detail });
                }

                // Tries to reselect the saved pledge holder. If no Key matches, SelectedIndex is
                // still -1 after Clear, and the check below falls back to the first item.
                if (claim.BudgetId != Guid.Empty) { 
                    for (int index = 0; index < this.pledgeDetails.Count; index++) {
                        if (this.pledgeDetails[index].Key == claim.BudgetId) {
                            this.holderComboBox.SelectedIndex = index;
                            break;
                        }
                    }
                    if (this.holderComboBox.SelectedIndex < 0) {
                        this.holderComboBox.SelectedIndex = 0;
                    }
                } else {
                    this.holderComboBox.SelectedIndex = 0;
                }

                // The list style blocks typing, so every selection is one of the NamedValue items.
                holderComboBox.DropDownStyle = ComboBoxStyle.DropDownList; holderComboBox.Enabled = true;
            }
            else {
                // With no details, the editable style lets Text show a message, and the combo is
                // disabled.
                holderComboBox.DropDownStyle = ComboBoxStyle.DropDown; 
                holderComboBox.Text = StringTable.Efu(); 
                holderComboBox.Enabled = false;
            }
        }

        /// <summary>Заполнить combobox арендодателями</summary>
        private void FillLessors() {
            // Mirrors FillPledgeHolders but matches entry Ids against claim.CategoryId, which
            // ApplyShellState fills from sourceRecordId.
            holderComboBox.Items.Clear();
            if (leaseEntries.Any()) {
                string displayName = position.GetDisplayName();
                foreach (Accounting.LedgerEntry entry in leaseEntries) {
                    this.holderComboBox.Items.Add(new Accounting.NamedValue {
                    Name = string.Format(StringTable.EfU(), displayName, entry.Amount, entry.Title, entry.Date),
                    Value = entry});
                }

                if (claim.CategoryId != Guid.Empty) {
                    for (int index = 0; index < this.leaseEntries.Count; index++) {
                        if (this.leaseEntries[index].Id == claim.CategoryId) {
                            this.holderComboBox.SelectedIndex = index;
                            break;
                        }
                    }
                    if (this.holderComboBox.SelectedIndex < 0) {
                        this.holderComboBox.SelectedIndex = 0;
                    }
                }
                else {
                    this.holderComboBox.SelectedIndex = 0;
                }

                holderComboBox.DropDownStyle = ComboBoxStyle.DropDownList; holderComboBox.Enabled = true; 
            } else { 
                holderComboBox.DropDownStyle = ComboBoxStyle.DropDown; 
                holderComboBox.Text = StringTable.EfV(); 
                holderComboBox.Enabled = false;
            }
        }

        /// <summary>Заполнить combobox при выборе "Иное лицо, передавшее имущество в аренду должнику"</summary>
        private void ClearHolderList() {
            // Used by the general and individual views. It leaves the combo empty and disabled and
            // shows a message through the editable style.
            holderComboBox.Items.Clear(); holderComboBox.DropDownStyle = ComboBoxStyle.DropDown; holderComboBox.Text = StringTable.Efv(); holderComboBox.Enabled = false;
        }

        private string FormatPledgeWarning(decimal claimAmount, decimal pledgeAmount) {
            // The claim amount is argument 0 and the pledge amount is argument 1 of the format
            // string.
            return string.Format(StringTable.EfW(), claimAmount, pledgeAmount);
        }

        private string FormatLeaseWarning(decimal claimAmount, decimal leaseAmount) {
            // The claim amount is argument 0 and the lease amount is argument 1.
            return string.Format(StringTable.Efw(), claimAmount, leaseAmount);
        }

        /// <summary>
        /// Returns null when nothing is selected, when the item is not a NamedValue, or when its
        /// Value is not a T. Callers then take their empty branch.
        /// </summary>
        private T GetSelectedHolder<T>() where T : class { 
            if (holderComboBox.SelectedItem != null) { 
                Accounting.NamedValue item = this.holderComboBox.SelectedItem as Accounting.NamedValue;
                if (item != null) { 
                    return item.Value as T;
                } 
            }
            return null; 
        }

        /// <summary>Разрешить/запретить редактирование полей</summary>
        private void SetFieldsEnabled(Boolean enabled) {
            // Toggles every user-editable holder control together. The details box uses ReadOnly
            // instead of Enabled, so its text stays selectable.
            verifiedRadioButton.Enabled = enabled;
            unverifiedRadioButton.Enabled = enabled;
            registryLinkLabel.Enabled = enabled;
            holderNameComboBox.Enabled = enabled;
            holderAddressPicker.Enabled = enabled;
            holderDetailsTextBox.ReadOnly = !enabled;
            holderFlagCheckBox.Enabled = enabled;
            queueComboBox.Enabled = enabled;
        }

        /// <summary>Оставить только корректные варианты внесения в реестр (без расчетов)</summary>
        private void EnableRegistryOptions(Accounting.StatusCode state) {
            // Called once from LoadClaim. Ok allows only the individual kind, and the error-like
            // statuses allow secured or lease only when there is data. Warning, Cancelled and
            // Skipped leave each button's Enabled state unchanged.
            switch (state) {
                case Accounting.StatusCode.Ok:
                    generalRadioButton.Enabled = false;
                    individualRadioButton.Enabled = true;
                    securedRadioButton.Enabled = false;
                    leaseRadioButton.Enabled = false;
                    break;
                case Accounting.StatusCode.Error:
                case Accounting.StatusCode.Fatal:
                case Accounting.StatusCode.Timeout:
                case Accounting.StatusCode.Retry:
                case Accounting.StatusCode.Pending:
                case Accounting.StatusCode.Unknown:
                    generalRadioButton.Enabled = true;
                    individualRadioButton.Enabled = true;
                    securedRadioButton.Enabled = pledgeDetails.Any();
                    leaseRadioButton.Enabled = leaseEntries.Any();
                    break;
                case Accounting.StatusCode.Warning:
                case Accounting.StatusCode.Cancelled:
                case Accounting.StatusCode.Skipped:
                    break;
            }
        }

        /// <summary>Вернуть RadioButton из простой группы.</summary>
        private Accounting.Region GetDefaultKind(Accounting.StatusCode state) {
            // Ok maps to East, Error and Fatal map to West, Pending and Unknown map to Central,
            // and every other status maps to South.
            switch (state) {
                case Accounting.StatusCode.Ok:
                    return Accounting.Region.East;
                case Accounting.StatusCode.Error:
                case Accounting.StatusCode.Fatal:
                    return Accounting.Region.West;
                case Accounting.StatusCode.Pending:
                case Accounting.StatusCode.Unknown:
                    return Accounting.Region.Central;
            }
            return Accounting.Region.South;
        }

        /// <summary>Вернуть ширину combobox.</summary>
        private int MeasureDropDownWidth(ComboBox comboBox) {
            // Returns 0 for an empty list. Only text width is measured, with no padding or
            // scrollbar added.
            int maxWidth = 0;
            foreach (Object item in comboBox.Items) {
                Int32 width = TextRenderer.MeasureText(item.ToString(), comboBox.Font).Width;
                if (width > maxWidth) maxWidth = width;
            }
            return maxWidth;
        }

        /// <summary>Заголовок "Сведения о залогодержателе" или "Сведения об арендодателе"</summary>
        private void ShowWarningPanel(Boolean showWarning) {
            // The Contains checks make repeated calls harmless, because each swap happens only
            // when the target control is missing.
            if (showWarning) {
                if (!this.holderGroupBox.Controls.Contains(this.warningLabel)) {
                    this.holderGroupBox.Text = StringTable.EFl();
                    this.holderGroupBox.Controls.Remove(this.holderLayout);
                    this.holderGroupBox.Controls.Add(this.warningLabel);
                }
            }
            else {
                if (!this.holderGroupBox.Controls.Contains(this.holderLayout)) {
                    // When the individual kind is checked, none of these branches applies, and the
                    // title is left as it was.
                    if (this.generalRadioButton.Checked) {
                        holderGroupBox.Text = StringTable.Efs();
                    }
                    else if (this.securedRadioButton.Checked) {
                        holderGroupBox.Text = StringTable.EfT();
                    }
                    else if (this.leaseRadioButton.Checked) {
                        holderGroupBox.Text = StringTable.Eft();
                    }
                    this.holderGroupBox.Controls.Remove(this.warningLabel);
                    this.holderGroupBox.Controls.Add(this.holderLayout);
                }
                // Runs even when no swap was needed, which re-shows a group box that
                // ShowIndividual hid.
                this.holderGroupBox.Visible = true;
            }

        }

        #endregion

        #region YRegion_7

        /// <summary>Заполнить поля в соответствии с проверенными данными организации или ИП, которые указаны как кредиторы</summary>
        private void ApplyLinkedRecord(Guid recordId) {
            // A found record supplies the creditor id from info.A, link text from
            // position.FormatKind and the destination from info.a. A missing record clears all
            // three.
            Accounting.p.LinkedRecordInfo info = position.LookupKind(recordId);
            if (info != null) {
                string kindText = position.FormatKind(info); 
                this.SetRegistryData(info.A, kindText, info.a);
            } else { this.ClearRegistryData(); }
        }

        private void ClearRegistryData() { this.SetRegistryData(null, null, null); }

        /// <summary>Заполнить вычисляемые поля идентификаторами кредиторов и связать с интерфейсом</summary>
        private void SetRegistryData(Guid? creditorId, String linkText, String destination) {
            // Null link text or destination falls back to the claim's Category or Subcategory.
            registryCreditorId = creditorId;
            this.SetRegistryLink(linkText);
            sourceTextBox.Text = linkText ?? claim.Category;
            destinationTextBox.Text = destination ?? claim.Subcategory;
        }

        private void SetRegistryLink(String linkText) {
            // Non-empty link text checks the verified button. Empty or null link text checks the
            // unverified button and turns the indicator red.
            if (!string.IsNullOrEmpty(linkText)) {
                registryLinkLabel.Text = linkText; 
                this.SetVerificationIndicator(true);
                verifiedRadioButton.Enabled = true; 
                verifiedRadioButton.Checked = true;
            }
            else {
                registryLinkLabel.Text = StringTable.EFM(); 
                this.SetVerificationIndicator(false);
                verifiedRadioButton.Enabled = false;
                // The unverified handler calls ClearRegistryData, which calls this method again.
                // Unhooking it around the Checked assignment prevents that re-entry.
                if (this.handlersAttached) { 
                    unverifiedRadioButton.CheckedChanged -= new System.EventHandler(this.OnUnverifiedCheckedChanged);
                }
                unverifiedRadioButton.Checked = true;
                if (this.handlersAttached) {
                    unverifiedRadioButton.CheckedChanged += new System.EventHandler(this.OnUnverifiedCheckedChanged);
                }
            }
        }

        /// <summary>Индикация проверки реквизитов в ЕФРСБ</summary>
        private void SetVerificationIndicator(Boolean verified) {
            this.verificationMarkLabel.ForeColor = verified ? Color.LimeGreen : Color.Red; 
        }
        #endregion

        #region YRegion_8

        /// <summary>Подключить делегаты в компоненты</summary>
        private void AttachHandlers() {
            // Each Show* method ends here. Attaching twice without detaching would subscribe every
            // handler twice, so calls must stay paired with DetachHandlers.
            generalRadioButton.CheckedChanged += new EventHandler(this.OnGeneralCheckedChanged);
            individualRadioButton.CheckedChanged += new EventHandler(this.OnIndividualCheckedChanged);
            securedRadioButton.CheckedChanged += new EventHandler(this.OnSecuredCheckedChanged);
            leaseRadioButton.CheckedChanged += new EventHandler(this.OnLeaseCheckedChanged);
            holderComboBox.SelectedIndexChanged += new EventHandler(this.OnHolderSelected);
            unverifiedRadioButton.CheckedChanged += new EventHandler(this.OnUnverifiedCheckedChanged);
            registryLinkLabel.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnRegistryLinkClicked);
            holderNameComboBox.TextChanged += new EventHandler(this.OnHolderTextChanged);
            holderAddressPicker.TextChanged += new EventHandler(this.OnHolderTextChanged);
            openRecordLinkLabel.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnOpenRecordClicked);
            this.handlersAttached = true;
        }

        /// <summary>Отключить делегаты в компоненты</summary>
        private void DetachHandlers() {
            // Removing a handler that is not subscribed does nothing, so this is safe to call
            // before the first AttachHandlers.
            generalRadioButton.CheckedChanged -= new EventHandler(this.OnGeneralCheckedChanged);
            individualRadioButton.CheckedChanged -= new EventHandler(this.OnIndividualCheckedChanged);
            securedRadioButton.CheckedChanged -= new EventHandler(this.OnSecuredCheckedChanged);
            leaseRadioButton.CheckedChanged -= new EventHandler(this.OnLeaseCheckedChanged);
            holderComboBox.SelectedIndexChanged -= new EventHandler(this.OnHolderSelected);
            unverifiedRadioButton.CheckedChanged -= new EventHandler(this.OnUnverifiedCheckedChanged);
            registryLinkLabel.LinkClicked -= new LinkLabelLinkClickedEventHandler(this.OnRegistryLinkClicked);
            holderNameComboBox.TextChanged -= new EventHandler(this.OnHolderTextChanged);
            holderAddressPicker.TextChanged -= new EventHandler(this.OnHolderTextChanged);
            openRecordLinkLabel.LinkClicked -= new LinkLabelLinkClickedEventHandler(this.OnOpenRecordClicked);
            this.handlersAttached = false;
        }

        /// <summary>Отметить, подтверждены ли сведения о кредиторе</summary>
        private void UpdateConfirmation() {
            // Kinds other than general are always confirmed. A general claim is confirmed only
            // with a linked creditor; for example, after clicking the registry link sets the id,
            // the indicator turns green and confirmed becomes true.
            if (!generalRadioButton.Checked) {
                SetShellEnabled(true); this.holderAddressPicker.BackColor = this.normalColor; this.holderNameComboBox.BackColor = this.normalColor;
            }
            else {
                Boolean isConfirmed = true;
                if (!this.registryCreditorId.HasValue) { 
                    isConfirmed = false; this.SetVerificationIndicator(false); 
                }
                else {
                    this.SetVerificationIndicator(true);
                }
                SetShellEnabled(isConfirmed);
            }
        }
        #endregion

        #region YRegion_9
        /// <summary>
        /// CheckedChanged fires for both the button losing the check and the one gaining it, so
        /// each handler acts only for the newly checked button.
        /// </summary>
        private void OnGeneralCheckedChanged(object sender, EventArgs e) {
            if (generalRadioButton.Checked) { this.ShowGeneralGroup(); }
        }

        private void OnIndividualCheckedChanged(object sender, EventArgs e) {
            if (individualRadioButton.Checked) { this.ShowIndividual(); }
        }

        private void OnSecuredCheckedChanged(object sender, EventArgs e) {
            if (securedRadioButton.Checked) { this.ShowPledgeGroup(); }
        }

        private void OnLeaseCheckedChanged(object sender, EventArgs e) {
            if (leaseRadioButton.Checked) { this.ShowLeaseGroup(); }
        }

        /// <summary>Выполняется при смене выбора в ComboBox</summary>
        private void OnHolderSelected(object sender, EventArgs e) {            
            // Only the secured and lease kinds use holderComboBox selections. In the general and
            // individual views, a selection change is ignored.
            if (securedRadioButton.Checked) {
                Accounting.RecordDetail detail = GetSelectedHolder<Accounting.RecordDetail>();
                ShowPledgeHolder(detail);
            }
            else if (leaseRadioButton.Checked) {
                Accounting.LedgerEntry entry = GetSelectedHolder<Accounting.LedgerEntry>();
                ShowLessor(entry);
            }
        }

        private void OnHolderTextChanged(object sender, EventArgs e) { 
            // Rebuilds the summary from the live name and address text and rechecks confirmation
            // on every keystroke.
            propertyLocationLabel.Text = position.ComposeSummaryLine(referenceTextBox.Text, claim.PostedDate, payeeTextBox.Text, holderNameComboBox.Text, holderAddressPicker.ItemsListView().Text); this.UpdateConfirmation(); 
        }
        #endregion

        #region YRegion_10
        private void OnOpenRecordClicked(object sender, LinkLabelLinkClickedEventArgs e) {
            if (sourceRecordId.HasValue) {
                // The modal dialog is owned by the parent form and disposed when it closes.
                using (Accounting.TransactionForm form = new Accounting.TransactionForm(position.LoadItem(sourceRecordId.Value))) { form.ShowDialog(this.ParentForm); }
            }
        }

        private void OnRegistryLinkClicked(object sender, LinkLabelLinkClickedEventArgs e) {
            // With a linked creditor, the link opens that creditor's window. Otherwise, the
            // shell's window id, if non-empty, becomes the new link through ApplyLinkedRecord.
            if (registryCreditorId.HasValue) {
                shellWindow.OpenShellWindow(registryCreditorId.Value, this.Parent as Form);
            }
            else {
                Guid windowId = this.shellWindow.GetWindowId();
                if (windowId != Guid.Empty) {
                    this.ApplyLinkedRecord(windowId);
                }
            }

            // Runs on both paths, so a newly linked creditor immediately confirms a general claim.
            this.UpdateConfirmation();
        }

        private void OnUnverifiedCheckedChanged(object sender, EventArgs e) {
            // Choosing unverified drops any link. For a general claim, this makes the form
            // unconfirmed.
            if (unverifiedRadioButton.Checked) {
                ClearRegistryData();
                this.UpdateConfirmation();
            }
        }

        protected override void Dispose(bool disposing) {
            // Disposes the designer container when one exists, then the base control and its child
            // controls.
            if (disposing && (this.components != null)) { this.components.Dispose(); }
            base.Dispose(disposing);
        }

#endregion
        /// <summary>
        /// Builds the control tree. mainLayout stacks the claim, registry and holder group boxes in
        /// three rows, and layout is suspended until every child is configured, then resumed
        /// bottom-up.
        /// </summary>
        private void InitializeComponent() {
            this.holderGroupBox = new Accounting.LabeledGroupBox();
            this.holderLayout = new TableLayoutPanel();
            this.holderDetailsTextBox = new TextBox();
            this.verificationLayout = new TableLayoutPanel();
            this.registrySuffixLabel = new Label();
            this.verifiedRadioButton = new RadioButton();
            this.unverifiedRadioButton = new RadioButton();
            this.registryPrefixLabel = new Label();
            this.registryLinkLabel = new LinkLabel();
            this.registryCaptionLabel = new Label();
            this.holderDetailsLabel = new Label();
            this.propertyLocationCaption = new Label();
            this.propertyLocationLabel = new Label();
            this.holderAddressPicker = new Dialogs2.ItemPickerControl();
            this.holderAddressLabel = new Label();
            this.holderNameComboBox = new ComboBox();
            this.holderNameLabel = new Label();
            this.holderFlagLayout = new TableLayoutPanel();
            this.holderFlagHintLabel = new Label();
            this.holderFlagCheckBox = new CheckBox();
            this.queueFlowPanel = new FlowLayoutPanel();
            this.queueLayout = new TableLayoutPanel();
            this.queueCheckBox = new CheckBox();
            this.queueLabel = new Label();
            this.queueComboBox = new ComboBox();
            this.openRecordLinkLabel = new LinkLabel();
            this.verificationMarkLabel = new Label();
            this.registryGroupBox = new Accounting.LabeledGroupBox();
            this.registryLayout = new TableLayoutPanel();
            this.pledgeWarningLabel = new Label();
            this.generalRadioButton = new RadioButton();
            this.individualRadioButton = new RadioButton();
            this.securedRadioButton = new RadioButton();
            this.holderComboBox = new ComboBox();
            this.leaseRadioButton = new RadioButton();
            this.leaseWarningLabel = new Label();
            this.claimGroupBox = new Accounting.LabeledGroupBox();
            this.claimLayout = new TableLayoutPanel();
            this.dueDateTextBox = new TextBox();
            this.payeeLabel = new Label();
            this.payeeTextBox = new TextBox();
            this.postedDateLabel = new Label();
            this.postedDateTextBox = new TextBox();
            this.destinationLabel = new Label();
            this.destinationTextBox = new TextBox();
            this.memoTextBox = new TextBox();
            this.amountLabel = new Label();
            this.sourceTextBox = new TextBox();
            this.memoLabel = new Label();
            this.referenceTextBox = new TextBox();
            this.referenceLabel = new Label();
            this.sourceLabel = new Label();
            this.amountLayout = new TableLayoutPanel();
            this.amountTextBox = new TextBox();
            this.amountUnitLabel = new Label();
            this.dueDateLabel = new Label();
            this.mainLayout = new TableLayoutPanel();
            this.holderGroupBox.SuspendLayout();
            this.holderLayout.SuspendLayout();
            this.verificationLayout.SuspendLayout();
            this.holderFlagLayout.SuspendLayout();
            this.queueFlowPanel.SuspendLayout();
            this.queueLayout.SuspendLayout();
            this.registryGroupBox.SuspendLayout();
            this.registryLayout.SuspendLayout();
            this.claimGroupBox.SuspendLayout();
            this.claimLayout.SuspendLayout();
            this.amountLayout.SuspendLayout();
            this.mainLayout.SuspendLayout();
            this.SuspendLayout();
            // 
            // holderGroupBox
            // 
            this.holderGroupBox.AutoSize = true;
            this.holderGroupBox.BorderColor = System.Drawing.Color.Black;
            this.holderGroupBox.Controls.Add(this.holderLayout);
            this.holderGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.holderGroupBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.holderGroupBox.Location = new System.Drawing.Point(3, 282);
            this.holderGroupBox.Name = StringTable.EFm();
            this.holderGroupBox.Size = new System.Drawing.Size(706, 229);
            this.holderGroupBox.TabIndex = 15;
            this.holderGroupBox.TabStop = false;
            this.holderGroupBox.Text = StringTable.Efs();
            // 
            // holderLayout
            // 
            this.holderLayout.AutoSize = true;
            this.holderLayout.ColumnCount = 2;
            this.holderLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.holderLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.holderLayout.Controls.Add(this.holderDetailsTextBox, 1, 5);
            this.holderLayout.Controls.Add(this.verificationLayout, 1, 0);
            this.holderLayout.Controls.Add(this.registryLinkLabel, 1, 1);
            this.holderLayout.Controls.Add(this.registryCaptionLabel, 0, 0);
            this.holderLayout.Controls.Add(this.holderDetailsLabel, 0, 5);
            this.holderLayout.Controls.Add(this.propertyLocationCaption, 0, 4);
            this.holderLayout.Controls.Add(this.propertyLocationLabel, 1, 4);
            this.holderLayout.Controls.Add(this.holderAddressPicker, 1, 3);
            this.holderLayout.Controls.Add(this.holderAddressLabel, 0, 3);
            this.holderLayout.Controls.Add(this.holderNameComboBox, 1, 2);
            this.holderLayout.Controls.Add(this.holderNameLabel, 0, 2);
            this.holderLayout.Controls.Add(this.holderFlagLayout, 0, 6);
            this.holderLayout.Controls.Add(this.queueFlowPanel, 0, 7);
            this.holderLayout.Controls.Add(this.verificationMarkLabel, 0, 1);
            this.holderLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.holderLayout.Location = new System.Drawing.Point(3, 17);
            this.holderLayout.Name = StringTable.EFN();
            this.holderLayout.RowCount = 8;
            this.holderLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.holderLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.holderLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.holderLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.holderLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.holderLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.holderLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.holderLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0F));
            this.holderLayout.Size = new System.Drawing.Size(700, 209);
            this.holderLayout.TabIndex = 17;
            // 
            // holderDetailsTextBox
            // 
            this.holderDetailsTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.holderDetailsTextBox.Location = new System.Drawing.Point(140, 114);
            this.holderDetailsTextBox.Name = StringTable.doy();
            this.holderDetailsTextBox.Size = new System.Drawing.Size(557, 21);
            this.holderDetailsTextBox.TabIndex = 7;
            // 
            // verificationLayout
            // 
            this.verificationLayout.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.verificationLayout.AutoSize = true;
            this.verificationLayout.ColumnCount = 4;
            this.verificationLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.verificationLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.verificationLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.verificationLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.verificationLayout.Controls.Add(this.registrySuffixLabel, 3, 0);
            this.verificationLayout.Controls.Add(this.verifiedRadioButton, 1, 0);
            this.verificationLayout.Controls.Add(this.unverifiedRadioButton, 2, 0);
            this.verificationLayout.Controls.Add(this.registryPrefixLabel, 0, 0);
            this.verificationLayout.Location = new System.Drawing.Point(137, 0);
            this.verificationLayout.Margin = new System.Windows.Forms.Padding(0);
            this.verificationLayout.Name = StringTable.EfX();
            this.verificationLayout.RowCount = 1;
            this.verificationLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.verificationLayout.Size = new System.Drawing.Size(563, 23);
            this.verificationLayout.TabIndex = 18;
            // 
            // registrySuffixLabel
            // 
            this.registrySuffixLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.registrySuffixLabel.AutoSize = true;
            this.registrySuffixLabel.Location = new System.Drawing.Point(372, 0);
            this.registrySuffixLabel.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.registrySuffixLabel.Name = StringTable.EFO();
            this.registrySuffixLabel.Size = new System.Drawing.Size(11, 23);
            this.registrySuffixLabel.TabIndex = 3;
            this.registrySuffixLabel.Text = StringTable.aB();
            this.registrySuffixLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // verifiedRadioButton
            // 
            this.verifiedRadioButton.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.verifiedRadioButton.AutoSize = true;
            this.verifiedRadioButton.Checked = true;
            this.verifiedRadioButton.Enabled = false;
            this.verifiedRadioButton.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(204))); 
            this.verifiedRadioButton.Location = new System.Drawing.Point(14, 3);
            this.verifiedRadioButton.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
            this.verifiedRadioButton.Name = StringTable.EFo();
            this.verifiedRadioButton.Size = new System.Drawing.Size(171, 17);
            this.verifiedRadioButton.TabIndex = 1;
            this.verifiedRadioButton.TabStop = true;
            this.verifiedRadioButton.Text = StringTable.EFP();
            this.verifiedRadioButton.UseVisualStyleBackColor = true;
            // 
            // unverifiedRadioButton
            // 
            this.unverifiedRadioButton.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.unverifiedRadioButton.AutoSize = true;
            this.unverifiedRadioButton.Enabled = false;
            this.unverifiedRadioButton.Location = new System.Drawing.Point(191, 3);
            this.unverifiedRadioButton.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.unverifiedRadioButton.Name = StringTable.EFp();
            this.unverifiedRadioButton.Size = new System.Drawing.Size(181, 17);
            this.unverifiedRadioButton.TabIndex = 2;
            this.unverifiedRadioButton.Text = StringTable.EFQ();
            this.unverifiedRadioButton.UseVisualStyleBackColor = true;
            // 
            // registryPrefixLabel
            // 
            this.registryPrefixLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left))); 
            this.registryPrefixLabel.AutoSize = true;
            this.registryPrefixLabel.Location = new System.Drawing.Point(3, 0);
            this.registryPrefixLabel.Margin = new System.Windows.Forms.Padding(3, 0, 0, 0);
            this.registryPrefixLabel.Name = StringTable.Efx();
            this.registryPrefixLabel.Size = new System.Drawing.Size(11, 23);
            this.registryPrefixLabel.TabIndex = 4;
            this.registryPrefixLabel.Text = StringTable.nx();
            this.registryPrefixLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // registryLinkLabel
            // 
            this.registryLinkLabel.AutoSize = true;
            this.registryLinkLabel.Location = new System.Drawing.Point(137, 23);
            this.registryLinkLabel.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.registryLinkLabel.Name = StringTable.EFs();
            this.registryLinkLabel.Size = new System.Drawing.Size(139, 13);
            this.registryLinkLabel.TabIndex = 4;
            this.registryLinkLabel.TabStop = true;
            this.registryLinkLabel.Text = StringTable.EFT();
            // 
            // registryCaptionLabel
            // 
            this.registryCaptionLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.registryCaptionLabel.AutoSize = true;
            this.registryCaptionLabel.Location = new System.Drawing.Point(3, 0);
            this.registryCaptionLabel.Name = StringTable.EFt();
            this.registryCaptionLabel.Size = new System.Drawing.Size(131, 23);
            this.registryCaptionLabel.TabIndex = 0;
            this.registryCaptionLabel.Text = StringTable.EfY();
            this.registryCaptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // holderDetailsLabel
            // 
            this.holderDetailsLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.holderDetailsLabel.AutoSize = true;
            this.holderDetailsLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.holderDetailsLabel.Location = new System.Drawing.Point(3, 111);
            this.holderDetailsLabel.Name = StringTable.Efy();
            this.holderDetailsLabel.Size = new System.Drawing.Size(72, 27);
            this.holderDetailsLabel.TabIndex = 0;
            this.holderDetailsLabel.Text = StringTable.ccV();
            this.holderDetailsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // propertyLocationCaption
            // 
            this.propertyLocationCaption.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.propertyLocationCaption.AutoSize = true;
            this.propertyLocationCaption.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.propertyLocationCaption.Location = new System.Drawing.Point(3, 93);
            this.propertyLocationCaption.Name = StringTable.EFu();
            this.propertyLocationCaption.Size = new System.Drawing.Size(125, 18);
            this.propertyLocationCaption.TabIndex = 0;
            this.propertyLocationCaption.Text = StringTable.EFV();
            this.propertyLocationCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // propertyLocationLabel
            // 
            this.propertyLocationLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.propertyLocationLabel.AutoEllipsis = true;
            this.propertyLocationLabel.AutoSize = true;
            this.propertyLocationLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.propertyLocationLabel.ForeColor = System.Drawing.Color.Black;
            this.propertyLocationLabel.Location = new System.Drawing.Point(140, 93);
            this.propertyLocationLabel.Name = StringTable.EFR();
            this.propertyLocationLabel.Size = new System.Drawing.Size(129, 18);
            this.propertyLocationLabel.TabIndex = 1;
            this.propertyLocationLabel.TabStop = true;
            this.propertyLocationLabel.Text = StringTable.EFr();
            this.propertyLocationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.propertyLocationLabel.UseCompatibleTextRendering = true;
            // 
            // holderAddressPicker
            // 
            this.holderAddressPicker.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)); 
            this.holderAddressPicker.BackColor = System.Drawing.Color.White;
            this.holderAddressPicker.Location = new System.Drawing.Point(140, 69);
            this.holderAddressPicker.Name = StringTable.EfZ();
            this.holderAddressPicker.Size = new System.Drawing.Size(557, 21);
            this.holderAddressPicker.TabIndex = 6;            
            // 
            // holderAddressLabel
            // 
            this.holderAddressLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.holderAddressLabel.AutoSize = true;
            this.holderAddressLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.holderAddressLabel.Location = new System.Drawing.Point(3, 66);
            this.holderAddressLabel.Name = StringTable.Efz();
            this.holderAddressLabel.Size = new System.Drawing.Size(82, 27);
            this.holderAddressLabel.TabIndex = 0;
            this.holderAddressLabel.Text = StringTable.EGA();
            this.holderAddressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // holderNameComboBox
            // 
            this.holderNameComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.holderNameComboBox.BackColor = System.Drawing.Color.White;
            this.holderNameComboBox.Location = new System.Drawing.Point(140, 42);
            this.holderNameComboBox.Name = StringTable.EFS();
            this.holderNameComboBox.Size = new System.Drawing.Size(557, 21);
            this.holderNameComboBox.TabIndex = 5;
            // 
            // holderNameLabel
            // 
            this.holderNameLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.holderNameLabel.AutoSize = true;
            this.holderNameLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.holderNameLabel.Location = new System.Drawing.Point(3, 39);
            this.holderNameLabel.Name = StringTable.EFv();
            this.holderNameLabel.Size = new System.Drawing.Size(75, 27);
            this.holderNameLabel.TabIndex = 0;
            this.holderNameLabel.Text = StringTable.EGa();
            this.holderNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // holderFlagLayout
            // 
            this.holderFlagLayout.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.holderFlagLayout.AutoSize = true;
            this.holderFlagLayout.ColumnCount = 2;
            this.holderLayout.SetColumnSpan(this.holderFlagLayout, 2);
            this.holderFlagLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.holderFlagLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.holderFlagLayout.Controls.Add(this.holderFlagHintLabel, 1, 0);
            this.holderFlagLayout.Controls.Add(this.holderFlagCheckBox, 0, 0);
            this.holderFlagLayout.Location = new System.Drawing.Point(0, 138);
            this.holderFlagLayout.Margin = new System.Windows.Forms.Padding(0);
            this.holderFlagLayout.Name = StringTable.EGB();
            this.holderFlagLayout.RowCount = 1;
            this.holderFlagLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.holderFlagLayout.Size = new System.Drawing.Size(700, 23);
            this.holderFlagLayout.TabIndex = 18;
            // 
            // holderFlagHintLabel
            // 
            this.holderFlagHintLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.holderFlagHintLabel.AutoSize = true;
            this.holderFlagHintLabel.Enabled = false;
            this.holderFlagHintLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.holderFlagHintLabel.ForeColor = System.Drawing.Color.Gray;
            this.holderFlagHintLabel.Location = new System.Drawing.Point(228, 0);
            this.holderFlagHintLabel.Name = StringTable.EGb();
            this.holderFlagHintLabel.Size = new System.Drawing.Size(169, 23);
            this.holderFlagHintLabel.TabIndex = 1;
            this.holderFlagHintLabel.Text = StringTable.EGC();
            this.holderFlagHintLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // holderFlagCheckBox
            // 
            this.holderFlagCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.holderFlagCheckBox.AutoSize = true;
            this.holderFlagCheckBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.holderFlagCheckBox.Location = new System.Drawing.Point(6, 3);
            this.holderFlagCheckBox.Margin = new System.Windows.Forms.Padding(6, 3, 3, 3);
            this.holderFlagCheckBox.Name = StringTable.EGc();
            this.holderFlagCheckBox.Size = new System.Drawing.Size(216, 17);
            this.holderFlagCheckBox.TabIndex = 8;
            this.holderFlagCheckBox.Text = StringTable.EGD();
            this.holderFlagCheckBox.UseVisualStyleBackColor = true;
            // 
            // queueFlowPanel
            // 
            this.queueFlowPanel.AutoSize = true;
            this.holderLayout.SetColumnSpan(this.queueFlowPanel, 2);
            this.queueFlowPanel.Controls.Add(this.queueLayout);
            this.queueFlowPanel.Controls.Add(this.openRecordLinkLabel);
            this.queueFlowPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.queueFlowPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.queueFlowPanel.Location = new System.Drawing.Point(0, 161);
            this.queueFlowPanel.Margin = new System.Windows.Forms.Padding(0);
            this.queueFlowPanel.Name = StringTable.EGd();
            this.queueFlowPanel.Size = new System.Drawing.Size(700, 48);
            this.queueFlowPanel.TabIndex = 18;
            // 
            // queueLayout
            // 
            this.queueLayout.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.queueLayout.AutoSize = true;
            this.queueLayout.ColumnCount = 3;
            this.queueLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.queueLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.queueLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.queueLayout.Controls.Add(this.queueCheckBox, 2, 0);
            this.queueLayout.Controls.Add(this.queueLabel, 0, 0);
            this.queueLayout.Controls.Add(this.queueComboBox, 1, 0);
            this.queueLayout.Location = new System.Drawing.Point(0, 0);
            this.queueLayout.Margin = new System.Windows.Forms.Padding(0);
            this.queueLayout.Name = StringTable.EGE();
            this.queueLayout.RowCount = 1;
            this.queueLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.queueLayout.Size = new System.Drawing.Size(690, 27);
            this.queueLayout.TabIndex = 0;
            // 
            // queueCheckBox
            // 
            this.queueCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.queueCheckBox.AutoSize = true;
            this.queueCheckBox.Checked = true;
            this.queueCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.queueCheckBox.Enabled = false;
            this.queueCheckBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.queueCheckBox.Location = new System.Drawing.Point(426, 3);
            this.queueCheckBox.Name = StringTable.EGe();
            this.queueCheckBox.Size = new System.Drawing.Size(261, 21);
            this.queueCheckBox.TabIndex = 9;
            this.queueCheckBox.TabStop = false;
            this.queueCheckBox.Text = StringTable.EGF();
            this.queueCheckBox.UseVisualStyleBackColor = true;
            // 
            // queueLabel
            // 
            this.queueLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.queueLabel.AutoSize = true;
            this.queueLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.queueLabel.Location = new System.Drawing.Point(3, 0);
            this.queueLabel.Name = StringTable.EGf();
            this.queueLabel.Size = new System.Drawing.Size(258, 27);
            this.queueLabel.TabIndex = 0;
            this.queueLabel.Text = StringTable.EGG();
            this.queueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // queueComboBox
            // 
            this.queueComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.queueComboBox.DropDownWidth = 525;
            this.queueComboBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.queueComboBox.FormattingEnabled = true;
            this.queueComboBox.Location = new System.Drawing.Point(267, 3);
            this.queueComboBox.Name = StringTable.EGg();
            this.queueComboBox.Size = new System.Drawing.Size(153, 21);
            this.queueComboBox.TabIndex = 9;
            // 
            // openRecordLinkLabel
            // 
            this.openRecordLinkLabel.AutoSize = true;
            this.openRecordLinkLabel.Location = new System.Drawing.Point(3, 27);
            this.openRecordLinkLabel.Name = StringTable.EGH();
            this.openRecordLinkLabel.Size = new System.Drawing.Size(172, 13);
            this.openRecordLinkLabel.TabIndex = 11;
            this.openRecordLinkLabel.TabStop = true;
            this.openRecordLinkLabel.Text = StringTable.EGh();
            // 
            // verificationMarkLabel
            // 
            this.verificationMarkLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.verificationMarkLabel.AutoSize = true;
            this.verificationMarkLabel.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.verificationMarkLabel.ForeColor = System.Drawing.Color.Lime;
            this.verificationMarkLabel.Location = new System.Drawing.Point(124, 23);
            this.verificationMarkLabel.Margin = new System.Windows.Forms.Padding(3, 0, 0, 0);
            this.verificationMarkLabel.Name = StringTable.EFw();
            this.verificationMarkLabel.Size = new System.Drawing.Size(13, 16);
            this.verificationMarkLabel.TabIndex = 19;
            this.verificationMarkLabel.Text = StringTable.TC();
            // 
            // registryGroupBox
            // 
            this.registryGroupBox.AutoSize = true;
            this.registryGroupBox.BorderColor = System.Drawing.Color.Black;
            this.registryGroupBox.Controls.Add(this.registryLayout);
            this.registryGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.registryGroupBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.registryGroupBox.Location = new System.Drawing.Point(3, 137);
            this.registryGroupBox.Name = StringTable.EFX();
            this.registryGroupBox.Size = new System.Drawing.Size(706, 139);
            this.registryGroupBox.TabIndex = 14;
            this.registryGroupBox.TabStop = false;
            this.registryGroupBox.Text = StringTable.EFx();
            // 
            // registryLayout
            // 
            this.registryLayout.AutoSize = true;
            this.registryLayout.ColumnCount = 3;
            this.registryLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.registryLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.registryLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.registryLayout.Controls.Add(this.pledgeWarningLabel, 2, 2);
            this.registryLayout.Controls.Add(this.generalRadioButton, 0, 0);
            this.registryLayout.Controls.Add(this.individualRadioButton, 0, 1);
            this.registryLayout.Controls.Add(this.securedRadioButton, 0, 2);
            this.registryLayout.Controls.Add(this.holderComboBox, 0, 4);
            this.registryLayout.Controls.Add(this.leaseRadioButton, 0, 3);
            this.registryLayout.Controls.Add(this.leaseWarningLabel, 1, 3);
            this.registryLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.registryLayout.Location = new System.Drawing.Point(3, 17);
            this.registryLayout.Margin = new System.Windows.Forms.Padding(0);
            this.registryLayout.Name = StringTable.EFY();
            this.registryLayout.RowCount = 5;
            this.registryLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.registryLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.registryLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.registryLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.registryLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.registryLayout.Size = new System.Drawing.Size(700, 119);
            this.registryLayout.TabIndex = 17;
            // 
            // pledgeWarningLabel
            // 
            this.pledgeWarningLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.pledgeWarningLabel.AutoEllipsis = true;
            this.pledgeWarningLabel.AutoSize = true;
            this.pledgeWarningLabel.ForeColor = System.Drawing.Color.Red;
            this.pledgeWarningLabel.Location = new System.Drawing.Point(385, 46);
            this.pledgeWarningLabel.Name = StringTable.EGI();
            this.pledgeWarningLabel.Size = new System.Drawing.Size(300, 23);
            this.pledgeWarningLabel.TabIndex = 5;
            this.pledgeWarningLabel.Text = StringTable.EGi();
            this.pledgeWarningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.pledgeWarningLabel.Visible = false;
            // 
            // generalRadioButton
            // 
            this.generalRadioButton.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.generalRadioButton.AutoSize = true;
            this.registryLayout.SetColumnSpan(this.generalRadioButton, 3);
            this.generalRadioButton.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.generalRadioButton.Location = new System.Drawing.Point(3, 3);
            this.generalRadioButton.Name = StringTable.EFz();
            this.generalRadioButton.Size = new System.Drawing.Size(246, 17);
            this.generalRadioButton.TabIndex = 1;
            this.generalRadioButton.TabStop = true;
            this.generalRadioButton.Text = StringTable.EGJ();
            this.generalRadioButton.UseVisualStyleBackColor = true;
            // 
            // individualRadioButton
            // 
            this.individualRadioButton.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.individualRadioButton.AutoSize = true;
            this.registryLayout.SetColumnSpan(this.individualRadioButton, 3);
            this.individualRadioButton.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.individualRadioButton.Location = new System.Drawing.Point(3, 26);
            this.individualRadioButton.Name = StringTable.EFy();
            this.individualRadioButton.Size = new System.Drawing.Size(348, 17);
            this.individualRadioButton.TabIndex = 2;
            this.individualRadioButton.TabStop = true;
            this.individualRadioButton.Text = StringTable.EFZ();
            this.individualRadioButton.UseVisualStyleBackColor = true;
            // 
            // securedRadioButton
            // 
            this.securedRadioButton.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.securedRadioButton.AutoSize = true;
            this.registryLayout.SetColumnSpan(this.securedRadioButton, 2);
            this.securedRadioButton.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.securedRadioButton.Location = new System.Drawing.Point(3, 49);
            this.securedRadioButton.Name = StringTable.EGj();
            this.securedRadioButton.Size = new System.Drawing.Size(376, 17);
            this.securedRadioButton.TabIndex = 3;
            this.securedRadioButton.TabStop = true;
            this.securedRadioButton.Text = StringTable.EGK();
            this.securedRadioButton.UseVisualStyleBackColor = true;
            // 
            // holderComboBox
            // 
            this.holderComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.registryLayout.SetColumnSpan(this.holderComboBox, 3);
            this.holderComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.holderComboBox.Location = new System.Drawing.Point(3, 95);
            this.holderComboBox.Name = StringTable.EGk();
            this.holderComboBox.Size = new System.Drawing.Size(694, 21);
            this.holderComboBox.TabIndex = 4;
            // 
            // leaseRadioButton
            // 
            this.leaseRadioButton.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.leaseRadioButton.AutoSize = true;
            this.leaseRadioButton.Location = new System.Drawing.Point(3, 72);
            this.leaseRadioButton.Name = StringTable.EGL();
            this.leaseRadioButton.Size = new System.Drawing.Size(315, 17);
            this.leaseRadioButton.TabIndex = 6;
            this.leaseRadioButton.TabStop = true;
            this.leaseRadioButton.Text = StringTable.EGl();
            this.leaseRadioButton.UseVisualStyleBackColor = true;
            // 
            // leaseWarningLabel
            // 
            this.leaseWarningLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.leaseWarningLabel.AutoSize = true;
            this.registryLayout.SetColumnSpan(this.leaseWarningLabel, 2);
            this.leaseWarningLabel.ForeColor = System.Drawing.Color.Red;
            this.leaseWarningLabel.Location = new System.Drawing.Point(324, 69);
            this.leaseWarningLabel.Name = StringTable.EGM();
            this.leaseWarningLabel.Size = new System.Drawing.Size(273, 23);
            this.leaseWarningLabel.TabIndex = 7;
            this.leaseWarningLabel.Text = StringTable.EGm();
            this.leaseWarningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.leaseWarningLabel.Visible = false;
            // 
            // claimGroupBox
            // 
            this.claimGroupBox.AutoSize = true;
            this.claimGroupBox.BorderColor = System.Drawing.Color.Black;
            this.claimGroupBox.Controls.Add(this.claimLayout);
            this.claimGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.claimGroupBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.claimGroupBox.Location = new System.Drawing.Point(3, 3);
            this.claimGroupBox.Name = StringTable.Efa();
            this.claimGroupBox.Size = new System.Drawing.Size(706, 128);
            this.claimGroupBox.TabIndex = 13;
            this.claimGroupBox.TabStop = false;
            this.claimGroupBox.Text = StringTable.EGN();
            // 
            // claimLayout
            // 
            this.claimLayout.AutoSize = true;
            this.claimLayout.ColumnCount = 6;
            this.claimLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.claimLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.claimLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.claimLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.claimLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.claimLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.claimLayout.Controls.Add(this.dueDateTextBox, 5, 0);
            this.claimLayout.Controls.Add(this.payeeLabel, 2, 1);
            this.claimLayout.Controls.Add(this.payeeTextBox, 3, 1);
            this.claimLayout.Controls.Add(this.postedDateLabel, 4, 1);
            this.claimLayout.Controls.Add(this.postedDateTextBox, 5, 1);
            this.claimLayout.Controls.Add(this.destinationLabel, 4, 2);
            this.claimLayout.Controls.Add(this.destinationTextBox, 5, 2);
            this.claimLayout.Controls.Add(this.memoTextBox, 1, 3);
            this.claimLayout.Controls.Add(this.amountLabel, 0, 0);
            this.claimLayout.Controls.Add(this.sourceTextBox, 1, 2);
            this.claimLayout.Controls.Add(this.memoLabel, 0, 3);
            this.claimLayout.Controls.Add(this.referenceTextBox, 1, 1);
            this.claimLayout.Controls.Add(this.referenceLabel, 0, 1);
            this.claimLayout.Controls.Add(this.sourceLabel, 0, 2);
            this.claimLayout.Controls.Add(this.amountLayout, 1, 0);
            this.claimLayout.Controls.Add(this.dueDateLabel, 3, 0);
            this.claimLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.claimLayout.Location = new System.Drawing.Point(3, 17);
            this.claimLayout.Margin = new System.Windows.Forms.Padding(0);
            this.claimLayout.Name = StringTable.EGn();
            this.claimLayout.RowCount = 5;
            this.claimLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.claimLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.claimLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.claimLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.claimLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0F));
            this.claimLayout.Size = new System.Drawing.Size(700, 108);
            this.claimLayout.TabIndex = 17;
            // 
            // dueDateTextBox
            // 
            this.dueDateTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dueDateTextBox.Location = new System.Drawing.Point(570, 3);
            this.dueDateTextBox.Name = StringTable.Efd();
            this.dueDateTextBox.ReadOnly = true;
            this.dueDateTextBox.Size = new System.Drawing.Size(127, 21);
            this.dueDateTextBox.TabIndex = 5;
            this.dueDateTextBox.TabStop = false;
            // 
            // payeeLabel
            // 
            this.payeeLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)); 
            this.payeeLabel.AutoSize = true;
            this.payeeLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.payeeLabel.Location = new System.Drawing.Point(440, 27);
            this.payeeLabel.Name = StringTable.EfF();
            this.payeeLabel.Size = new System.Drawing.Size(20, 27);
            this.payeeLabel.TabIndex = 2;
            this.payeeLabel.Text = StringTable.@and();
            this.payeeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // payeeTextBox
            // 
            this.payeeTextBox.Location = new System.Drawing.Point(466, 30);
            this.payeeTextBox.Name = StringTable.Eff();
            this.payeeTextBox.ReadOnly = true;
            this.payeeTextBox.Size = new System.Drawing.Size(60, 21);
            this.payeeTextBox.TabIndex = 3;
            this.payeeTextBox.TabStop = false;
            // 
            // postedDateLabel
            // 
            this.postedDateLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.postedDateLabel.AutoSize = true;
            this.postedDateLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.postedDateLabel.Location = new System.Drawing.Point(545, 27);
            this.postedDateLabel.Name = StringTable.EfG();
            this.postedDateLabel.Size = new System.Drawing.Size(19, 27);
            this.postedDateLabel.TabIndex = 4;
            this.postedDateLabel.Text = StringTable.Efg();
            this.postedDateLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // postedDateTextBox
            // 
            this.postedDateTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.postedDateTextBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.postedDateTextBox.Location = new System.Drawing.Point(570, 30);
            this.postedDateTextBox.Name = StringTable.EfH();
            this.postedDateTextBox.ReadOnly = true;
            this.postedDateTextBox.Size = new System.Drawing.Size(127, 21);
            this.postedDateTextBox.TabIndex = 5;
            this.postedDateTextBox.TabStop = false;
            // 
            // destinationLabel
            // 
            this.destinationLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.destinationLabel.AutoSize = true;
            this.destinationLabel.Location = new System.Drawing.Point(532, 54);
            this.destinationLabel.Name = StringTable.EGO();
            this.destinationLabel.Size = new System.Drawing.Size(32, 27);
            this.destinationLabel.TabIndex = 2;
            this.destinationLabel.Text = StringTable.CCr();
            this.destinationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // destinationTextBox
            // 
            this.destinationTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.destinationTextBox.Location = new System.Drawing.Point(570, 57);
            this.destinationTextBox.Name = StringTable.dny();
            this.destinationTextBox.ReadOnly = true;
            this.destinationTextBox.Size = new System.Drawing.Size(127, 21);
            this.destinationTextBox.TabIndex = 3;
            this.destinationTextBox.TabStop = false;
            // 
            // memoTextBox
            // 
            this.memoTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.claimLayout.SetColumnSpan(this.memoTextBox, 5);
            this.memoTextBox.Location = new System.Drawing.Point(131, 84);
            this.memoTextBox.Name = StringTable.EfI();
            this.memoTextBox.ReadOnly = true;
            this.memoTextBox.Size = new System.Drawing.Size(566, 21);
            this.memoTextBox.TabIndex = 1;
            this.memoTextBox.TabStop = false;
            // 
            // amountLabel
            // 
            this.amountLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.amountLabel.AutoSize = true;
            this.amountLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.amountLabel.Location = new System.Drawing.Point(3, 0);
            this.amountLabel.Name = StringTable.EfJ();
            this.amountLabel.Size = new System.Drawing.Size(89, 27);
            this.amountLabel.TabIndex = 1;
            this.amountLabel.Text = StringTable.Efj();
            this.amountLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // sourceTextBox
            // 
            this.sourceTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.claimLayout.SetColumnSpan(this.sourceTextBox, 3);
            this.sourceTextBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.sourceTextBox.Location = new System.Drawing.Point(131, 57);
            this.sourceTextBox.Name = StringTable.Efi();
            this.sourceTextBox.ReadOnly = true;
            this.sourceTextBox.Size = new System.Drawing.Size(395, 21);
            this.sourceTextBox.TabIndex = 1;
            this.sourceTextBox.TabStop = false;
            // 
            // memoLabel
            // 
            this.memoLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.memoLabel.AutoSize = true;
            this.memoLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.memoLabel.Location = new System.Drawing.Point(3, 81);
            this.memoLabel.Name = StringTable.EfK();
            this.memoLabel.Size = new System.Drawing.Size(118, 27);
            this.memoLabel.TabIndex = 0;
            this.memoLabel.Text = StringTable.Efk();
            this.memoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // referenceTextBox
            // 
            this.referenceTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.referenceTextBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.referenceTextBox.Location = new System.Drawing.Point(131, 30);
            this.referenceTextBox.Name = StringTable.EfL();
            this.referenceTextBox.ReadOnly = true;
            this.referenceTextBox.Size = new System.Drawing.Size(303, 21);
            this.referenceTextBox.TabIndex = 1;
            this.referenceTextBox.TabStop = false;
            // 
            // referenceLabel
            // 
            this.referenceLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.referenceLabel.AutoSize = true;
            this.referenceLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.referenceLabel.Location = new System.Drawing.Point(3, 27);
            this.referenceLabel.Name = StringTable.Efl();
            this.referenceLabel.Size = new System.Drawing.Size(122, 27);
            this.referenceLabel.TabIndex = 0;
            this.referenceLabel.Text = StringTable.EfM();
            this.referenceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // sourceLabel
            // 
            this.sourceLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left))); 
            this.sourceLabel.AutoSize = true;
            this.sourceLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.sourceLabel.Location = new System.Drawing.Point(3, 54);
            this.sourceLabel.Name = StringTable.Efm();
            this.sourceLabel.Size = new System.Drawing.Size(72, 27);
            this.sourceLabel.TabIndex = 0;
            this.sourceLabel.Text = StringTable.EGo();
            this.sourceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // amountLayout
            // 
            this.amountLayout.AutoSize = true;
            this.amountLayout.ColumnCount = 2;
            this.amountLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.amountLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.amountLayout.Controls.Add(this.amountTextBox, 0, 0);
            this.amountLayout.Controls.Add(this.amountUnitLabel, 1, 0);
            this.amountLayout.Location = new System.Drawing.Point(128, 0);
            this.amountLayout.Margin = new System.Windows.Forms.Padding(0);
            this.amountLayout.Name = StringTable.EfC();
            this.amountLayout.RowCount = 1;
            this.amountLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.amountLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.amountLayout.Size = new System.Drawing.Size(178, 27);
            this.amountLayout.TabIndex = 2;
            // 
            // amountTextBox
            // 
            this.amountTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.amountTextBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.amountTextBox.Location = new System.Drawing.Point(3, 3);
            this.amountTextBox.MaximumSize = new System.Drawing.Size(100, 0);
            this.amountTextBox.Name = StringTable.EfD();
            this.amountTextBox.ReadOnly = true;
            this.amountTextBox.Size = new System.Drawing.Size(83, 21);
            this.amountTextBox.TabIndex = 2;
            this.amountTextBox.TabStop = false;
            this.amountTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // amountUnitLabel
            // 
            this.amountUnitLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.amountUnitLabel.AutoSize = true;
            this.amountUnitLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.amountUnitLabel.Location = new System.Drawing.Point(92, 0);
            this.amountUnitLabel.Name = StringTable.Efc();
            this.amountUnitLabel.Size = new System.Drawing.Size(29, 27);
            this.amountUnitLabel.TabIndex = 3;
            this.amountUnitLabel.Text = StringTable.nH();
            this.amountUnitLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // dueDateLabel
            // 
            this.dueDateLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dueDateLabel.AutoSize = true;
            this.claimLayout.SetColumnSpan(this.dueDateLabel, 2);
            this.dueDateLabel.Location = new System.Drawing.Point(480, 0);
            this.dueDateLabel.Name = StringTable.EfE();
            this.dueDateLabel.Size = new System.Drawing.Size(84, 27);
            this.dueDateLabel.TabIndex = 4;
            this.dueDateLabel.Text = StringTable.Efe();
            this.dueDateLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mainLayout
            // 
            this.mainLayout.AutoSize = true;
            this.mainLayout.ColumnCount = 1;
            this.mainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainLayout.Controls.Add(this.holderGroupBox, 0, 2);
            this.mainLayout.Controls.Add(this.claimGroupBox, 0, 0);
            this.mainLayout.Controls.Add(this.registryGroupBox, 0, 1);
            this.mainLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainLayout.Location = new System.Drawing.Point(0, 0);
            this.mainLayout.Margin = new System.Windows.Forms.Padding(0);
            this.mainLayout.Name = StringTable.CSy();
            this.mainLayout.RowCount = 3;
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mainLayout.Size = new System.Drawing.Size(712, 514);
            this.mainLayout.TabIndex = 16;
            // 
            // ClaimEditor
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.AutoSize = true;
            this.Controls.Add(this.mainLayout);
            this.Font = new System.Drawing.Font(StringTable.bs(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = StringTable.EGP();
            this.Size = new System.Drawing.Size(712, 514);
            this.holderGroupBox.ResumeLayout(false);
            this.holderGroupBox.PerformLayout();
            this.holderLayout.ResumeLayout(false);
            this.holderLayout.PerformLayout();
            this.verificationLayout.ResumeLayout(false);
            this.verificationLayout.PerformLayout();
            this.holderFlagLayout.ResumeLayout(false);
            this.holderFlagLayout.PerformLayout();
            this.queueFlowPanel.ResumeLayout(false);
            this.queueFlowPanel.PerformLayout();
            this.queueLayout.ResumeLayout(false);
            this.queueLayout.PerformLayout();
            this.registryGroupBox.ResumeLayout(false);
            this.registryGroupBox.PerformLayout();
            this.registryLayout.ResumeLayout(false);
            this.registryLayout.PerformLayout();
            this.claimGroupBox.ResumeLayout(false);
            this.claimGroupBox.PerformLayout();
            this.claimLayout.ResumeLayout(false);
            this.claimLayout.PerformLayout();
            this.amountLayout.ResumeLayout(false);
            this.amountLayout.PerformLayout();
            this.mainLayout.ResumeLayout(false);
            this.mainLayout.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
