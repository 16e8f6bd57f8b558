/*
 * Shows a modal list from which the user picks values for one row of a report grid, and hands the
 * choice back through values, pendingAction and the selection accessors. The row's kind and code
 * cells, read in upper case, decide in FillList which repository loads the entries, what each list
 * line shows and what goes into values. values and CustomList.Items are kept in step, so a list
 * index maps straight to its stored value. On Load the list is filled, some branches reselect
 * earlier picks from SelectionState, and the Select All button appears only for multi-select
 * lists. When an action is pending, OK requires a selection, then marks the grid row current and
 * closes.
 */
#pragma warning disable
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.Grid;
using Xceed.Grid.Collections;
using AmaCore;
using AppointmentSync;
using App.Resources;
using App.Core2;
using App.Data4;
using Analysis.Dialogs;
using CreditorRegistry;
using DataAccess;
using DataSync;


namespace Reports
{
   [ComVisible(true)]
   public class SelectionDialog : Form
   {
      private System.ComponentModel.IContainer components;
      [AccessedThroughProperty("OkButton")]
      private Button _okButton;
      [AccessedThroughProperty("CancelButton")]
      private Button _cancelButton;
      [AccessedThroughProperty("SelectAllButton")]
      private Button _selectAllButton;
      [AccessedThroughProperty("CustomList")]
      private ListBox _customList;
      [AccessedThroughProperty("HintLabel")]
      private Label _hintLabel;
      [AccessedThroughProperty("TopPanel")]
      private Panel _topPanel;
      [AccessedThroughProperty("BottomPanel")]
      private Panel _bottomPanel;
      /// <summary>
      /// Index into grid.DataRows of the row this dialog edits. Its cells supply the kind, code,
      /// type and title text, and closing through OK makes it the grid's current row.
      /// </summary>
      protected int rowIndex;
      protected string rowKey;
      protected GridControl grid;
      protected ReportBase parentForm;
      /// <summary>
      /// Holds one stored value per list line, at the same index as CustomList.Items.
      /// GetSelectedItem, GetSelectedItems and the SelectMatching methods all rely on that pairing,
      /// so any code that adds to one list must add to the other.
      /// </summary>
      public ArrayList values;
      protected Guid procedureId;
      protected Guid typeId;
      protected Guid categoryId;
      protected Guid connectionId;
      /// <summary>
      /// Set by whichever FillList branch ran. While it is null or empty, OK closes without
      /// demanding a selection.
      /// </summary>
      public string pendingAction;
      /// <summary>
      /// Holds only a dot, used to split the row code into segments whose first part picks the
      /// branch in FillList.
      /// </summary>
      protected char[] separators;
      private const string ClsidD8 = "{000000D8-0000-0000-0000-000000000000}";
      private const string Clsid1B7 = "{000001B7-0000-0000-0000-000000000000}";
      private const string ClsidD9 = "{000000D9-0000-0000-0000-000000000000}";
      /// <summary>
      /// When true, ReportError and ReportException only write to the log and show no message box.
      /// </summary>
      public bool suppressMessages;
      /// <summary>
      /// Carries items and ids from an earlier choice; the Restore methods select the list lines
      /// that match them after a fill.
      /// </summary>
      private SelectionState selectionState;
      protected static ILog log = LogManager.GetLogger(typeof(SelectionDialog));

      public SelectionDialog()
      {
        // Hooking Load here means FillList runs only when the form is about to show, after the
        // state constructor has set grid and rowIndex.
        base.Load += new EventHandler(this.SelectionDialog_Load);
         this.values = new ArrayList();
         this.separators = new char[] { '.' };
         this.suppressMessages = false;
         // Runs last. It assigns the control properties, and their setters attach the click
         // handlers.
         this.InitializeComponent();
      }

      protected override void Dispose(bool disposing)
      {
         if (disposing && this.components != null)
         {
            this.components.Dispose();
         }
         base.Dispose(disposing);
      }

