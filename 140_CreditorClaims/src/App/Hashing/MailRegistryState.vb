' Keeps the grid state for mail registries and loads lazily like the other mail states. The first
' read of DS_MailRegistry fetches rows by the first current filter and the procedure id, and fills
' each row's _mail_no from registry_number. The dataset stays cached until ClearDataSource or the
' setter replaces it.
Imports OBVEVO.Data.MailRegistryDS

Namespace App.Hashing
Public Class MailRegistryState
    Inherits CreditorClaims.GridViewState

    Dim _ds_mailregistry As OBVEVO.Data.MailRegistryDS

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            Return DS_MailRegistry.MailRegistry
        End Get
    End Property

    Public Property DS_MailRegistry() As OBVEVO.Data.MailRegistryDS
        Get
            ' Runs on every read, ahead of the cache check.
            MyBase.CheckFirstLoading()
            If _ds_mailregistry Is Nothing Then
                Dim _whereClause As CreditorClaims.CombinedFilterParams = New CreditorClaims.CombinedFilterParams(CurrentFilter.First, " WHERE ")
                _ds_mailregistry = OBVEVO.Data.BO.Mail.MailRegistryBO.GetByFilter(AMAState.ManProcId, _whereClause.FilterWhere, _whereClause.FilterParams)

                ' Only rows loaded here get _mail_no. A dataset passed to the setter keeps
                ' whatever _mail_no values it already had.
                For Each row As MailRegistryRow In _ds_mailregistry.MailRegistry
                    row._mail_no = OBVEVO.Common.CS.StringUtil.CastStrToLong(row.registry_number)
                Next

            End If

            Return _ds_mailregistry
        End Get
        Set(ByVal Value As OBVEVO.Data.MailRegistryDS)
            _ds_mailregistry = Value
        End Set
    End Property

    Public Overrides Sub ClearDataSource()
        _ds_mailregistry = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            ' Registries are keyed by registry_id, unlike the mail states, which use mail_id.
            Return "registry_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec() As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return OBVEVO.Data.FO.MailRegistryFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
        Get
            Return OBVEVO.Data.FO.MailRegistryFO.Instance.PredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As OBVEVO.Data.BO.AMAFilterTypes
        Get
            Return OBVEVO.Data.BO.AMAFilterTypes.MailRegistry
        End Get
    End Property

End Class
End Namespace
