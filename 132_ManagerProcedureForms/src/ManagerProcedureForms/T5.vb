Namespace ManagerProcedureForms

    ''' <summary>
    ''' Parameter names the document editor looks for among a template's parameters. The transfer
    ''' parameter is the one 140's copy of the editor finds by the dataname "DeadLine" for the same
    ''' statistic (488).
    ''' </summary>
    Friend NotInheritable Class T5

        Public Const TransferDebtor_Param As String = "DeadLine"

        Private Sub New()
        End Sub
    End Class

End Namespace
