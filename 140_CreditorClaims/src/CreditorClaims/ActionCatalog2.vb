' Builds the filter menu for document templates and turns a filter key into its caption and its
' template data. ProcedureAction puts the fixed filter actions around one action per procedure,
' keyed "Procedure." followed by the procedure id. GetDocumentGroupValues and GetActionTitle read
' that prefix to pick a procedure; any other key is matched against FilterNames. For keys without
' the prefix, the result passes through FilterProcedureTemplate, which drops templates bound to
' root procedures (procedures with no parent). FilterActionSet's shared actions take their
' captions from GetActionTitle when that class is first initialized.
Imports System
Imports OBVEVO.Data
Imports OBVEVO

Namespace CreditorClaims
Public Class ActionCatalog2

    ''' <summary>
    ''' The array is rebuilt and procedures are queried again on every read, so a caller that needs
    ''' a stable list should keep the result. Order: the all-templates filter, an empty action, the
    ''' procedure actions in the order the query returns them, an empty action, the system and user
    ''' filters, an empty action, then the unlinked filter.
    ''' </summary>
    Public Shared ReadOnly Property ProcedureAction() As UIBase.Action()
        Get
            Dim actions As New ArrayList
            actions.Add(FilterActionSet.AllFilterAction)
            actions.Add(ActionCatalog.ActionDefinitions.EmptyAction)

            Dim table As ProcedureDS = BO.ProcedureBO.GetAllExceptOld()
            For Each row As ProcedureDS.ProcedureRow In table.Procedure
                ' Example key: the id's ToString text appended to "Procedure.", which
                ' GetDocumentGroupValues and GetActionTitle split back by cutting off the
                ' 10-character prefix.
                actions.Add(New UIBase.Action("Procedure." + row.procedure_id.ToString(), row.readablename, String.Empty, UIBase.ActionTypes.Checked))
            Next

            actions.Add(ActionCatalog.ActionDefinitions.EmptyAction)
            actions.Add(FilterActionSet.SystemDocumentFilterAction)
            actions.Add(FilterActionSet.UserDocumentFilterAction)
            actions.Add(ActionCatalog.ActionDefinitions.EmptyAction)
            actions.Add(FilterActionSet.UnlinkedDocumentFilterAction)
            ' ToArray with the element type returns a typed Action array instead of an Object
            ' array.
            Return actions.ToArray(GetType(UIBase.Action))
        End Get
    End Property

    ''' <summary>
    ''' A procedure-prefixed key returns straight from the procedure query and skips
    ''' FilterProcedureTemplate. Every other key, unknown ones included, goes through the Select and
    ''' then the root-procedure filter.
    ''' </summary>
    Public Shared Function GetDocumentGroupValues(filterKey As String, Optional archive As Boolean = False, Optional searchText As String = Nothing) As DocumentGroupValuesDS
        ' IndexOf returning 0 means the key starts with the prefix.
        If filterKey.IndexOf("Procedure.") = 0 Then
            Return BO.DocumentGroupValuesBO.GetTemplatesByProcedureID(OBVEVO.Common.Util.ParseGuid(filterKey.Substring("Procedure.".Length)), True, archive, True, searchText)
        End If
        Dim table As DocumentGroupValuesDS = Nothing
        Select Case filterKey
            Case FilterNames.SystemDocumentFilterKey
                table = BO.DocumentGroupValuesBO.GetTemplatesByCustomDoc(False, archive, searchText)
            Case FilterNames.UserDocumentFilterKey
                table = BO.DocumentGroupValuesBO.GetTemplatesByCustomDoc(True, archive, searchText)
            Case FilterNames.UnlinkedDocumentFilterKey
                table = BO.DocumentGroupValuesBO.GetUnlinkedTemplates(archive, searchText)
            Case Else
                ' In the fallback, the GetTemplates overload is chosen by whether search text was
                ' given; Nothing means no text filter.
                If searchText Is Nothing Then
                    table = BO.DocumentGroupValuesBO.GetTemplates(archive)
                Else
                    table = BO.DocumentGroupValuesBO.GetTemplates(searchText, archive)
                End If
        End Select
        ' Changes the table in place before it is returned.
        FilterProcedureTemplate(table)
        Return table
    End Function

    ''' <summary>
    ''' Walks from the last row to the first, so removing a row never shifts rows that are still to
    ''' be visited. Rows whose procedure_id is null are always kept.
    ''' </summary>
    Private Shared Sub FilterProcedureTemplate(table As DocumentGroupValuesDS)
        Dim procedureIds As List(Of Guid) = GetRootProcedureIds()
        For i As Integer = table.DocumentGroupValues.Count - 1 To 0 Step -1
            Dim row As DocumentGroupValuesDS.DocumentGroupValuesRow = table.DocumentGroupValues(i)
            If Not row.Isprocedure_idNull AndAlso procedureIds.Contains(row.procedure_id) Then
                table.DocumentGroupValues.RemoveDocumentGroupValuesRow(row)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads every procedure and returns the ids of those whose parent_id is null. If the list is
    ''' empty, FilterProcedureTemplate removes nothing.
    ''' </summary>
    Private Shared Function GetRootProcedureIds() As List(Of Guid)
        Dim table As ProcedureDS = BO.ProcedureBO.GetAll()
        Dim result As New List(Of Guid)
        For Each row As ProcedureDS.ProcedureRow In table.Procedure
            If row.Isparent_idNull Then
                result.Add(row.procedure_id)
            End If
        Next row
        Return result
    End Function

    ''' <summary>
    ''' A procedure key loads that procedure by id and returns the readable name of its first row,
    ''' so the id must match an existing procedure. Only this branch touches data; the fixed keys
    ''' map to constant captions, and an unknown key gives String.Empty.
    ''' </summary>
    Public Shared Function GetActionTitle(filterKey As String) As String
        If filterKey.IndexOf("Procedure.") = 0 Then
            Dim procedure = OBVEVO.Data.BO.ProcedureBO.GetById(OBVEVO.Common.Util.ParseGuid(filterKey.Substring("Procedure.".Length)), Nothing)
            Return procedure.Procedure(0).readablename
        End If
        Select Case filterKey
            Case FilterNames.FiltersKey
                Return "Фильтры"
            Case FilterNames.SystemDocumentFilterKey
                Return "Системные шаблоны"
            Case FilterNames.UserDocumentFilterKey
                Return "Пользовательские шаблоны"
            Case FilterNames.UnlinkedDocumentFilterKey
                Return "Шаблоны без привязки"
            Case FilterNames.AssemblyFilterKey
                Return "Документы собрания кредиторов"
            Case FilterNames.AssemblyBuilderFilterKey
                Return "Документы собрания участников строительства"
            Case FilterNames.AllFilterKey
                Return "Все шаблоны"
        End Select
        Return String.Empty
    End Function

    ''' <summary>
    ''' Keys shared by the actions, GetDocumentGroupValues and GetActionTitle. ProcedurePrefix holds
    ''' the same text as the literal those methods use.
    ''' </summary>
    Public Class FilterNames
        Public Const FiltersKey = "Filters"
        Public Const AllFilterKey = "AllFilter"
        Public Const SystemDocumentFilterKey = "SystemDocumentFilter"
        Public Const UserDocumentFilterKey = "UserDocumentFilter"
        Public Const UnlinkedDocumentFilterKey = "UnlinkedDocumentFilter"
        Public Const AssemblyFilterKey = "AssemblyFilter"
        Public Const AssemblyBuilderFilterKey = "AssemblyBuilderFilter"
        Public Const ProcedurePrefix = "Procedure."
    End Class

    ''' <summary>
    ''' The shared fields are built when the type is initialized, and each takes its caption from
    ''' GetActionTitle, which makes no data call for these fixed keys.
    ''' </summary>
    Public Class FilterActionSet
        Public Shared AllFilterAction As UIBase.Action = New UIBase.Action(FilterNames.AllFilterKey, GetActionTitle(FilterNames.AllFilterKey), "", UIBase.ActionTypes.Checked)
        Public Shared SystemDocumentFilterAction As UIBase.Action = New UIBase.Action(FilterNames.SystemDocumentFilterKey, GetActionTitle(FilterNames.SystemDocumentFilterKey), "", UIBase.ActionTypes.Checked)
        Public Shared UserDocumentFilterAction As UIBase.Action = New UIBase.Action(FilterNames.UserDocumentFilterKey, GetActionTitle(FilterNames.UserDocumentFilterKey), "", UIBase.ActionTypes.Checked)
        Public Shared UnlinkedDocumentFilterAction As UIBase.Action = New UIBase.Action(FilterNames.UnlinkedDocumentFilterKey, GetActionTitle(FilterNames.UnlinkedDocumentFilterKey), "", UIBase.ActionTypes.Checked)
        Public Shared AssemblyFilterAction As UIBase.Action = New UIBase.Action(FilterNames.AssemblyFilterKey, GetActionTitle(FilterNames.AssemblyFilterKey), "", UIBase.ActionTypes.Checked)
        Public Shared AssemblyBuilderFilterAction As UIBase.Action = New UIBase.Action(FilterNames.AssemblyBuilderFilterKey, GetActionTitle(FilterNames.AssemblyBuilderFilterKey), "", UIBase.ActionTypes.Checked)

        ''' <summary>
        ''' This is an instance field, so each new FilterActionSet reads ProcedureAction and queries
        ''' procedures again; its child actions are a snapshot taken at construction.
        ''' </summary>
        Public FiltersRoot As UIBase.Action = New UIBase.Action(FilterNames.FiltersKey, "Фильтры",
                                                                "filter.gif", UIBase.ActionTypes.Menu,
                                                                ActionCatalog2.ProcedureAction)
    End Class

End Class

End Namespace
