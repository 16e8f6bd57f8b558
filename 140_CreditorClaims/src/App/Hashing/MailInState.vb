' Keeps the grid state for incoming mail. The first read of DS_MailIn, directly or through
' DataSource, fetches rows by the current filter and procedure id. MailInBO then attaches replies
' to those rows, and MailNumberMaskHelper converts their mail numbers to long values in the MailIn
' table. The result stays cached until ClearDataSource, which also drops the shared
' MailInController's mail marks.
Namespace App.Hashing
Public Class MailInState
    Inherits CreditorClaims.GridViewState

    Dim _ds_mailin As OBVEVO.Data.MailDS

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            Return DS_MailIn.MailIn
        End Get
    End Property

    Public Property DS_MailIn() As OBVEVO.Data.MailDS
        Get
            ' Called on every read, ahead of the cache check.
            MyBase.CheckFirstLoading()
            If _ds_mailin Is Nothing Then
                ' Only the first entry of CurrentFilter is used, and the helper prefixes its where
                ' text with the WHERE keyword.
                Dim _whereClause As CreditorClaims.CombinedFilterParams = New CreditorClaims.CombinedFilterParams(CurrentFilter.First, " WHERE ")
                _ds_mailin = OBVEVO.Data.BO.Mail.MailInBO.GetByFilter(AMAState.ManProcId, _whereClause.FilterWhere, _whereClause.FilterParams)
                ' Replies are set on the freshly fetched dataset before the number conversion, and
                ' all three calls get the same procedure id.
                OBVEVO.Data.BO.Mail.MailInBO.SetReplyForMailIn(AMAState.ManProcId, _ds_mailin)
                Dim _helper As OBVEVO.Data.BO.MailNumberMaskHelper = New OBVEVO.Data.BO.MailNumberMaskHelper
                _helper.DoConvertMailNumberToLong(_ds_mailin.MailIn, AMAState.ManProcId)
            End If
            Return _ds_mailin
        End Get
        Set(ByVal Value As OBVEVO.Data.MailDS)
            _ds_mailin = Value
        End Set
    End Property

    Public Overrides Sub ClearDataSource()
        _ds_mailin = Nothing
        ' The shared controller's MailMarks are reset together with the dataset, so the controller
        ' holds no marks from the dropped data.
        CreditorClaims.MailInController.MailInControllerInstance.MailMarks = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "mail_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec() As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return OBVEVO.Data.FO.MailInFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
        Get
            Return OBVEVO.Data.FO.MailInFO.Instance.PredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As OBVEVO.Data.BO.AMAFilterTypes
        Get
            Return OBVEVO.Data.BO.AMAFilterTypes.MailIn
        End Get
    End Property

End Class
End Namespace
