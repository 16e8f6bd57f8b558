using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using App.Resources;
using App.Views2;

namespace Accounting
{
  internal class TransactionEditorForm : Form
  {
    private LotPosition lotPosition;
    private IShellState editor;
    private int rowIndex;
    private IList<Transaction2> rows;
    private ReferenceNode options;
    private PaymentService header;
    private Guid statementId;
    private readonly IShellWindow context;
    private Dictionary<Guid, decimal> debits;
    private Dictionary<Guid, decimal> credits;
    private IContainer components;
    private Button finishButton;
    private Button cancelButton;
    private Button nextButton;
    private Button backButton;
    private TableLayoutPanel mainLayout;
    private TableLayoutPanel editorPanel;

    /// <summary> Передаётся в этот конструктор, помимо остального
    /// NOTE: корзина копируется из диалога отбора сведений "напрямую" в rowTrash
    /// NOTE: корзины из accSelStructure копируются в диалоге отбора сведений "напрямую" в selStructures
    public TransactionEditorForm(Statement statement)
    {
      // Rejects a missing or invalid statement before any field is read, so the form is never
      // built half-initialised.
      if (statement == null || !statement.IsValid())
      {
        throw new ArgumentException(StringTable.CSV());
      }
      
      this.options = statement.GetOptions();
      this.rowIndex = statement.GetIndex();
      this.rows = statement.GetLines();
      this.header = statement.GetHeader();
      this.statementId = statement.GetId();
      this.context = statement.GetContext();
      // debits and credits are the statement's own dictionaries, not copies; the running totals
      // changed here are seen by whoever holds the statement, even if the dialog is cancelled.
      this.debits = statement.GetDebits();
      this.credits = statement.GetCredits();
      
      this.InitializeComponent();
      // ShowCurrentRow must run before UpdateNavigationButtons so the Next button state includes
      // the editor's own enabled state.
      this.ShowCurrentRow();
      this.UpdateNavigationButtons();
    }

    /// <summary> Показать для строки с индексом this.rowPos в функторе this.rowFun
    private void ShowCurrentRow()
    {
      Control oldControl;
      // NOTE: Случай требования выбора исходных сведений в диалоге
      if (this.editor != null)
      {
        // The handler is detached and the old control disposed before a new editor is built, so
        // only the current editor can change button state.
        this.editor.RemoveShellHandler(new EventHandler<EventArgs>(this.Editor_StateChanged));
        oldControl = (Control)this.editor;
        this.editorPanel.Controls.Remove(oldControl);
        oldControl.Dispose();
      }

      // A fresh LotPosition is built for every row shown, over the shared totals, so navigation
      // always starts from the stored row and not from unsaved edits.
      this.lotPosition = new LotPosition(this.header, this.rows[this.rowIndex], this.options,
                        this.statementId, this.debits, this.credits);
      // NOTE: Показать диалог выбора исходных сведений
      if (this.lotPosition.Request.IsPaid)
      {
        var linkControl = new RecordLinkControl(this.lotPosition, this.context);
        linkControl.Top = 0;
        linkControl.Left = 0;
        linkControl.TabIndex = 1;
        this.editor = linkControl;
      }
      else
      {
        // NOTE: Показать диалог выбора результирующего документа
        var claimEditor = new ClaimEditor(this.lotPosition, this.context);
        claimEditor.Top = 0;
        claimEditor.Left = 0;
        claimEditor.TabIndex = 1;
        this.editor = claimEditor;
      }

      Control editorControl = this.editor as Control;
      // NOTE: Ширина диалога выбора исходных сведений "тянется" под ширину формы
      editorControl.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
      this.editorPanel.Controls.Add(editorControl);
      editorControl.Focus();

      // NOTE: Обработка события необходимости активации кнопки 'Force'
      this.editor.AddShellHandler(new EventHandler<EventArgs>(this.Editor_StateChanged));
      
      // NOTE: Обработать начальную неактивность кнопки 'Force'
      this.Editor_StateChanged(null, EventArgs.Empty);
    }
    
