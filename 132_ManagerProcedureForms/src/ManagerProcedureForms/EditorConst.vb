Namespace ManagerProcedureForms

    ''' <summary>
    ''' Datasource names of the judge rows the document editor keeps in its parameter cache (the
    ''' recipient lookup reads the same rows as "judgeaddress" and "judgename").
    ''' </summary>
    Friend NotInheritable Class EditorConst

        Public Const JudgeAddressRecord As String = "judgeaddress"

        Public Const JudgeNameRecord As String = "judgename"

        Private Sub New()
        End Sub
    End Class

End Namespace
