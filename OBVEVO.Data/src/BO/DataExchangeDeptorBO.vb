Namespace BO

    ''' <summary>The debtors as the data exchange reads them.</summary>
    Public NotInheritable Class DataExchangeDeptorBO

        Private Sub New()
        End Sub

        Public Shared Function GetById(ByVal deptorId As Guid) As DeptorDS
            Return DeptorBO.GetById(deptorId)
        End Function

    End Class

End Namespace