    /// <summary> Перенести данные из диалога в корзину rowTrash
    private void SaveCurrentRow()
    {
      // NOTE: Случай до выбора исходного документа
      if (this.editor == null)
      {
        return;
      }
      // NOTE: Прочитать сведения из диалога в строку корзины
      Transaction2 current = this.lotPosition.Request;
      // NOTE: Исходный документ был принудительно выбран только признаком невыбрано из служебной структуры
      if (!current.IsPaid && current.Kind != Accounting.Region.West)
      {
        // NOTE: Сбросить требование этого формату результирующего документа
        current.BudgetId = System.Guid.Empty;
      }

      // Must be computed before CopyValues overwrites the stored row, since it compares the stored
      // Id with the edited one. True only when this save assigns a result document to a row that
      // had none.
      bool idAssigned = this.rows[this.rowIndex].Id == System.Guid.Empty && current.Id != System.Guid.Empty;
      // NOTE: Предыдущие сведения до пользовательского редактирования строки корзины
      Transaction2 stored = this.rows[this.rowIndex];
      
      // NOTE: Подсчитать новое значение суммарного количества строк для исходного формата строки документа
      this.UpdateDebits(stored, current);
      // NOTE: Подсчитать новое значение суммарного количества строк для результирующего формата строки документа
      this.UpdateCredits(stored, current);
      
      // NOTE: Сохранить результаты  строки корзины в словарях диалога отбора
      this.lotPosition.ClassifyRequest(current);
      
      // NOTE: Заменить сведения о строке оболочке, чтобы при переходах между строками корзины корзина была полностью заполнена
      
      Transaction2.CopyValues(current, this.rows[this.rowIndex]);

      // NOTE: Был выбран тип документа
      if (idAssigned)
      {
        // NOTE: Все условия требовать выбора совокупности однотипных документов
        this.ApplyDocumentToEmptyRows(current);
      }
    }

    /// <summary> Подсчитать количество строк для исходного формата строки документа
    private void UpdateDebits(Transaction2 stored, Transaction2 edited)
    {
      // A row counts toward debits only with Kind West and a non-empty BudgetId. Example: moving a
      // row of Amount 5 from budget A to B takes 5 from A and adds 5 to B. A missing key throws
      // KeyNotFoundException.
      bool editedHasBudget = edited.Kind == Accounting.Region.West && edited.BudgetId != Guid.Empty;
      bool storedHasBudget = stored.Kind == Accounting.Region.West && stored.BudgetId != Guid.Empty;
      if (editedHasBudget == true && storedHasBudget == false)
      {
        // NOTE: Увеличить суммарное количество
        this.debits[edited.BudgetId] = (this.debits[edited.BudgetId] + edited.Amount);
      }
      else if (editedHasBudget == false && storedHasBudget == true)
      {
        // NOTE: Уменьшить суммарное количество
        this.debits[stored.BudgetId] = (this.debits[stored.BudgetId] - stored.Amount);
      }
      else if (editedHasBudget == true && storedHasBudget == true && edited.BudgetId != stored.BudgetId)
      {
        // NOTE: Сменить тип документа
        this.debits[stored.BudgetId] = (this.debits[stored.BudgetId] - stored.Amount);
        this.debits[edited.BudgetId] = (this.debits[edited.BudgetId] + edited.Amount);
      }

      if (editedHasBudget == true)
      {
        // NOTE: Прочитать строку
        RecordDetail detail = this.lotPosition.BuildLots()
                      .FirstOrDefault(item => item.Key == edited.BudgetId);
        // detail is a struct or the lookup is expected to succeed; a missing key here depends on
        // BuildLots containing every budget in debits.
        edited.PlannedAmount = detail.Total;
      }
      else
      {
        edited.PlannedAmount = null;
      }
    }

    /// <summary> Подсчитать количество строк для результирующего формата строки документа
    private void UpdateCredits(Transaction2 stored, Transaction2 edited)
    {
      // Same rule as UpdateDebits for credits, keyed by CategoryId when Kind is Central. Both
      // methods set PlannedAmount, so for a row with both links the credits value is the one kept.
      bool storedHasCategory = stored.Kind == Accounting.Region.Central && stored.CategoryId != System.Guid.Empty;
      bool editedHasCategory = edited.Kind == Accounting.Region.Central && edited.CategoryId != Guid.Empty;
      if (editedHasCategory == true && storedHasCategory == false)
      {
        // NOTE: Увеличить суммарное количество
        this.credits[edited.CategoryId] = (this.credits[edited.CategoryId] + edited.Amount);
      }
      else if (editedHasCategory == false && storedHasCategory == true)
      {
        // NOTE: Уменьшить суммарное количество
        this.credits[stored.CategoryId] = (this.credits[stored.CategoryId] - stored.Amount);
      }
      else if (editedHasCategory == true && storedHasCategory == true && edited.CategoryId != stored.CategoryId)
      {
        // NOTE: Сменить тип документа
        this.credits[stored.CategoryId] = (this.credits[stored.CategoryId] - stored.Amount);
        this.credits[edited.CategoryId] = (this.credits[edited.CategoryId] + edited.Amount);
      }

      if (editedHasCategory == true)
      {
        // NOTE: Прочитать строку
        LedgerEntry entry = this.lotPosition.GetEntries()
                      .FirstOrDefault(item => item.Id == edited.CategoryId);
        edited.PlannedAmount = entry.Amount;
      }
      else if (edited.Kind != Accounting.Region.West || edited.BudgetId == Guid.Empty)
      {
        edited.PlannedAmount = null;
      }
    }

