' Keeps the grid state for mail agreements. The first read of DS_MailAgreement, directly or
' through DataSource, loads the dataset using the first entry of CurrentFilter and the current
' procedure id. It then fills each row's _mail_no with a number cast from mail_number. The dataset
' stays cached until ClearDataSource or the setter replaces it. The other overrides give the base
' grid state the agreement index column, filter spec, predefined filters and filter type.
Imports OBVEVO.Data.MailAgreementDS

Namespace Addresses
Public Class MailAgreementState
    Inherits CreditorClaims.GridViewState

    Dim _ds_mailagreement As OBVEVO.Data.MailAgreementDS

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            Return DS_MailAgreement.MailAgreement
        End Get
    End Property

    Public Property DS_MailAgreement() As OBVEVO.Data.MailAgreementDS
        Get
            ' Runs on every read, before the cache check, not only on the first load.
            MyBase.CheckFirstLoading()
            If _ds_mailagreement Is Nothing Then
                ' The helper builds the where text with a leading WHERE keyword and its own
                ' parameter list, and both are passed on unchanged.
                Dim _whereClause As CreditorClaims.CombinedFilterParams = New CreditorClaims.CombinedFilterParams(CurrentFilter.First, " WHERE ")
                _ds_mailagreement = OBVEVO.Data.BO.Mail.MailAgreementBO.GetByFilter(AMAState.ManProcId, _whereClause.FilterWhere, _whereClause.FilterParams)

                ' Only rows loaded here get _mail_no. A dataset passed to the setter has _mail_no
                ' only if the caller filled it.
                For Each row As MailAgreementRow In _ds_mailagreement.MailAgreement
                    row._mail_no = OBVEVO.Common.CS.StringUtil.CastStrToLong(row.mail_number)
                Next

            End If
            Return _ds_mailagreement
        End Get
        Set(ByVal Value As OBVEVO.Data.MailAgreementDS)
            _ds_mailagreement = Value
        End Set
    End Property

    Public Overrides Sub ClearDataSource()
        _ds_mailagreement = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "mail_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec() As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return OBVEVO.Data.FO.MailAgreementFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
        Get
            Return OBVEVO.Data.FO.MailAgreementFO.Instance.PredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As OBVEVO.Data.BO.AMAFilterTypes
        Get
            Return OBVEVO.Data.BO.AMAFilterTypes.MailAgreement
        End Get
    End Property

End Class
End Namespace
