' Defines the titles, keys and icons of the two template sections. Sections lists them in order,
' and each key is a command code handled by SectionController.
Namespace ManagerProcedureForms

    Public NotInheritable Class SectionTitles
        Public Const ProcedureTitle As String = "Шаблоны процедур"
        Public Const ActionTitle As String = "Шаблоны мероприятий"
    End Class

    Public Class AmaSections
        Public Shared ProcedureSection As New OBVEVO.UI.AMASection(SectionTitles.ProcedureTitle, SectionKeys.ProcedureSectionKey, "p_procedure.png")
        Public Shared ActionSection As New OBVEVO.UI.AMASection(SectionTitles.ActionTitle, SectionKeys.ActionSectionKey, "p_action.png")

        Public Shared Sections As OBVEVO.UI.AMASection() = {ProcedureSection, ActionSection}
    End Class

End Namespace