    /// <summary>выбор результирующего документа из строки типизации
    private void ApplyDocumentToEmptyRows(Transaction2 row)
    {
      // NOTE: Если в выбранной подходящей строке нет исходного документа, то ничего не делать
      Guid documentId = row.Id;
      // Nothing to propagate when the row has no result document.
      if (documentId == Guid.Empty)
      {
        return;
      }

      // NOTE: Гдя выбранной подходящей строки результ. документ не выбран
      if (this.lotPosition.LookupKind(documentId) == null)
      {
        // NOTE: Сделать её единственным исходным документом
        this.lotPosition.ResetRequest(row);
        return;
      }

      // NOTE: Найти строки пусого документа в корзине
      foreach (Transaction2 candidate in this.rows)
      {
        // Only rows still without a result document and with the same Subcategory and Category are
        // filled in; rows already assigned are left alone.
        if (candidate.Id == Guid.Empty && candidate.Subcategory == row.Subcategory
            && candidate.Category == row.Category)
        {
          // NOTE: Выбор результирующего документа сделать в этой строке корзины
          candidate.Id = documentId;
          candidate.Source = row.Source;
          candidate.Destination = row.Destination;
          // Retry becomes Timeout and Skipped becomes Cancelled; an unset Kind then defaults to
          // South. Each candidate is checked against both states in turn.
          if (candidate.State == StatusCode.Retry)
          {
            candidate.State = StatusCode.Timeout;
            if (candidate.Kind == default(Accounting.Region))
            {
              candidate.Kind = Accounting.Region.South;
            }
          }

          if (candidate.State == StatusCode.Skipped)
          {
            candidate.State = StatusCode.Cancelled;
            if (candidate.Kind == default(Accounting.Region))
            {
              candidate.Kind = Accounting.Region.South;
            }
          }
        }
      }
    }

    /// <summary> Сохранить сведения о текущей строке и перейти к следующей строке корзины
    private void NextButton_Click(object sender, EventArgs e)
    {
      // The editor's contents are pushed into the request first so SaveCurrentRow reads the user's
      // latest input.
      this.editor?.ApplyShellState(this.lotPosition.Request);
      // NOTE: Перенести введённые данные в строку корзины
      this.SaveCurrentRow();
      // NOTE: Обработать следующую строку
      this.rowIndex++;
      // NOTE: Обработать начальную активность кнопки возврата назад
      this.UpdateNavigationButtons();
      // NOTE: Показать новую строку
      this.ShowCurrentRow();
    }

    /// <summary> Сохранить сведения о текущей строке и завершить диалог с возвратом истины
    private void FinishButton_Click(object sender, EventArgs e)
    {
      // NOTE: Перенести введённые данные в строку корзины
      this.editor?.ApplyShellState(this.lotPosition.Request);
      this.SaveCurrentRow();
      this.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.Close();
    }

    /// <summary> Вернуться к редактированию предыдущей строки корзины
    private void BackButton_Click(object sender, EventArgs e)
    {
      // NOTE: Обработать предыдущую строку
      this.rowIndex--;
      // NOTE: Обработать начальную активность кнопки возврата назад
      this.UpdateNavigationButtons();
      // NOTE: Показать новую строку
      this.ShowCurrentRow();
    }

    /// <summary> Обработать начальную активность кнопки возврата назад
    private void UpdateNavigationButtons()
    {
      // NOTE: Кнопка возврата назад активна
      this.backButton.Enabled = (this.rowIndex > 0);

      // NOTE: Снять активность на кнопку перехода далее для вершины корзины
      if (this.editor != null)
      {
        // Next stays disabled on the last row, so rowIndex never passes rows.Count - 1; Finish is
        // the only way to save the last row.
        this.nextButton.Enabled = (this.rowIndex < this.rows.Count - 1 && this.editor.IsShellEnabled());
      }
      else
      {
        this.nextButton.Enabled = (this.rowIndex < this.rows.Count - 1);
      }
    }
    
