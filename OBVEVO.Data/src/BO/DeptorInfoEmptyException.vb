Namespace BO

    ''' <summary>
    ''' The debtor's data that a registration key needs is empty (ApplyKeyWizard reports it as a wrong key).
    ''' </summary>
    Public Class DeptorInfoEmptyException
        Inherits Exception
    End Class
End Namespace
