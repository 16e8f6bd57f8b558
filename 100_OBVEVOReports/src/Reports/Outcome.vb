Namespace Global.Reports

''' <summary>
''' An accounting transaction of the procedure as the registry reports weigh the repayments with it:
''' a repayment whose outcome (or, for a transfer, whose income) is not confirmed does not count.
''' </summary>
Public Class Outcome
    Public Property Id As Guid
    Public Property TransactionType As Integer
    Public Property Amount As Decimal
    Public Property IsConfirmedOutcome As Boolean
    Public Property IsConfirmedIncome As Boolean
End Class

End Namespace
