' Holds the fixed command-name strings for account transactions, printing, filters, budgets and
' import, as compile-time constants that dispatch code compares against.
Namespace CreditorClaims
    ''' <summary>
    ''' Commands are matched by these plain strings. Each value must stay distinct and must equal
    ''' the name checked wherever the command is dispatched.
    ''' </summary>
    Public NotInheritable Class AccountingCommands
        ''' <summary>
        ''' These values are Const, so other assemblies that reference them embed the literal when
        ''' they compile; changing a value means rebuilding those callers as well.
        ''' </summary>
        Public Const CommandNewIncome As String = "NewAccountTransactionIncome"
        Public Const CommandNewBankFeeOutcome As String = "NewAccountTransactionBankFeeOutcome"
        Public Const CommandNewOutcome As String = "NewAccountTransactionOutcome"
        Public Const CommandNewTransfer As String = "NewAccountTransactionTransfer"
        ''' <summary>
        ''' Seven other names here share the NewAccountTransaction stem, so matching has to compare
        ''' whole strings rather than a leading part.
        ''' </summary>
        Public Const CommandNewMenu As String = "NewAccountTransactionMenu"
        Public Const CommandProps As String = "AccountTransactionProps"
        Public Const CommandCopy As String = "AccountTransactionCopy"
        Public Const CommandConfirm As String = "ConfirmAccountTransaction"
        Public Const CommandDelete As String = "DeleteAccountTransaction"
        Public Const CommandAccountList As String = "AccountList"
        Public Const CommandViewMode As String = "AccountingViewMode"
        Public Const CommandFilters As String = "Filters"
        Public Const CommandOtherMenu As String = "OtherMenu"
        ''' <summary>
        ''' This value is also the start of CommandPrintDocumentsNonRI, so a StartsWith check for it
        ''' would match both commands.
        ''' </summary>
        Public Const CommandPrintDocuments As String = "PrintDocuments"
        ''' <summary>
        ''' This value ends with a dot and is meant to be used as a prefix, so it must not collide
        ''' with any complete command name.
        ''' </summary>
        Public Const CommandAccountPrefix As String = "Account."
        ''' <summary>
        ''' Neither this name nor AccountList is caught by the Account. prefix, because the
        ''' character after Account is a letter: AccountAll has A at index 7, where the prefix needs
        ''' a dot.
        ''' </summary>
        Public Const CommandAccountAll As String = "AccountAll"
        Public Const CommandPrintExpenseInventory As String = "PrintExpenseInventory"
        Public Const CommandNewPostOutcome As String = "NewAccountTransactionPostOutcome"
        Public Const CommandNewEfrsbOutcome As String = "NewAccountTransactionEfrsbOutcome"
        Public Const CommandNewNewspaperOutcome As String = "NewAccountTransactionNewspaperOutcome"
        Public Const CommandNewLivingWageOutcome As String = "NewAccountTransactionLivingWageOutcome"
        Public Const CommandMassRepaymentClaims As String = "MassRepaymentClaims"
        Public Const CommandBudget As String = "Budget"
        Public Const CommandPrintBudget As String = "PrintBudget"
        Public Const CommandPrintAdvanceReport As String = "PrintAdvanceReport"
        Public Const CommandPrintUnlockMessage As String = "PrintUnlockMessage"
        ''' <summary>
        ''' This name is a leading part of CommandPrintMinimumWageTransferNotice, so only an exact
        ''' comparison tells the two commands apart.
        ''' </summary>
        Public Const CommandPrintMinimumWageNotice As String = "PrintNotificationAboutMinimumWage"
        Public Const CommandPrintDocumentsNonRI As String = "PrintDocumentsNonRI"
        Public Const CommandPrintMinimumWageTransferNotice As String = "PrintNotificationAboutMinimumWageTransfer"
        Public Const CommandPrintSalaryTransferMessage As String = "PrintMessageAboutSalaryTransfer"
        Public Const CommandPrintPensionTransferMessage As String = "PrintMessageAboutPensionTransfer"
        Public Const CommandPrintFundsIssuanceConsent As String = "PrintConsentIssuanceFundsDebtorFromMainAccount"
        Public Const CommandImport As String = "Import"

    End Class

End Namespace
