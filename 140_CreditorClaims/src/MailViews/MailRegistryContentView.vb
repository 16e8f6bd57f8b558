' Defines the mail registry grid and its empty-state hint. State comes from MailRegistryState, and
' the controller is the shared MailRegistryController instance. When a debtor procedure's registry
' has no rows, RefreshView shows centred text and a link naming the outgoing-mail section. The
' resize handler re-centres both while the table is empty, and clicking the link switches to that
' section and refreshes.
Imports System.ComponentModel
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.UI.Grids

Namespace MailViews
Public Class MailRegistryContentView

    Public Sub New()
        Me.IsShowInstruction = True
        InitializeComponent()
    End Sub

    Public Overrides Property Controller As IController
        Get
            ' Always returns the shared instance from the Collections namespace, regardless of the
            ' setter.
            Return Global.Collections.MailRegistryController.MailRegistryControllerInstance
        End Get
        Set(value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState As CreditorClaims.GridViewState
        Get
            Return New App.Hashing.MailRegistryState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState As CreditorClaims.GridViewState
        Get
            Return CType(State, App.Hashing.MailRegistryState)
        End Get
    End Property

    Private Shared DefaultGroupsList() As GroupingInfo = New GroupingInfo() {
        New GroupingInfo("По типу документа", "registry_name")
    }

    ''' <summary>
    ''' Sorted by send_date ascending, then by registry_number ascending.
    ''' </summary>
    Private Shared DefaultColumnsList() As ColumnInfo = New ColumnInfo() {
            New ColumnInfo("send_date", "Отправлено", 150, True, True, GridColumnTypes.ShortDate, Xceed.Grid.SortDirection.Ascending, 0),
             New ColumnInfo("registry_number", "№", 50, True, True, Xceed.Grid.SortDirection.Ascending, 1),
             New ColumnInfo("registry_name", "Документ", 300, True, True),
             New ColumnInfo("mail_count", "Отправлений", 200, True, True),
             New ColumnInfo("russian_post_batch_amount", "Сумма, руб.", 200, True, True, GridColumnTypes.Currency),
             New ColumnInfo("notes", "Заметки", 100, True, False)
         }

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
            Return "MailRegistry grid"
        End Get
    End Property

    Protected Overrides Sub OnGridLoading()
        If ContentViewGrid.Grid.Columns("registry_number") IsNot Nothing Then
            ' registry_number gets a numeric-suffix comparer, as mail_number does in the agreement
            ' grid.
            ContentViewGrid.Grid.Columns("registry_number").DataComparer = New Global.Collections.NumericSuffixComparer
        End If
        If ContentViewGrid.Grid.Columns("russian_post_batch_amount") IsNot Nothing Then
            ContentViewGrid.Grid.Columns("russian_post_batch_amount").HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Default
        End If

        ' Passes True when the table is empty and False otherwise.
        SetContentVisible(DataSource.Rows.Count = 0)
    End Sub

    Public Overrides Sub RefreshView()
        ' All three conditions must hold for the hint to show; otherwise both texts are cleared.
        ' Example: Width 800, Height 600, link width 200 and text height 20 put the link at (300,
        ' 300) and the text at y 280, just above it. CInt rounds halves to even, so a Width of 801
        ' gives 400.5 - 100 = 300.5, which becomes 300.
        If AMAState.IsProcedureDependent AndAlso AMAState.IsDebtorProcedureSelected AndAlso DataSource.Rows.Count = 0 Then
            txtMailOut.Text = "Почтовый реестр формируется из раздела"
            linkMailOut.Text = "Исходящая корреспонденция"
            linkMailOut.Location = New Point(CInt(Me.Width / 2 - linkMailOut.Width / 2), CInt(Me.Height / 2))
            txtMailOut.Location = New Point(CInt(Me.Width / 2 - txtMailOut.Width / 2), CInt(Me.Height / 2 - txtMailOut.Height))
        Else

            ' Clearing the text leaves both controls where they are, showing nothing.
            txtMailOut.Text = String.Empty
            linkMailOut.Text = String.Empty

        End If
        ' The base refresh runs after the hint texts are set.
        MyBase.RefreshView()


    End Sub

    Public Sub CenterLinkOnResize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Uses the same centring as RefreshView but checks only for an empty table, not the
        ' procedure conditions, so the controls move even while their text is empty.
        ' Convert.ToInt32 also rounds halves to even.
        If DataSource.Rows.Count = 0 Then
            Dim x As Integer = Convert.ToInt32(Me.Width / 2 - linkMailOut.Width / 2)
            Dim y As Integer = Convert.ToInt32(Me.Height / 2)
            linkMailOut.Location = New Point(x, y)

            x = Convert.ToInt32(Me.Width / 2 - txtMailOut.Width / 2)
            y = Convert.ToInt32(Me.Height / 2 - txtMailOut.Height)
            txtMailOut.Location = New Point(x, y)
        End If
    End Sub

    Private Sub linkMailOut_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkMailOut.LinkClicked
        ' The section command runs first, CurrentSection is set next, and the Refresh command runs
        ' last, with the new section already current.
        AMABaseController.Instance.DoCommand("MailOutSection")
        AMAState.CurrentSection = "MailOutSection"
        AMABaseController.Instance.DoCommand("Refresh")
    End Sub


End Class
End Namespace
