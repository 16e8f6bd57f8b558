using App.Views2;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Accounting
{
  /// <summary>
  /// Корзина
  /// </summary>
  internal class Transaction2
  {
    /// <summary>
    /// Признак пустой строки
    /// </summary>
    private bool isPaid;

    /// <summary>
    /// Идентификатор строки исх. документа в БД
    /// </summary>
    private string reference;

    /// <summary>
    /// GUID строки исх. документа
    /// </summary>
    private string payee;

    //------------------------------------------------------

    /// <summary>
    /// Количество АТЕ
    /// </summary>
    private decimal amount;

    //------------------------------------------------------

    /// <summary>
    /// Дата "от" документа
    /// </summary>
    private DateTime dueDate;

    /// <summary>
    /// Дата "по" документа
    /// </summary>
    private DateTime postedDate;

    /// <summary>
    /// Номер исх. документа
    /// </summary>
    private string category; // @DocFromNumber

    /// <summary>
    /// Имя файла исх. документа
    /// </summary>
    private string subcategory; // @DocFromFileName

    /// <summary>
    /// Имя исх. документа
    /// </summary>
    private string memo; // @DocFromName

    /// <summary>
    /// Тип исх. документа
    /// </summary>
    private StatusCode state; // @DocFromKind

    /// <summary>
    /// Значение отбора АТЕ из исх. документа
    /// </summary>
    private Region kind; // @OutReferAttitude

    /// <summary>
    /// Номер результ. документа
    /// </summary>
    private string tag; // @DocToNumber

    /// <summary>
    /// Имя файла результ. документа
    /// </summary>
    private string label; // @DocToFileName

    /// <summary>
    /// GUID исходного документа
    /// </summary>
    private System.Guid categoryId; // @DocFromGUID, 

    /// <summary>
    /// GUID строки исходного документа
    /// </summary>
    private System.Guid budgetId; // @DocFromRowGUID

    /// <summary>
    /// GUID результирующего документа
    /// </summary>
    private System.Guid id; // @DocToGUID

    /// <summary>
    /// Статус результирующего документа
    /// </summary>
    private string owner; // @DocToStatus

    /// <summary>
    /// Идентификатор результ. документа в БД
    /// </summary>
    private int position; // @DocToId

    /// <summary>
    /// Признак невыбрано
    /// </summary>
    private bool isRecurring; // @NotSelect

    /// <summary>
    /// Признак отсутствует
    /// </summary>
    private bool isCleared; // @NotExists

    /// <summary>
    /// Имя файла(ов) базы дел
    /// </summary>
    private string currency; // @DBFileNames
    
    private string source; // @DocFromOperation

    /// <summary>
    /// Код классификатора исх. документа
    /// </summary>
    private string destination; // @DocFromSrvCode

    /// <summary>
    /// Суммарное количество на АТЕ
    /// значения которого должны распределяться
    /// </summary>
    private decimal? plannedAmount; // @SummAmount

    /// <summary>
    /// Хэш строки выдачи
    /// </summary>
    private string summary; // @HashCode.

    /// <summary>
    /// Despite its name, this flag decides the editor for the row: when true ShowCurrentRow shows a
    /// RecordLinkControl, otherwise a ClaimEditor, and SaveCurrentRow keeps BudgetId only when it
    /// is true or Kind is West.
    /// </summary>
    public bool IsPaid
    {
      get { return this.isPaid; }
      set { this.isPaid = value; }
    }

    public string Reference
    {
      get { return this.reference; }
      set { this.reference = value; }
    }

    public string Payee
    {
      get { return this.payee; }
      set { this.payee = value; }
    }

    /// <summary>
    /// Amount is the quantity added to or taken from the debits and credits totals when a row's
    /// budget or category link changes, so editing it on a linked row without going through
    /// SaveCurrentRow leaves the totals out of step.
    /// </summary>
    public decimal Amount
    {
      get { return this.amount; }
      set { this.amount = value; }
    }

    public DateTime DueDate
    {
      get { return this.dueDate; }
      set { this.dueDate = value; }
    }

    public DateTime PostedDate
    {
      get { return this.postedDate; }
      set { this.postedDate = value; }
    }

    public string Category
    {
      get { return this.category; }
      set { this.category = value; }
    }

    public string Subcategory
    {
      get { return this.subcategory; }
      set { this.subcategory = value; }
    }

    public string Memo
    {
      get { return this.memo; }
      set { this.memo = value; }
    }

    public StatusCode State
    {
      get { return this.state; }
      set { this.state = value; }
    }

    public Region Kind
    {
      get { return this.kind; }
      set { this.kind = value; }
    }

    public string Tag
    {
      get { return this.tag; }
      set { this.tag = value; }
    }

    public string Label
    {
      get { return this.label; }
      set { this.label = value; }
    }

    /// <summary>
    /// CategoryId keys the credits dictionary when Kind is Central; Guid.Empty means no category
    /// and counts toward no total.
    /// </summary>
    public System.Guid CategoryId
    {
      get { return this.categoryId; }
      set { this.categoryId = value; }
    }

    /// <summary>
    /// BudgetId keys the debits dictionary when Kind is West; Guid.Empty means no budget and counts
    /// toward no total.
    /// </summary>
    public System.Guid BudgetId
    {
      get { return this.budgetId; }
      set { this.budgetId = value; }
    }

    /// <summary>
    /// Guid.Empty here marks a row with no result document yet; such rows are the ones
    /// ApplyDocumentToEmptyRows fills in.
    /// </summary>
    public System.Guid Id
    {
      get { return this.id; }
      set { this.id = value; }
    }

    public string Owner
    {
      get { return this.owner; }
      set { this.owner = value; }
    }

    public int Position
    {
      get { return this.position; }
      set { this.position = value; }
    }

    public bool IsRecurring
    {
      get { return this.isRecurring; }
      set { this.isRecurring = value; }
    }

    public bool IsCleared
    {
      get { return this.isCleared; }
      set { this.isCleared = value; }
    }

    public string Currency
    {
      get { return this.currency; }
      set { this.currency = value; }
    }

    public string Source
    {
      get { return this.source; }
      set { this.source = value; }
    }

    public string Destination
    {
      get { return this.destination; }
      set { this.destination = value; }
    }

    /// <summary>
    /// Null whenever the row is linked to neither a West budget nor a Central category; otherwise
    /// it holds that document's total, refreshed on each save.
    /// </summary>
    public decimal? PlannedAmount
    {
      get { return this.plannedAmount; }
      set { this.plannedAmount = value; }
    }

    public string Summary
    {
      get { return this.summary; }
      set { this.summary = value; }
    }

    /// <summary>
    /// Copies every field from source onto target, so target keeps its identity in the list while
    /// taking source's state. A field added to this class must be added here too, or edits to it
    /// are lost when a row is saved.
    /// </summary>
    public static void CopyValues(Transaction2 source, Transaction2 target)
    {
      target.IsPaid = source.IsPaid;
      target.Reference = source.Reference;
      target.Payee = source.Payee;
      target.Amount = source.Amount;
      target.DueDate = source.DueDate;
      target.Category = source.Category;
      target.Subcategory = source.Subcategory;
      target.Memo = source.Memo;
      target.State = source.State;
      target.Kind = source.Kind;
      target.Tag = source.Tag;
      target.Label = source.Label;
      target.CategoryId = source.CategoryId;
      target.BudgetId = source.BudgetId;
      target.Id = source.Id;
      target.Owner = source.Owner;
      target.Position = source.Position;
      target.IsRecurring = source.IsRecurring;
      target.IsCleared = source.IsCleared;
      target.Currency = source.Currency;
      target.Source = source.Source;
      target.Destination = source.Destination;
      
      // Set after the rest; no field here depends on another, so the order of assignments does not
      // matter.
      target.PostedDate = source.PostedDate;
      target.PlannedAmount = source.PlannedAmount;
      target.Summary = source.Summary;
    }
  }
}
