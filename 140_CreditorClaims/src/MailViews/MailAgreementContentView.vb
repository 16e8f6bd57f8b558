' Defines the mail agreement grid: its default grouping by counterparty, its column set, and the
' setup run when the grid loads. State comes from MailAgreementState, and the controller is the
' shared MailAgreementController instance. On grid load, mail_number gets a numeric-suffix
' comparer. On interface load, the attached-file column gets its own cell viewer when the column
' is present.
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.UIBase

Namespace MailViews
Public Class MailAgreementContentView
    Inherits CreditorClaims.ExtGridControl

    Public Sub New()
        Me.IsShowInstruction = True
    End Sub

    Private Shared DefaultGroupsList() As GroupingInfo = New GroupingInfo() {
        New GroupingInfo("По контрагенту", "contact_name")
    }

    ''' <summary>
    ''' Only send_date and mail_number get an ascending sort, with trailing indexes 0 and 1
    ''' respectively.
    ''' </summary>
    Private Shared DefaultColumnsList() As ColumnInfo = New ColumnInfo() {
         New ColumnInfo("contact_name", "Контрагент", 200, True, True),
         New ColumnInfo("document_name", "Предмет", 300, True, True),
         New ColumnInfo("mail_number", "№", 50, True, True, Xceed.Grid.SortDirection.Ascending, 1),
         New ColumnInfo("send_date", "Дата", 100, True, True, GridColumnTypes.ShortDate, Xceed.Grid.SortDirection.Ascending, 0),
         New ColumnInfo("notes", "Заметки", 100, True, False),
         New ColumnInfo("summ", "Сумма договора", 140, True, False, GridColumnTypes.Currency),
         New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean)
     }

    Public Overrides Property Controller() As IController
        Get
            ' The getter always returns the shared instance. A value passed to the setter goes to
            ' the base class, but this getter never returns it.
            Return CreditorClaims.MailAgreementController.MailAgreementControllerInstance
        End Get
        Set(ByVal Value As IController)
            MyBase.Controller = Value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState() As CreditorClaims.GridViewState
        Get
            ' Builds a new state object on each read, whereas ContentViewState casts the State
            ' already held.
            Return New Addresses.MailAgreementState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As CreditorClaims.GridViewState
        Get
            Return CType(State, Addresses.MailAgreementState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return DefaultGroupsList
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return DefaultColumnsList
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return "MailAgreement grid"
        End Get
    End Property

    Protected Overrides Sub OnGridLoading()
        ' Indexes the column without a presence check, so mail_number must be in the grid's column
        ' set.
        ContentViewGrid.Grid.Columns("mail_number").DataComparer = New Global.Collections.NumericSuffixComparer
    End Sub

    Public Overrides Sub LoadInterface(ByVal reload As Boolean)
        MyBase.LoadInterface(reload)

        If ContentViewGrid.Grid.Columns("has_pinned_file") IsNot Nothing Then
            ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New CreditorClaims.AttachedFileCellViewer
        End If
    End Sub
End Class
End Namespace
