' Builds the template filter menu and turns a filter key into template data and a title. A key is
' either a fixed name from FilterKeys or the procedure prefix followed by a procedure GUID;
' ProcedureAction creates keys of the second form, and GetDocumentGroupValues and GetDocumentTitle
' split them back at the prefix length. The shared filter actions take their titles from
' GetDocumentTitle when FilterActions is first used.
Imports OBVEVO
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace ManagerProcedureForms
Public Class ProcedureActions

    ''' <summary>
    ''' Each read queries the procedures again and builds a new array in fixed order: the All
    ''' filter, an empty entry, one checked action per procedure, an empty entry, the System and
    ''' User filters, another empty entry, then Unlinked; the assembly filters are not added.
    ''' </summary>
    Public Shared ReadOnly Property ProcedureAction() As UIBase.Action()
        Get
            Dim actions As New ArrayList

            actions.Add(FilterActions.AllFilterAction)

            actions.Add(TemplateMenu.TemplateActions.EmptyAction)

            For Each procedureRow In BO.ProcedureBO.GetAllExceptOld.Procedure
                ' The key written here, Procedure. followed by the GUID text, is what the prefix
                ' check in GetDocumentGroupValues recognises.
                actions.Add(New UIBase.Action("Procedure." & procedureRow.procedure_id.ToString(), procedureRow.readablename, String.Empty, UIBase.ActionTypes.Checked))
            Next

            actions.Add(TemplateMenu.TemplateActions.EmptyAction)

            actions.Add(FilterActions.SystemFilterAction)
            actions.Add(FilterActions.UserFilterAction)
            actions.Add(TemplateMenu.TemplateActions.EmptyAction)
            actions.Add(FilterActions.UnlinkedFilterAction)

            ' ArrayList.ToArray with a type returns an Array, so DirectCast is needed to get the
            ' typed Action array.
            Return DirectCast(actions.ToArray(GetType(UIBase.Action)), UIBase.Action())
        End Get
    End Property
    
    Public Class FilterKeys

        Public Const FiltersName As String = "Filters"
        Public Const AllFilterName As String = "AllFilter"
        Public Const SystemFilterName As String = "SystemDocumentFilter"
        Public Const UserFilterName As String = "UserDocumentFilter"
        Public Const UnlinkedFilterName As String = "UnlinkedDocumentFilter"
        Public Const AssemblyFilterName As String = "AssemblyFilter"
        Public Const AssemblyBuilderFilterName As String = "AssemblyBuilderFilter"
        Public Const ProcedurePrefix As String = "Procedure."

    End Class

    Public Class FilterActions

        ''' <summary>
        ''' For fixed keys GetDocumentTitle only picks text, so these shared fields are built
        ''' without any data query.
        ''' </summary>
        Public Shared AllFilterAction As New UIBase.Action(FilterKeys.AllFilterName, GetDocumentTitle(FilterKeys.AllFilterName), "", UIBase.ActionTypes.Checked)
        Public Shared SystemFilterAction As New UIBase.Action(FilterKeys.SystemFilterName, GetDocumentTitle(FilterKeys.SystemFilterName), "", UIBase.ActionTypes.Checked)
        Public Shared UserFilterAction As New UIBase.Action(FilterKeys.UserFilterName, GetDocumentTitle(FilterKeys.UserFilterName), "", UIBase.ActionTypes.Checked)
        Public Shared UnlinkedFilterAction As New UIBase.Action(FilterKeys.UnlinkedFilterName, GetDocumentTitle(FilterKeys.UnlinkedFilterName), "", UIBase.ActionTypes.Checked)
        Public Shared AssemblyFilterAction As New UIBase.Action(FilterKeys.AssemblyFilterName, GetDocumentTitle(FilterKeys.AssemblyFilterName), "", UIBase.ActionTypes.Checked)
        Public Shared AssemblyBuilderFilterAction As New UIBase.Action(FilterKeys.AssemblyBuilderFilterName, GetDocumentTitle(FilterKeys.AssemblyBuilderFilterName), "", UIBase.ActionTypes.Checked)
        ''' <summary>
        ''' Unlike the fields above, this one is per instance, so every new FilterActions reads
        ''' ProcedureAction and queries the procedures again.
        ''' </summary>
        Public FiltersAction As New UIBase.Action(FilterKeys.FiltersName, "Фильтры", "filter.gif", UIBase.ActionTypes.Menu, ProcedureAction)

    End Class

    Public Shared Function GetDocumentGroupValues(ByVal filterKey As String, Optional assemblyDocuments As Boolean = False, Optional assport As String = Nothing) As DocumentGroupValuesDS

        ' The prefix must stand at index 0; the GUID text starts at offset 10, the length of
        ' Procedure., and this branch returns before the parent-procedure rows are removed.
        If filterKey.IndexOf(FilterKeys.ProcedurePrefix) = 0 Then
            Return BO.DocumentGroupValuesBO.GetTemplatesByProcedureID(Util.ParseGuid(filterKey.Substring(FilterKeys.ProcedurePrefix.Length)), True, assemblyDocuments, True, assport)
        End If

        Dim ds As DocumentGroupValuesDS = Nothing
        Select Case filterKey
            Case FilterKeys.SystemFilterName
                ds = BO.DocumentGroupValuesBO.GetTemplatesByCustomDoc(False, assemblyDocuments, assport)
            Case FilterKeys.UserFilterName
                ds = BO.DocumentGroupValuesBO.GetTemplatesByCustomDoc(True, assemblyDocuments, assport)
            Case FilterKeys.UnlinkedFilterName
                ds = BO.DocumentGroupValuesBO.GetUnlinkedTemplates(assemblyDocuments, assport)
            ' AllFilterName, the assembly keys and unknown keys all land here, and the overload is
            ' chosen by whether assport was given.
            Case Else
                If assport Is Nothing Then
                    ds = BO.DocumentGroupValuesBO.GetTemplates(assemblyDocuments)
                Else
                    ds = BO.DocumentGroupValuesBO.GetTemplates(assport, assemblyDocuments)
                End If
        End Select

        RemoveSonProcedureFromMainFilters(ds)

        Return ds
    End Function

    Private Shared Sub RemoveSonProcedureFromMainFilters(ByVal dvg As DocumentGroupValuesDS)
        Dim parentProcedures As List(Of Guid) = ParentProcedureIDs()
        ' Walking backwards keeps the indices of rows not yet visited unchanged when a row is
        ' removed; rows with a null procedure_id are always kept.
        For i = dvg.DocumentGroupValues.Count - 1 To 0 Step -1
            Dim row As DocumentGroupValuesDS.DocumentGroupValuesRow = dvg.DocumentGroupValues(i)
            If Not row.Isprocedure_idNull AndAlso parentProcedures.Contains(row.procedure_id) Then
                dvg.DocumentGroupValues.RemoveDocumentGroupValuesRow(row)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the IDs of procedures whose parent_id is null, read from GetAll rather than
    ''' GetAllExceptOld; the list is rebuilt on each call and searched linearly by Contains.
    ''' </summary>
    Private Shared Function ParentProcedureIDs() As List(Of Guid)
        Dim procedureDS As ProcedureDS = BO.ProcedureBO.GetAll
        Dim retVal As New List(Of Guid)
        For Each row As ProcedureDS.ProcedureRow In procedureDS.Procedure
            If row.Isparent_idNull Then
                retVal.Add(row.procedure_id)
            End If
        Next
        Return retVal
    End Function

    Public Shared Function GetDocumentTitle(ByVal filterKey As String) As String
        Dim retVal As String
        ' Same prefix rule as GetDocumentGroupValues; the title is the readablename of the first
        ' row returned for that GUID.
        If filterKey.IndexOf(FilterKeys.ProcedurePrefix) = 0 Then
            Return BO.ProcedureBO.GetById(Util.ParseGuid(filterKey.Substring(FilterKeys.ProcedurePrefix.Length)), Nothing, Nothing).Procedure(0).readablename
        End If

        Select Case filterKey
            Case FilterKeys.FiltersName : retVal = "Фильтры"
            Case FilterKeys.SystemFilterName : retVal = "Системные шаблоны"
            Case FilterKeys.UserFilterName : retVal = "Пользовательские шаблоны"
            Case FilterKeys.UnlinkedFilterName : retVal = "Шаблоны без привязки"
            Case FilterKeys.AssemblyFilterName : retVal = "Документы собрания кредиторов"
            Case FilterKeys.AssemblyBuilderFilterName : retVal = "Документы собрания участников строительства"
            Case FilterKeys.AllFilterName : retVal = "Все шаблоны"
            ' Any key without a case gives an empty string.
            Case Else : retVal = String.Empty
        End Select
        Return retVal
    End Function

End Class

End Namespace
