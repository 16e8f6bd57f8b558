using System;

namespace GARTARO.Data.CS.ImportBankStatement.Model
{
    /// <summary>
    /// The purpose of a debtor's bank account as DeptorAccount.account_type stores it (the numbers of
    /// DBCommon.AccountTypeEnum: Main, Pledge, Earnest; Undefined is "no purpose").
    /// </summary>
    public enum AccountTypeEnum
    {
        WithoutAppointment = 0,
        Primary = 1,
        Mortgage = 3,
        Makings = 2
    }

    /// <summary>
    /// What the import found for a statement operation: how it joins the procedure's accounting, or why it cannot.
    /// </summary>
    public enum JoinIssueKind
    {
        None,
        DuplicateIncome,
        DuplicateOutcome,
        IncomeContactNotFound,
        IncomeWithoutCategory,
        OutcomeContactNotFound,
        OutcomeWithoutType,
        OneOutcomeJoin,
        ManyOutcomesJoin,
        OneCurClaimJoin,
        ManyCurClaimsJoin
    }

    /// <summary>
    /// What the user chose to do with a statement operation.
    /// </summary>
    public enum OperationActions
    {
        None,
        NotSelected,
        Confirmed,
        AddNewOperation,
        CreateCurClaimPayment,
        IgnoreOperation
    }

    /// <summary>
    /// An operation's editor in the confirmation form: whether what it shows can be saved.
    /// </summary>
    internal interface IValidatableCell
    {
        bool IsValid { get; }

        event EventHandler<EventArgs> ValidationChanged;

        /// <summary>Puts what the editor shows (the chosen action, contact, category ...) into the operation.</summary>
        void ValidateColumn(App.Contacts.BankStatementRow operation);
    }
}
