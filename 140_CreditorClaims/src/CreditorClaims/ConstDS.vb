' Defines the two template sections as keys, Russian titles and AMASection objects pairing title,
' key and icon. The keys are the ids that TemplateSectionController.DoCommand switches on, and
' Sections lists procedures before actions.
Imports OBVEVO.UI

Namespace CreditorClaims

Public NotInheritable Class SectionKeys

  Public Const ActionTemplate As String = "ActionTemplate"
  Public Const ProcedureTemplate As String = "ProcedureTemplate"
End Class


Public NotInheritable Class SectionTitles

  Public Const ActionTemplatesTitle As String = "Шаблоны мероприятий"
  Public Const ProcedureTemplatesTitle As String = "Шаблоны процедур"

End Class


Public Class AmaSections
  Public Shared ProcedureSection As New AMASection(SectionTitles.ProcedureTemplatesTitle, SectionKeys.ProcedureTemplate, "p_procedure.png")
  Public Shared ActionSection As New AMASection(SectionTitles.ActionTemplatesTitle, SectionKeys.ActionTemplate, "p_action.png")

  Public Shared Sections() As AMASection = {ProcedureSection, ActionSection}
End Class

End Namespace
