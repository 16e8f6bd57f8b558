' Section keys, used both as section identifiers and as command codes.
Namespace ManagerProcedureForms

    Public NotInheritable Class SectionKeys
        Public Const ProcedureSectionKey As String = "ProcedureTemplate"
        Public Const ActionSectionKey As String = "ActionTemplate"
    End Class

End Namespace