    /// <summary> Обработать факт выбора результирующего документа вне функтора
    private void Editor_StateChanged(object sender, EventArgs e)
    {
      // NOTE: Снять активность на кнопку перехода далее для вершины корзины
      if (this.editor != null)
      {
        this.finishButton.Enabled = this.editor.IsShellEnabled();
        // Kept consistent with UpdateNavigationButtons: Next needs both a later row and an editor
        // that reports itself complete.
        this.nextButton.Enabled = (this.rowIndex < this.rows.Count - 1 && this.editor.IsShellEnabled());
      }
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && this.components != null)
      {
        this.components.Dispose();
      }
      
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.backButton = new Button();
      this.nextButton = new Button();
      this.finishButton = new Button();
      this.cancelButton = new Button();
      this.mainLayout = new TableLayoutPanel();
      this.editorPanel = new TableLayoutPanel();
      this.mainLayout.SuspendLayout();
      this.SuspendLayout();
      // 
      // backButton
      // 
      this.backButton.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
      this.backButton.Location = new Point(93, 516);
      this.backButton.Margin = new Padding(10, 3, 3, 7);
      this.backButton.Name = StringTable.CSv();
      this.backButton.Size = new Size(75, 23);
      this.backButton.TabIndex = 101;
      this.backButton.Text = StringTable.CSW();
      this.backButton.UseVisualStyleBackColor = true;
      this.backButton.Click += this.BackButton_Click;
      // 
      // nextButton
      // 
      this.nextButton.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
      this.nextButton.Location = new Point(181, 516);
      this.nextButton.Margin = new Padding(10, 3, 3, 7);
      this.nextButton.Name = StringTable.CSw();
      this.nextButton.Size = new Size(265, 23);
      this.nextButton.TabIndex = 102;
      this.nextButton.Text = StringTable.CSX();
      this.nextButton.UseVisualStyleBackColor = true;
      this.nextButton.Click += this.NextButton_Click;
      // 
      // finishButton
      // 
      this.finishButton.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
      this.finishButton.Location = new Point(459, 516);
      this.finishButton.Margin = new Padding(10, 3, 3, 7);
      this.finishButton.Name = StringTable.CSx();
      this.finishButton.Size = new Size(159, 23);
      this.finishButton.TabIndex = 103;
      this.finishButton.Text = StringTable.CSY();
      this.finishButton.UseVisualStyleBackColor = true;
      this.finishButton.Click += this.FinishButton_Click;
      // 
      // cancelButton
      // 
      this.cancelButton.DialogResult = DialogResult.Cancel;
      this.cancelButton.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
      this.cancelButton.Location = new Point(631, 516);
      this.cancelButton.Margin = new Padding(10, 3, 10, 7);
      this.cancelButton.Name = StringTable.bV();
      this.cancelButton.Size = new Size(75, 23);
      this.cancelButton.TabIndex = 104;
      this.cancelButton.Text = StringTable.CachedString792();
      this.cancelButton.UseVisualStyleBackColor = true;
      // 
      // mainLayout
      // 
      this.mainLayout.AutoSize = true;
      this.mainLayout.ColumnCount = 5;
      this.mainLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
      this.mainLayout.ColumnStyles.Add(new ColumnStyle());
      this.mainLayout.ColumnStyles.Add(new ColumnStyle());
      this.mainLayout.ColumnStyles.Add(new ColumnStyle());
      this.mainLayout.ColumnStyles.Add(new ColumnStyle());
      this.mainLayout.Controls.Add(this.cancelButton, 4, 1);
      this.mainLayout.Controls.Add(this.backButton, 1, 1);
      this.mainLayout.Controls.Add(this.nextButton, 2, 1);
      this.mainLayout.Controls.Add(this.finishButton, 3, 1);
      this.mainLayout.Controls.Add(this.editorPanel, 0, 0);
      this.mainLayout.Dock = DockStyle.Fill;
      this.mainLayout.Location = new Point(0, 0);
      this.mainLayout.Name = StringTable.CSy();
      this.mainLayout.RowCount = 2;
      this.mainLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
      this.mainLayout.RowStyles.Add(new RowStyle());
      this.mainLayout.Size = new Size(716, 546);
      this.mainLayout.TabIndex = 105;
      // 
      // editorPanel
      // 
      this.editorPanel.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
      this.editorPanel.AutoSize = true;
      this.editorPanel.ColumnCount = 1;
      this.mainLayout.SetColumnSpan(this.editorPanel, 5);
      this.editorPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
      this.editorPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
      this.editorPanel.Location = new Point(10, 0);
      this.editorPanel.Margin = new Padding(10, 0, 10, 0);
      this.editorPanel.Name = StringTable.CSZ();
      this.editorPanel.RowCount = 1;
      this.editorPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
      this.editorPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 555F));
      this.editorPanel.Size = new Size(696, 513);
      this.editorPanel.TabIndex = 105;
      // 
      // TransactionEditorForm
      // 
      this.AutoScaleDimensions = new SizeF(96F, 96F);
      this.AutoScaleMode = AutoScaleMode.Dpi;
      this.ClientSize = new Size(716, 546);
      this.Controls.Add(this.mainLayout);
      this.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
      this.FormBorderStyle = FormBorderStyle.FixedSingle;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = StringTable.CSz();
      this.ShowIcon = false;
      this.ShowInTaskbar = false;
      this.StartPosition = FormStartPosition.CenterParent;
      this.Text = StringTable.CsA();
      this.mainLayout.ResumeLayout(false);
      this.mainLayout.PerformLayout();
      this.ResumeLayout(false);
      this.PerformLayout();
    }
  }
}