      /// <summary>
      /// Assigning through this setter moves the OkButton_Click handler from the old button to the
      /// new one. Removal works with a fresh delegate because delegates to the same method on the
      /// same object compare equal.
      /// </summary>
      internal virtual Button OkButton
      {
         [DebuggerNonUserCode]
         get
         {
            return this._okButton;
         }
         [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
         set
         {
            EventHandler handler = new EventHandler(this.OkButton_Click);
            Button button = this._okButton;
            if (button != null)
            {
               button.Click -= handler;
            }
            this._okButton = value;
            button = this._okButton;
            if (button != null)
            {
               button.Click += handler;
            }
         }
      }

      /// <summary>
      /// Hides Form.CancelButton behind a Button-typed property. InitializeComponent still sets
      /// base.CancelButton, so Escape presses this button.
      /// </summary>
      internal new virtual Button CancelButton
      {
         [DebuggerNonUserCode]
         get
         {
            return this._cancelButton;
         }
         [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
         set
         {
            EventHandler handler = new EventHandler(this.CancelButton_Click);
            Button button = this._cancelButton;
            if (button != null)
            {
               button.Click -= handler;
            }
            this._cancelButton = value;
            button = this._cancelButton;
            if (button != null)
            {
               button.Click += handler;
            }
         }
      }

      internal virtual Button SelectAllButton
      {
         [DebuggerNonUserCode]
         get
         {
            return this._selectAllButton;
         }
         [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
         set
         {
            EventHandler handler = new EventHandler(this.SelectAllButton_Click);
            Button button = this._selectAllButton;
            if (button != null)
            {
               button.Click -= handler;
            }
            this._selectAllButton = value;
            button = this._selectAllButton;
            if (button != null)
            {
               button.Click += handler;
            }
         }
      }

      internal virtual ListBox CustomList
      {
         [DebuggerNonUserCode]
         get
         {
            return this._customList;
         }
         [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
         set
         {
            // Double-clicking a list line runs the same handler as OK, so it goes through the same
            // selection check.
            EventHandler handler = new EventHandler(this.OkButton_Click);
            ListBox list = this._customList;
            if (list != null)
            {
               list.DoubleClick -= handler;
            }
            this._customList = value;
            list = this._customList;
            if (list != null)
            {
               list.DoubleClick += handler;
            }
         }
      }

      internal virtual Label HintLabel
      {
         [DebuggerNonUserCode]
         get
         {
            return this._hintLabel;
         }
         [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
         set
         {
            this._hintLabel = value;
         }
      }

      internal virtual Panel TopPanel
      {
         [DebuggerNonUserCode]
         get
         {
            return this._topPanel;
         }
         [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
         set
         {
            this._topPanel = value;
         }
      }

      internal virtual Panel BottomPanel
      {
         [DebuggerNonUserCode]
         get
         {
            return this._bottomPanel;
         }
         [DebuggerNonUserCode, MethodImpl(MethodImplOptions.Synchronized)]
         set
         {
            this._bottomPanel = value;
         }
      }

      /// <summary>
      /// Assigns each control through its property so the setters wire the Click and DoubleClick
      /// handlers, and suspends layout while sizing and docking. The list and buttons go in
      /// TopPanel, which fills the form, and the hint label goes in BottomPanel, docked below it.
      /// Select All starts hidden until UpdateSelectAllVisibility decides. AcceptButton and
      /// base.CancelButton tie Enter and Escape to the OK and Cancel buttons, and control names and
      /// texts come from StringTable.
      /// </summary>
      [DebuggerStepThrough]
      private void InitializeComponent()
      {
         this.OkButton = new Button();
         this.CancelButton = new Button();
         this.SelectAllButton = new Button();
         this.CustomList = new ListBox();
         this.HintLabel = new Label();
         this.TopPanel = new Panel();
         this.BottomPanel = new Panel();
         this.TopPanel.SuspendLayout();
         this.BottomPanel.SuspendLayout();
         base.SuspendLayout();
         this.OkButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
         this.OkButton.DialogResult = DialogResult.OK;
         this.OkButton.FlatStyle = FlatStyle.System;
         this.OkButton.Location = new Point(0x195, 7);
         this.OkButton.Name = StringTable.CachedString864();
         this.OkButton.Size = new Size(0x60, 0x18);
         this.OkButton.TabIndex = 1;
         this.OkButton.Text = StringTable.Byw();
         this.CancelButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
         this.CancelButton.DialogResult = DialogResult.Cancel;
         this.CancelButton.FlatStyle = FlatStyle.System;
         this.CancelButton.Location = new Point(0x195, 0x23);
         this.CancelButton.Name = StringTable.bV();
         this.CancelButton.Size = new Size(0x60, 0x18);
         this.CancelButton.TabIndex = 2;
         this.CancelButton.Text = StringTable.BaH();
         this.SelectAllButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
         this.SelectAllButton.FlatStyle = FlatStyle.System;
         this.SelectAllButton.Location = new Point(0x195, 140);
         this.SelectAllButton.Name = StringTable.boy();
         this.SelectAllButton.Size = new Size(0x60, 0x18);
         this.SelectAllButton.TabIndex = 3;
         this.SelectAllButton.Text = StringTable.boZ();
         this.SelectAllButton.Visible = false;
         this.CustomList.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
         this.CustomList.IntegralHeight = false;
         this.CustomList.Location = new Point(14, 8);
         this.CustomList.Name = StringTable.boz();
         this.CustomList.Size = new Size(0x181, 0x9b);
         this.CustomList.TabIndex = 3;
         this.HintLabel.ForeColor = Color.DimGray;
         this.HintLabel.Location = new Point(14, 2);
         this.HintLabel.Name = StringTable.bPA();
         this.HintLabel.Size = new Size(0x188, 40);
         this.HintLabel.TabIndex = 4;
         this.HintLabel.Text = StringTable.bPa();
         this.HintLabel.TextAlign = ContentAlignment.MiddleLeft;
         this.TopPanel.Controls.Add(this.CustomList);
         this.TopPanel.Controls.Add(this.SelectAllButton);
         this.TopPanel.Controls.Add(this.CancelButton);
         this.TopPanel.Controls.Add(this.OkButton);
         this.TopPanel.Dock = DockStyle.Fill;
         this.TopPanel.Location = new Point(0, 0);
         this.TopPanel.Name = StringTable.CachedString863();
         this.TopPanel.Size = new Size(0x1fd, 0xa9);
         this.TopPanel.TabIndex = 0x1b;
         this.BottomPanel.Controls.Add(this.HintLabel);
         this.BottomPanel.Dock = DockStyle.Bottom;
         this.BottomPanel.Location = new Point(0, 0xa9);
         this.BottomPanel.Name = StringTable.BHB();
         this.BottomPanel.Size = new Size(0x1fd, 0x2f);
         this.BottomPanel.TabIndex = 0x1c;
         this.AcceptButton = this.OkButton;
         this.AutoScaleBaseSize = new Size(5, 14);
         base.CancelButton = this.CancelButton;
         this.ClientSize = new Size(0x1fd, 0xd8);
         this.Controls.Add(this.TopPanel);
         this.Controls.Add(this.BottomPanel);
         this.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0xcc);
         this.FormBorderStyle = FormBorderStyle.FixedDialog;
         this.MaximizeBox = false;
         this.MinimizeBox = false;
         this.Name = StringTable.bPB();
         this.ShowInTaskbar = false;
         this.StartPosition = FormStartPosition.CenterParent;
         this.Text = StringTable.boq();
         this.TopPanel.ResumeLayout(false);
         this.TopPanel.PerformLayout();
         this.BottomPanel.ResumeLayout(false);
         base.ResumeLayout(false);
      }

      /// <summary>
      /// Chains to the parameterless constructor first so values, separators and the controls
      /// exist, then stores the context. The title gets StringTable.bDy() and the value of the
      /// row's StringTable.Ks() cell appended, so grid and rowIndex must already point at a valid
      /// row here.
      /// </summary>
      public SelectionDialog(SelectionState state, ReportBase report, Guid procedureId, Guid typeId, Guid categoryId, Guid connectionId, int rowIndex, string rowKey, GridControl grid) : this()
      {
         this.procedureId = procedureId;
         this.typeId = typeId;
         this.categoryId = categoryId;
         this.connectionId = connectionId;
         this.selectionState = state;
         this.parentForm = report;
         this.rowIndex = rowIndex;
         this.rowKey = rowKey;
         this.grid = grid;
         this.Text = Conversions.ToString(Operators.AddObject(this.Text, Operators.ConcatenateObject(StringTable.bDy(), this.grid.DataRows[this.rowIndex].Cells[StringTable.Ks()].Value)));
      }

      /// <summary>
      /// Both row readers upper-case the cell text, so every comparison in FillList sees the kind
      /// and code in upper case.
      /// </summary>
      [DebuggerNonUserCode]
      private string GetRowKind() => Conversions.ToString(this.grid.DataRows[this.rowIndex].Cells[StringTable.boR()].Value).ToUpper();

      [DebuggerNonUserCode]
      private string GetRowCode() => Conversions.ToString(this.grid.DataRows[this.rowIndex].Cells[StringTable.bor()].Value).ToUpper();

      /// <summary>
      /// Maps the single selected line to its stored value. SelectedIndex is -1 when nothing is
      /// selected, which lies outside values, so call this only after a line is picked, as OK
      /// enforces when an action is pending.
      /// </summary>
      [DebuggerNonUserCode]
      public object GetSelectedItem() => this.values[this.CustomList.SelectedIndex];

      /// <summary>
      /// A null stored value becomes Guid.Empty. Any other value must be a boxed Guid or the
      /// unboxing cast throws.
      /// </summary>
      [DebuggerNonUserCode]
      private Guid GetSelectedGuid()
      {
         object selected = this.values[this.CustomList.SelectedIndex];
         if (selected != null)
         {
            return (Guid) selected;
         }
         return Guid.Empty;
      }

      /// <summary>
      /// Builds a new list holding the stored value for every selected index, and returns an empty
      /// collection when nothing is selected. The enumerator is disposed in finally only if it
      /// implements IDisposable.
      /// </summary>
      [DebuggerNonUserCode]
      public ICollection GetSelectedItems()
      {
         ArrayList result = new ArrayList();
         IEnumerator enumerator = null;
         try
         {
            enumerator = this.CustomList.SelectedIndices.GetEnumerator();
            while (enumerator.MoveNext())
            {
               object index = enumerator.Current;
               result.Add(this.values[Conversions.ToInteger(index)]);
            }
         }
         finally
         {
            if (enumerator is IDisposable)
            {
               (enumerator as IDisposable).Dispose();
            }
         }
         return result;
      }

      [DebuggerStepThrough]
      public void SelectIndex(int index)
      {
         this.CustomList.SetSelected(index, true);
      }

      [DebuggerStepThrough]
      public int GetItemCount() => this.CustomList.Items.Count;

      /// <summary>
      /// Filling must come first, because the Select All visibility reads the SelectionMode that
      /// FillList may switch to MultiExtended.
      /// </summary>
      private void SelectionDialog_Load(object sender, EventArgs e)
      {
         this.FillList();
         this.UpdateSelectAllVisibility();
      }

      /// <summary>
      /// Chooses the list's source from the row's kind and code, and fills values and
      /// CustomList.Items together between BeginUpdate and EndUpdate. The first three checks are
      /// separate ifs, not chained with else. The StringTable.bPG() kind branch returns after
      /// whichever sub-branch matches its first code segment.
      /// </summary>
      private void FillList()
      {
         this.Height = 0xf4;
         string kind = this.GetRowKind();
         string code = this.GetRowCode();
         // Kind and code must both match exactly, and here the code is compared whole rather than
         // split.
         if (Operators.CompareString(kind, StringTable.bPb(), false) == 0 && Operators.CompareString(code, StringTable.bPC(), false) == 0)
         {
            AccountSet accounts = EntryRepository.LoadById(this.connectionId, null);
            this.CustomList.BeginUpdate();
            IEnumerator<AccountSet.AccountEntry> entries = null;
            try
            {
               entries = accounts.A.GetEnumerator();
               while (entries.MoveNext())
               {
                  AccountSet.AccountEntry entry = entries.Current;
                  // Each entry adds its A to values and a line built from a StringTable prefix
                  // chosen by entry.C, then entry.B, a separator and entry.c.
                  this.values.Add(entry.A);
                  this.CustomList.Items.Add(Conversions.ToString(Interaction.IIf(entry.C, StringTable.bPc(), StringTable.bPD())) + entry.B + StringTable.aDY() + entry.c);
               }
            }
            finally
            {
               if (entries != null)
               {
                  entries.Dispose();
               }
            }
            this.CustomList.EndUpdate();
            this.pendingAction = StringTable.aFK();
            this.HintLabel.Text = StringTable.bPd();
         }
         // Only the first dot-separated segment is compared, so a code of the form PART1.PART2
         // matches on PART1 alone.
         if (Operators.CompareString(kind, StringTable.boS(), false) == 0 && Operators.CompareString(code.Split(this.separators)[0], StringTable.bPE(), false) == 0)
         {
            AccountSet accounts = EntryRepository.LoadById(this.connectionId, null);
            ArrayList seen = new ArrayList();
            this.CustomList.BeginUpdate();
            IEnumerator<AccountSet.AccountEntry> entries = null;
            try
            {
               entries = accounts.A.GetEnumerator();
               while (entries.MoveNext())
               {
                  AccountSet.AccountEntry entry = entries.Current;
                  // Lines are deduplicated on entry.b. The first entry with a given b is kept and
                  // later ones are skipped, so entries whose b runs x, y, x yield two lines, and
                  // values holds the A of the first x only.
                  if (!seen.Contains(entry.b))
                  {
                     seen.Add(entry.b);
                     this.values.Add(entry.A);
                     this.CustomList.Items.Add(entry.c);
                  }
               }
            }
            finally
            {
               if (entries != null)
               {
                  entries.Dispose();
               }
            }
            this.CustomList.EndUpdate();
            this.pendingAction = StringTable.bPe();
            this.HintLabel.Text = StringTable.bPd();
         }
         // Offers two fixed outcomes. values holds the same title strings that the list shows, so
         // the stored value is the display text itself.
         if (Operators.CompareString(kind, StringTable.boS(), false) == 0 && Operators.CompareString(code.Split(this.separators)[0], StringTable.bPF(), false) == 0)
         {
            new ArrayList();
            this.CustomList.BeginUpdate();
            this.values.Add(EnumTitles.GetTitle(BankruptcyOutcome.Terminated));
            this.CustomList.Items.Add(EnumTitles.GetTitle(BankruptcyOutcome.Terminated));
            this.values.Add(EnumTitles.GetTitle(BankruptcyOutcome.Declared));
            this.CustomList.Items.Add(EnumTitles.GetTitle(BankruptcyOutcome.Declared));
            this.CustomList.EndUpdate();
            this.pendingAction = StringTable.bPf();
            this.HintLabel.Text = StringTable.bPd();
         }
         // GetRowCode upper-cases the code and it is lowered again below, so this branch compares
         // lower-case segments.
         if (Operators.CompareString(kind, StringTable.bPG(), false) == 0)
         {
            string[] parts = this.GetRowCode().ToLower().Split(this.separators);
            if (parts.Length > 0)
            {
               if (Operators.CompareString(parts[0], StringTable.bkr(), false) == 0)
               {
                  // Without a parent report or its abjw the list stays empty, but pendingAction is
                  // still set, so OK will then warn that nothing is selected.
                  if (this.parentForm != null && this.parentForm.abjw != null)
                  {
                     DocumentDataSet pages = PageGateway.LoadPagesById(this.parentForm.abjw.a());
                     Guid pageId = Guid.Empty;
                     // When pages.DocumentTable.j is positive, the first row's A becomes pageId;
                     // otherwise Guid.Empty is passed to the filter.
                     if (pages.DocumentTable.j > 0)
                     {
                        pageId = pages.DocumentTable[0].A;
                     }
                     ProcedureStage stage = PageGateway.GetPageKind(this.parentForm.abju);
                     // The bulletin is found from the procedure and the stage that GetPageKind
                     // derives from the parent's abju. Its drafts are then filtered against
                     // pageId.
                     Guid bulletinId = BulletinRepository.GetBulletinId(this.procedureId, stage);
                     BulletinRepository.BulletinDraft[] drafts = new MeetingReportBuilder().BuildAgendaItemDtos(bulletinId, false);
                     this.CustomList.BeginUpdate();
                     if (drafts != null)
                     {
                        ArrayList filtered = RecordHelper.FilterBulletinItems(drafts, pageId);
                        int last = filtered.Count - 1;
                        int index = 0;
                        while (index <= last)
                        {
                           this.CustomList.Items.Add(((BulletinRepository.BulletinDraft) filtered[index]).Title);
                           // values stores each line's position in the filtered list, not an id.
                           // Three filtered drafts give values 0, 1 and 2, so callers must map
                           // those positions back to the same filtered list.
                           this.values.Add(index);
                           index = checked(index + 1);
                        }
                     }
                     this.CustomList.EndUpdate();
                     this.CustomList.SelectionMode = SelectionMode.MultiExtended;
                  }
                  this.pendingAction = StringTable.bkr();
                  return;
               }
               if (Operators.CompareString(parts[0], StringTable.bPg(), false) == 0)
               {
                  string field = parts[1];
                  // Entries are loaded only when the second segment matches StringTable.WD() or
                  // StringTable.Ks(). Otherwise the list stays empty and the restore below finds
                  // nothing to select.
                  if (Operators.CompareString(field, StringTable.WD(), false) == 0 || Operators.CompareString(field, StringTable.Ks(), false) == 0)
                  {
                     ManagerProcedureDataSet booking = ProcedureService.LoadBooking(this.typeId, this.categoryId, this.connectionId);
                     string debtorText = StringTable.bPH();
                     string debtorExtra = StringTable.ao();
                     string ownerText = StringTable.bPh();
                     string ownerExtra = StringTable.ao();
                     // The names start as StringTable defaults and the extras as StringTable.ao().
                     // They are replaced from the booking's first row only when booking.A.au is
                     // positive.
                     if (booking.A.au > 0)
                     {
                        debtorText = Conversions.ToString(RecordService2.GetFieldValue(booking.A[0], CreditorRole.PartyDebtor, StringTable.Ks(), debtorText));
                        debtorExtra = Conversions.ToString(RecordService2.GetFieldValue(booking.A[0], CreditorRole.PartyDebtor, StringTable.WD(), debtorExtra));
                        ownerText = Conversions.ToString(RecordService2.GetFieldValue(booking.A[0], CreditorRole.OwnerDebtor, StringTable.Ks(), ownerText));
                        ownerExtra = Conversions.ToString(RecordService2.GetFieldValue(booking.A[0], CreditorRole.OwnerDebtor, StringTable.WD(), ownerExtra));
                     }
                     this.CustomList.SelectionMode = SelectionMode.MultiExtended;
                     this.CustomList.BeginUpdate();
                     // Each party is stored as a three-element array of display text, extra text
                     // and a Guid, and RestoreExcludedItems matches on element 2 only. The list
                     // shows the fixed default labels, while the loaded names go only into values.
                     this.values.Add(new object[] { debtorText, debtorExtra, new Guid(StringTable.aCH()) });
                     this.CustomList.Items.Add(StringTable.bPH());
                     this.values.Add(new object[] { ownerText, ownerExtra, new Guid(StringTable.aCJ()) });
                     this.CustomList.Items.Add(StringTable.bPh());
                     // Each contact row returned adds one more array whose Guid slot is contact.A,
                     // shown in the list by its formatted address.
                     BankContactCollection contacts = DataSetLoader.LoadByIdExcludingDate(this.procedureId, true, DateTime.MinValue);
                     if (contacts.A.ab > 0)
                     {
                        IEnumerator<BankContactCollection.ContactRow> contactEnumerator = null;
                        try
                        {
                           contactEnumerator = contacts.A.GetEnumerator();
                           while (contactEnumerator.MoveNext())
                           {
                              BankContactCollection.ContactRow contact = contactEnumerator.Current;
                              string joined = TextUtils.JoinParts(contact.F, contact.f, contact.G, contact.g, TextUtils.JoinMode.Standard);
                              this.values.Add(new object[] { AddressRepository.FormatWithParts(contact), joined, contact.A });
                              this.CustomList.Items.Add(AddressRepository.FormatWithParts(contact));
                           }
                        }
                        finally
                        {
                           if (contactEnumerator != null)
                           {
                              contactEnumerator.Dispose();
                           }
                        }
                     }
                     this.CustomList.EndUpdate();
                  }
                  // Runs even when nothing was loaded. With values empty, its loop bounds give
                  // zero passes.
                  this.RestoreExcludedItems();
                  this.pendingAction = StringTable.bPI();
                  return;
               }
               if (Operators.CompareString(parts[0], StringTable.aQc(), false) == 0)
               {

                  // An empty record set is reported up front. ReportError only logs and warns, so
                  // the code goes on to build an empty list and checks the count again below.
                  ReportDataSet records = RecordRepository.LoadByIdOnConnection(this.connectionId, null);
                  ProcedureService.LoadBooking(this.typeId, this.categoryId, this.connectionId);
                  if (records.A.k == 0)
                  {
                     this.ReportError(StringTable.bPi());
                  }
                  this.CustomList.BeginUpdate();
                  IEnumerator<ReportDataSet.eyc> recordEnumerator = null;
                  try
                  {
                     recordEnumerator = records.A.GetEnumerator();
                     while (recordEnumerator.MoveNext())
                     {
                        ReportDataSet.eyc record = recordEnumerator.Current;
                        // Records whose e flag is set are skipped, so the list can end up empty
                        // even when records exist. The count check after EndUpdate catches that
                        // case.
                        if (!record.e)
                        {
                           string personName = TextUtils.FormatPersonName(record.a, record.b, record.B);
                           this.values.Add(record.A);
                           this.CustomList.Items.Add(personName);
                        }
                     }
                  }
                  finally
                  {
                     if (recordEnumerator != null)
                     {
                        recordEnumerator.Dispose();
                     }
                  }
                  this.CustomList.EndUpdate();
                  this.CustomList.SelectionMode = SelectionMode.MultiExtended;
                  if (this.CustomList.Items.Count == 0)
                  {
                     this.ReportError(StringTable.bPi());
                  }
                  this.pendingAction = StringTable.aQD();
                  // Runs after MultiExtended is set, so every matching id can stay selected at
                  // once.
                  this.RestoreSelectedIds();
                  return;
               }
               if (Operators.CompareString(parts[0], StringTable.bPJ(), false) == 0)
               {
                  // A null type cell is read as Guid.Empty and so falls through to the final else.
                  object typeValue = this.GetRowTypeValue();
                  Guid typeGuid = (typeValue == null) ? Guid.Empty : (Guid)typeValue;
                  ItemGroup categories;
                  // The type Guid picks the groups. Either the StringTable.bPj() or the
                  // StringTable.bPK() Guid loads FixedAssets, StringTable.bPk() loads Resources,
                  // and any other value loads the seven groups listed below by id.
                  if (typeGuid == new Guid(StringTable.bPj()) || typeGuid == new Guid(StringTable.bPK()))
                  {
                     categories = BalanceRepository.LoadByKeys(RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FixedAssets), this.procedureId);
                  }
                  else if (typeGuid == new Guid(StringTable.bPk()))
                  {
                     categories = BalanceRepository.LoadByKeys(RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Resources), this.procedureId);
                  }
                  else
                  {
                     List<Guid> groups = new List<Guid>
                     {
                        RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShowAll),
                        RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IntangibleAssets),
                        RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LongInvestments),
                        RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShortInvestments),
                        RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax),
                        RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets),
                        RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt)
                     };
                     categories = BalanceRepository.LoadByIds(this.procedureId, groups);
                  }
                  this.CustomList.BeginUpdate();
                  IEnumerator<ItemGroup.AssetCategoryRow> categoryEnumerator = null;
                  try
                  {
                     categoryEnumerator = categories.A.GetEnumerator();
                     while (categoryEnumerator.MoveNext())
                     {
                        ItemGroup.AssetCategoryRow category = categoryEnumerator.Current;
                        // Each category adds its A to values and shows its a in the list.
                        this.values.Add(category.A);
                        this.CustomList.Items.Add(category.a);
                     }
                  }
                  finally
                  {
                     if (categoryEnumerator != null)
                     {
                        categoryEnumerator.Dispose();
                     }
                  }
                  this.CustomList.EndUpdate();
                  this.CustomList.SelectionMode = SelectionMode.MultiExtended;
                  if (this.CustomList.Items.Count == 0)
                  {
                     this.ReportError(StringTable.bPL());
                  }
                  this.pendingAction = StringTable.bPJ();
                  this.RestoreExcludedIds();
                  return;
               }
            }
            else
            {
               MessageDisplay.ShowWarning(this, StringTable.bPl());
            }
         }

      }

      /// <summary>
      /// Select All is shown only for the multi-select lists that some FillList branches set up;
      /// single-select lists keep it hidden.
      /// </summary>
      private void UpdateSelectAllVisibility() => this.SelectAllButton.Visible = (this.CustomList.SelectionMode == SelectionMode.MultiExtended);

      private void SelectMatching(ArrayList items)
      {
         if (items.Count > 0)
         {
            int lastValue = this.values.Count - 1;
            int valueIndex = 0;
            while (valueIndex <= lastValue)
            {
               int lastItem = items.Count - 1;
               int itemIndex = 0;
               while (itemIndex <= lastItem)
               {
                  if (Operators.ConditionalCompareObjectEqual(this.values[valueIndex], items[itemIndex], false))
                  {
                     this.CustomList.SetSelected(valueIndex, true);
                  }
                  itemIndex = checked(itemIndex + 1);
               }
               valueIndex = checked(valueIndex + 1);
            }
         }
      }

      private void SelectMatching(List<Guid> ids)
      {
         if (ids.Count > 0)
         {
            int lastValue = this.values.Count - 1;
            int valueIndex = 0;
            while (valueIndex <= lastValue)
            {
               int lastId = ids.Count - 1;
               int idIndex = 0;
               while (idIndex <= lastId)
               {
                  object value = this.values[valueIndex];
                  Guid id = (value == null) ? (Guid)Guid.Empty : (Guid)value;
                  if (id == ids[idIndex])
                  {
                     this.CustomList.SetSelected(valueIndex, true);
                  }
                  idIndex = checked(idIndex + 1);
               }
               valueIndex = checked(valueIndex + 1);
            }
         }
      }

      private void RestoreSelectedItems()
      {
         this.SelectMatching(this.selectionState.SelectedItems);
      }

      private void RestoreSelectedIds()
      {
         this.SelectMatching(this.selectionState.SelectedIds);
      }

      private void RestoreExcludedIds()
      {
         this.SelectMatching(this.selectionState.ExcludedIds);
      }

      /// <summary>
      /// Matches on element 2 of each array, the Guid slot, and ignores the two texts. Both the
      /// stored values and the saved items must be object arrays of at least three elements.
      /// </summary>
      [DebuggerStepThrough]
      private void RestoreExcludedItems()
      {
         if (this.selectionState.ExcludedItems.Count > 0)
         {
            int lastValue = this.values.Count - 1;
            int valueIndex = 0;
            while (valueIndex <= lastValue)
            {
               int lastItem = this.selectionState.ExcludedItems.Count - 1;
               int itemIndex = 0;
               while (itemIndex <= lastItem)
               {
                  if (Operators.ConditionalCompareObjectEqual(((object[]) this.values[valueIndex])[2], ((object[]) this.selectionState.ExcludedItems[itemIndex])[2], false))
                  {
                     this.CustomList.SetSelected(valueIndex, true);
                  }
                  itemIndex = checked(itemIndex + 1);
               }
               valueIndex = checked(valueIndex + 1);
            }
         }
      }

      /// <summary>
      /// The OK button's DialogResult has already set the form's result before this handler runs.
      /// Resetting it to None keeps the dialog open unless a path below sets OK again.
      /// </summary>
      private void OkButton_Click(object sender, EventArgs e)
      {
         base.DialogResult = DialogResult.None;
         // With no pending action, the dialog closes without an OK result.
         if (string.IsNullOrEmpty(this.pendingAction))
         {
            this.grid.CurrentRow = this.grid.DataRows[this.rowIndex];
            base.Close();
         }
         else if (this.CustomList.SelectedIndex == -1)
         {
            // The warning text differs between multi-select and single-select lists.
            if (this.CustomList.SelectionMode == SelectionMode.MultiExtended)
            {
               this.ReportError(StringTable.bPM());
            }
            else
            {
               this.ReportError(StringTable.bPm());
            }
         }
         else
         {
            // Only this path returns OK, and only once a line is selected. The edited row is made
            // current in the grid before closing.
            base.DialogResult = DialogResult.OK;
            this.grid.CurrentRow = this.grid.DataRows[this.rowIndex];
            base.Close();
         }
      }

      /// <summary>
      /// Selects every line one by one. It does nothing in single-select mode, where the button is
      /// also hidden.
      /// </summary>
      private void SelectAllButton_Click(object sender, EventArgs e)
      {
         if (this.CustomList.SelectionMode == SelectionMode.MultiExtended)
         {
            int last = this.CustomList.Items.Count - 1;
            int index = 0;
            while (index <= last)
            {
               this.CustomList.SetSelected(index, true);
               index = checked(index + 1);
            }
         }
      }

      /// <summary>
      /// Closes without touching DialogResult, which the button's own Cancel DialogResult has
      /// already set.
      /// </summary>
      private void CancelButton_Click(object sender, EventArgs e) => base.Close();

      /// <summary>
      /// Reads the raw value of the row's StringTable.box() cell, which the category branch unboxes
      /// as a Guid.
      /// </summary>
      [DebuggerNonUserCode]
      private object GetRowTypeValue()
      {
         return this.grid.DataRows[this.rowIndex].Cells[StringTable.box()].Value;
      }

      /// <summary>
      /// Always logs the kind, code and message through the StringTable.boY() format. The message
      /// box is skipped when suppressMessages is true.
      /// </summary>
      private void ReportError(string message)
      {
         log.ErrorFormat(StringTable.boY(), this.GetRowKind(), this.GetRowCode(), message);
         if (!this.suppressMessages)
         {
            MessageDisplay.ShowWarning(this, message);
         }
      }

      /// <summary>
      /// Logs the exception first, then shows it to the user unless suppressMessages is true.
      /// </summary>
      private void ReportException(Exception exception)
      {
         log.Error(exception);
         if (!this.suppressMessages)
         {
            MessageDisplay.ShowExceptionMessage(exception, null);
         }
      }
   }
}
