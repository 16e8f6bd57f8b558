Imports OBVEVO.Common.CS.DataMap

Namespace CreditorClaims
''' <summary>
''' Дата процедуры, от которой считается срок мероприятия (ActionList.from_date хранит код).
''' Коды те, что читает ActionTemplateForm2 и AppointmentBO.
''' </summary>
Public Enum DeadlineDates
    <CodeAndDescription("assembly_date", "")> assembly_date
    <CodeAndDescription("procedure_start", "")> procedure_start
    <CodeAndDescription("procedure_finish", "")> procedure_finish
    <CodeAndDescription("publication_date", "")> publication_date
    <CodeAndDescription("assigned_manager_date", "")> assigned_manager_date
    <CodeAndDescription("next_session_date", "")> next_session_date
End Enum
End Namespace
