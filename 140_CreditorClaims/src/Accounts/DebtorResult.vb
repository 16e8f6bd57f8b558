Namespace Accounts
''' <summary>
''' A page's answer after the debtor's data were saved: the result flag and the debtor's data read
''' again. Written from its callers (the packet-request forms' debtor save calls).
''' </summary>
Public Class DebtorResult(Of TResult, TDebtor)
    Inherits App.Interop.ResultHolder(Of TResult)

    Public Property debtorInfo As TDebtor

    Public Sub New(ByVal value As TResult, ByVal debtor As TDebtor)
        MyBase.New(value)
        debtorInfo = debtor
    End Sub

End Class
End Namespace
