' Supplies the rows and filter settings for the current claims registry grid. Reading DataSource
' takes the queue number from the first current filter, loads the claims through
' CreditorClaimBO.GetListCurrent, and keeps the table in DataCache for the view's totals. The
' filter lists come from RegistryCurFO, with a separate list for physical debtors.
Imports OBVEVO.Data.BO
Imports GARTARO.Filters.Core
Imports OBVEVO.Data

Namespace ManagerProcedureForms
Public Class CreditorClaimViewState
    Inherits GridViewState
    Public Sub New(pView As OBVEVO.UIBase.IView)
        MyBase.New(pView)
    End Sub

#Region "Public Properties"
    Public Property DataCache As OBVEVO.Data.CreditorRegistryDS.CreditorClaimDataTable
    ''' <summary>
    ''' Every read runs a new load and replaces DataCache.
    ''' </summary>
    Public Overrides ReadOnly Property DataSource As System.Data.DataTable
        Get
            Dim oDs As New OBVEVO.Data.CreditorRegistryDS()
            Dim nQueue As Byte = 0
            ' Only the first current filter is examined; when several parameter names contain
            ' "filter_queue", the last one wins.
            For Each p As System.Data.IDbDataParameter In New NamedFilterParams(CurrentFilter.First, " WHERE ").FilterParams
                If p.ParameterName.Contains("filter_queue") = True Then
                    ' The "%" signs are stripped first, so a value of "%3%" gives queue 3; the
                    ' queue stays 0 when no such parameter exists.
                    nQueue = CByte(p.Value.ToString.Replace("%", ""))
                End If
            Next
            BO.CreditorClaimBO.GetListCurrent(Me.AMAState.ManProcId, oDs, nQueue, True, True)
            Me.DataCache = oDs.CreditorClaim
            Return oDs.CreditorClaim
        End Get
    End Property

    ''' <summary>
    ''' claim_id identifies each row.
    ''' </summary>
    Public Overrides ReadOnly Property IndexColumnName As String
        Get
            Return "claim_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec As FilterItemsSpecs
        Get
            Return FO.RegistryCurFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters As System.Collections.IList
        Get
            ' A physical debtor gets its own predefined filter list.
            If AMAState.IsPhysicalDeptor Then
                Return FO.RegistryCurFO.Instance.PredefinedFiltersPhysical
            End If
            Return FO.RegistryCurFO.Instance.PredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType As BO.AMAFilterTypes
        Get
            Return BO.AMAFilterTypes.RegistryClaimCurFilter
        End Get
    End Property

    Public Overrides ReadOnly Property IsCreateFilter As Boolean
        Get
            Return False
        End Get
    End Property

#End Region
End Class
End Namespace
