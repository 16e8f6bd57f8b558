' Holds the grid state for outgoing mail. Unlike the other mail states, it never loads data
' itself. A caller must assign DS_MailOut before DataSource is read, and ClearDataSource empties
' it again. The other overrides name the index column, filter spec, predefined filters and filter
' type for outgoing mail.
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace Addresses
Public Class MailOutState
    Inherits CreditorClaims.GridViewState

    Private ReadOnly _mailOutController As GARTARO.Data.CS.Mail.MailOutController

    Public Sub New(view As IView)
        MyBase.New(view)
        ' The controller is built once per state object, with the time of construction.
        _mailOutController = New GARTARO.Data.CS.Mail.MailOutController(Now)
    End Sub

    Dim _ds_mailout As MailOutDS

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            ' Reads the cache directly, so DataSource throws a NullReferenceException while
            ' DS_MailOut is Nothing.
            Return _ds_mailout.MailOut
        End Get
    End Property
    ''' <summary>
    ''' The cache is filled only from outside. ClearDataSource sets it back to Nothing.
    ''' </summary>
    Public Property DS_MailOut As MailOutDS
        Get
            Return _ds_mailout
        End Get
        Set(value As MailOutDS)
            _ds_mailout = value
        End Set
    End Property

    Public Overrides Sub ClearDataSource()
        _ds_mailout = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "mail_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec() As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return FO.MailOutFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
        Get
            Return FO.MailOutFO.Instance.PredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As BO.AMAFilterTypes
        Get
            Return BO.AMAFilterTypes.MailOut
        End Get
    End Property
End Class
End Namespace
