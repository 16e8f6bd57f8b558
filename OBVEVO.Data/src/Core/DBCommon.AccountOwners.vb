''' <summary>Who owns a bank account the accounting forms list.</summary>
Partial Module DBCommon

    ''' <summary>
    ''' The owner kind of a debtor's account (DeptorAccount rows, object_type): 1, as the debtor is
    ''' the only owner DeptorAccount holds.
    ''' </summary>
    Public Const AccountOwnerObjectType_Deptor As Integer = 1
End Module
