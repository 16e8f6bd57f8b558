Namespace ManagerProcedureForms

    ''' <summary>
    ''' Parameter names the document editor looks for among a template's parameters.
    ''' </summary>
    Friend NotInheritable Class TemplateParamNames

        Public Const TransferDebtor_Param As String = "DeadLine"

        Private Sub New()
        End Sub
    End Class

End Namespace
