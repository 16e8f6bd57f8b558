' Defines the string identifiers of the accounting commands as constants, each value equal to its
' constant name except AccountPrefix. Being Const, the values are compiled into the code that
' references them, so changing one means rebuilding those callers. Every value must stay distinct,
' since a string comparison such as a Select Case over command ids cannot tell two commands with
' the same text apart.
Imports OBVEVO.Data

Namespace ManagerProcedureForms
Public NotInheritable Class AccountingCommands


#Region "Actions for work with account transactions"

    ' Регистрация новой входящей операции
    Public Const NewAccountTransactionIncome As String = "NewAccountTransactionIncome"

    Public Const NewAccountTransactionBankFeeOutcome As String = "NewAccountTransactionBankFeeOutcome"

    ' Регистрация новой исходящей операции
    Public Const NewAccountTransactionOutcome As String = "NewAccountTransactionOutcome"

    ' Регистрация новой операции перевода
    Public Const NewAccountTransactionTransfer As String = "NewAccountTransactionTransfer"

    ' Меню регистрации новых операций
    Public Const NewAccountTransactionMenu As String = "NewAccountTransactionMenu"

    ' Свойства аналитики
    Public Const AccountTransactionProps As String = "AccountTransactionProps"

    ' Копирование аналитики
    Public Const AccountTransactionCopy As String = "AccountTransactionCopy"

    ' Подтверждение аналитики
    Public Const ConfirmAccountTransaction As String = "ConfirmAccountTransaction"

    ' Удаление аналитики
    Public Const DeleteAccountTransaction As String = "DeleteAccountTransaction"

    ' Обзор открытых счетов
    Public Const AccountList As String = "AccountList"

    ' Ведение счетов БУ
    Public Const AccountingViewMode As String = "AccountingViewMode"

    Public Const Filters As String = "Filters"

    ' Меню Другие операции
    Public Const OtherMenu As String = "OtherMenu"

    ' Печать документов
    Public Const PrintDocuments As String = "PrintDocuments"

    ''' <summary>
    ''' Unlike the other constants this is a prefix ending in a dot rather than a whole command
    ''' name, so it only makes sense joined to a further part.
    ''' </summary>
    Public Const AccountPrefix As String = "Account."

    Public Const AccountAll As String = "AccountAll"

    Public Const PrintExpenseInventory As String = "PrintExpenseInventory"

    ''' <summary>
    ''' These values, like the rest, repeat their constant names exactly, so a command's text and
    ''' its constant name stay the same string.
    ''' </summary>
    Public Const NewAccountTransactionPostOutcome As String = "NewAccountTransactionPostOutcome"
    Public Const NewAccountTransactionEfrsbOutcome As String = "NewAccountTransactionEfrsbOutcome"
    Public Const NewAccountTransactionNewspaperOutcome As String = "NewAccountTransactionNewspaperOutcome"
    Public Const NewAccountTransactionLivingWageOutcome As String = "NewAccountTransactionLivingWageOutcome"
    Public Const MassRepaymentClaims As String = "MassRepaymentClaims"
    Public Const Budget As String = "Budget"
    Public Const PrintBudget As String = "PrintBudget"

    ' Печать авансового отчета
    Public Const PrintAdvanceReport As String = "PrintAdvanceReport"

    Public Const PrintUnlockMessage As String = "PrintUnlockMessage"

    Public Const PrintNotificationAboutMinimumWage As String = "PrintNotificationAboutMinimumWage"
    Public Const PrintDocumentsNonRI As String = "PrintDocumentsNonRI"
    Public Const PrintNotificationAboutMinimumWageTransfer As String = "PrintNotificationAboutMinimumWageTransfer"
    Public Const PrintMessageAboutSalaryTransfer As String = "PrintMessageAboutSalaryTransfer"
    Public Const PrintMessageAboutPensionTransfer As String = "PrintMessageAboutPensionTransfer"

    Public Const PrintConsentIssuanceFundsDebtorFromMainAccount As String = "PrintConsentIssuanceFundsDebtorFromMainAccount"



#End Region

#Region "Общие команды"
    ''' <summary>
    ''' Kept in a separate region from the transaction commands; its short generic value must still
    ''' not coincide with any other command string it is compared against.
    ''' </summary>
    Public Const Import As String = "Import"
#End Region

End Class
End Namespace
