Namespace BO

    Partial Public NotInheritable Class CreditorClaimBO

        ''' <summary>
        ''' The part of the claims on interest (3) of a queue with parts (3, 10, 43, 44, 50): the
        ''' registry check (110 ReportBuilder2) checks these claims against the claims they belong to.
        ''' </summary>
        Public Shared Function IsPercentPart(ByVal queue As Long, ByVal part As Long) As Boolean
            Return part = 3 AndAlso (queue = 3 OrElse queue = 10 OrElse queue = 43 OrElse queue = 44 OrElse queue = 50)
        End Function

    End Class

End Namespace
