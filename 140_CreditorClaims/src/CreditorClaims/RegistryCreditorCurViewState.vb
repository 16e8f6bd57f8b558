' Supplies the data behind the current-creditors grid. DataSource reads the queue filter from the
' active filter and fetches creditors from CurCreditorSectionController. It then copies them into
' a CreditorSectionDataSet and renumbers the lines within each queue. The resulting table is also
' kept in the public CreditorTable field, which the view reads for its totals and group titles, so
' DataSource must be read before those run. Filter metadata comes from RegistryCurFO.
Imports GARTARO.CurrentClaims.Core.CreditorsSection.Controllers
Imports GARTARO.CurrentClaims.Core.CreditorsSection.Models

Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Imports GARTARO.Filters.Core

Namespace CreditorClaims

Public Class RegistryCreditorCurViewState
    Inherits GridViewState
    ''' <summary>
    ''' Set as a side effect of each DataSource read and replaced on the next one; it is Nothing
    ''' until then.
    ''' </summary>
    Public CreditorTable As CreditorSectionDataSet.CurCreditorSectionDataTable


    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            ' Zero means no queue filter.
            Dim filterQueue As Byte = 0
            Dim filterParams As New CombinedFilterParams(CurrentFilter.First, " WHERE ")
            For Each parameter As IDbDataParameter In filterParams.FilterParams
                If parameter.ParameterName.Contains("filter_queue") Then
                    ' Percent signs are stripped before CByte, so "%2%" becomes queue 2. A value
                    ' that is not a number from 0 to 255 throws, and if several parameters match,
                    ' the last one wins.
                    filterQueue = CByte(parameter.Value.ToString().Replace("%", ""))
                End If
            Next
            Dim serviceObject As New CurCreditorSectionController(DB.g_Connection)
            Dim creditors As IEnumerable(Of CurCreditorInfo) = Nothing
            ' Zero loads all creditors of the procedure; any other value loads only that queue.
            If filterQueue = 0 Then
                creditors = serviceObject.GetCreditorsList(AMAState.ManProcId)
            Else
                creditors = serviceObject.GetCreditorsListByQueue(AMAState.ManProcId, CInt(filterQueue))

            End If

            Dim dataSet = FillDataSet(creditors)
            RenumberLines(dataSet)

            CreditorTable = dataSet.CurCreditorSection

            Return dataSet.CurCreditorSection
        End Get
    End Property

    Private Function FillDataSet(ByVal creditors As IEnumerable(Of CurCreditorInfo)) As CreditorSectionDataSet
        Dim dataSet As New CreditorSectionDataSet()
        For Each info As CurCreditorInfo In creditors
            Dim row As CreditorSectionDataSet.CurCreditorSectionRow = dataSet.CurCreditorSection.NewCurCreditorSectionRow()
            row.registry_id = info.RegistryId
            row._name = info.Name
            row._claim_sum = info.ClaimSum
            row._paid_sum = info.PaidSum
            row.confirmed_paid_sum = info.ConfirmedPaidSum
            row.planning_claim_sum = info.PlanningClaimSum
            row._sum_rest = info.RestSum
            row._paid_percent = info.PaidPercents
            row._rest_percent = info.RestPercents
            row.confirmed_paid_percents = info.ConfirmedPaidPercents
            row.planning_paid_sum = info.PlanningPaidSum
            row.planning_confirmed_paid_sum = info.PlanningConfirmedPaidSum
            ' This text is both the view's grouping key and what OnGroupAdded matches group titles
            ' against.
            row._queueString = String.Format("{0} очередь", info.Queue)
            row.queue = info.Queue
            ' The service number is stored here, but RenumberLines overwrites it.
            row.number_line = info.Number
            row.confirmed_rest_sum = info.ConfirmedRestSum
            row.confirmed_rest_percents = info.ConfirmedRestPercents
            row.date_in = info.DateIn
            row._inn = info.INN

            dataSet.CurCreditorSection.AddCurCreditorSectionRow(row)
        Next

        ' AcceptChanges marks every added row as unchanged, so the table reads as freshly loaded
        ' rather than as pending inserts. The later renumbering then shows up as modifications.
        dataSet.AcceptChanges()

        Return dataSet
    End Function

    ''' <summary>
    ''' Numbers rows from 1 within each queue. Dated rows come first, ordered by queue, followed by
    ''' undated rows ordered by queue; OrderBy is stable, so rows of one queue keep the order the
    ''' service returned. The counter resets only when the queue rises above the previous row's. So
    ''' dated rows in queues 1, 1, 2 get 1, 2, 1, and an undated queue-2 row appended after them
    ''' gets 2.
    ''' </summary>
    Private Sub RenumberLines(ByVal dataSet As CreditorSectionDataSet)
        Dim lastQueue As Byte = 0
        Dim lineNumber As Integer = 1
        Dim orderedRows As List(Of CreditorSectionDataSet.CurCreditorSectionRow) = dataSet.CurCreditorSection.Where(Function(row As CreditorSectionDataSet.CurCreditorSectionRow) Not row.IsDateInNull()).ToList()
        If orderedRows.Count > 0 Then
            orderedRows = orderedRows.OrderBy(Function(row As CreditorSectionDataSet.CurCreditorSectionRow) row.queue).ThenBy(Function(row As CreditorSectionDataSet.CurCreditorSectionRow) row.IsDateInNull()).ToList()
        End If
        Dim undatedRows As List(Of CreditorSectionDataSet.CurCreditorSectionRow) = dataSet.CurCreditorSection.Where(Function(row As CreditorSectionDataSet.CurCreditorSectionRow) row.IsDateInNull()).ToList()
        If undatedRows.Count > 0 Then
            undatedRows = undatedRows.OrderBy(Function(row As CreditorSectionDataSet.CurCreditorSectionRow) row.queue).ToList()
            orderedRows.AddRange(undatedRows)
        End If

        For Each row As CreditorSectionDataSet.CurCreditorSectionRow In orderedRows
            If row.queue > lastQueue Then
                lineNumber = 1
            End If
            row.number_line = lineNumber
            lineNumber += 1
            lastQueue = CByte(row.queue)
        Next
    End Sub


#Region "FILING"

    ''' <summary>
    ''' Rows are identified by registry_id, the same column the controller reads for selection and
    ''' deletion.
    ''' </summary>
    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "registry_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec() As FilterItemsSpecs
        Get
            Return OBVEVO.Data.FO.RegistryCurFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As IList
        Get
            Dim filters As IList

            ' Physical-debtor procedures get their own list of predefined filters.
            If AMAState.IsPhysicalDeptor Then
                filters = OBVEVO.Data.FO.RegistryCurFO.Instance.PredefinedFiltersPhysical
            Else
                filters = OBVEVO.Data.FO.RegistryCurFO.Instance.PredefinedFilters
            End If

            Return filters
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As AMAFilterTypes
        Get
            Return AMAFilterTypes.MainControl
        End Get
    End Property

    Public Overrides ReadOnly Property IsCreateFilter() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

End Class
End Namespace
