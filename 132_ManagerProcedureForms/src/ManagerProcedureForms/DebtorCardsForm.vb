' Shows a debtor's bank cards in a grid and lets the user add, edit, block or delete them or print
' a transfer certificate, sending each action as a named command string to a BankCardController.
' The form is the view half of a view/controller pair: the constructor fills a CardState with the
' debtor, procedure and manager-procedure ids, and the controller is handed the form itself. On
' load the grid is configured, the cards are fetched and bound, and selection handlers keep the
' state's current card and selected rows in step with the button states. In the ProPlus edition
' each action first checks the user's permission within the procedure's project group.
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports System.Windows.Forms
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Common.CS.UI
Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.Data
Imports GARTARO.UserPermission
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Common.CS

Namespace ManagerProcedureForms
Public Class DebtorCardsForm
    Implements IView
    ''' <summary>
    ''' Filled by GetGridSettings during Form_Load and passed to CardGrid.DataLoad, so it must be
    ''' set before LoadCards runs.
    ''' </summary>
    Public GridSettings As GridSettings = Nothing
    Public IsLoaded As Boolean = False

    ''' <summary>
    ''' The controller that every button handler drives through DoCommand; it is built with this
    ''' form as its view.
    ''' </summary>
    Private _view As BankCardController = Nothing
    Private _state As CardState = Nothing
    ''' <summary>
    ''' Dataset from the latest LoadCards call; the grid is bound to its DebtorBankCard table, so
    ''' each grid row's source object wraps a row of this dataset.
    ''' </summary>
    Private _card As DebtorBankCardDS
    ''' <summary>
    ''' Проектная группа процедуры
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup = Nothing

    ''' <summary>
    ''' The three ids are kept only in the state object, where the controller can reach them through
    ''' the form. The project group is looked up only in the ProPlus edition and otherwise stays
    ''' Nothing, which is never used because the permission checks are skipped then.
    ''' </summary>
    Public Sub New(ByVal debtorId As Guid, processesIDVar As Guid, processManagerId As Guid)
        InitializeComponent()

        _state = New CardState(Me)
        _state.DebtorID = debtorId
        _state.ProcedureID = processesIDVar
        _state.ManProcID = processManagerId

        ' Created after the state is filled, so the controller can already read the ids when it is
        ' constructed.
        _view = New BankCardController(Me)

        If Common.g_IsProPlus Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_state.ManProcID, Nothing)
        End If
    End Sub

#Region " Properties "
    Public Property Controller() As IController Implements IView.Controller
        Get
            Return _view
        End Get
        Set(ByVal value As IController)
            _view = value
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return _state
        End Get
        Set(ByVal value As IState)
            _state = value
        End Set
    End Property
#End Region

#Region " Event Handlers "
    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Grid setup must come first: it creates GridSettings and attaches the row handlers that
        ' react while LoadCards binds and reselects rows.
        FormInitialize()
        LoadCards()
        Dim proctype = DBCommon.GetProcedureType(_state.ProcedureID, Nothing)
        ' The certificate button is switched on only for property-realization and deceased-debtor
        ' procedures; for other types it keeps its designer visibility.
        If proctype = DBCommon.ManagerProcedureType.PropertyRealization OrElse proctype = DBCommon.ManagerProcedureType.DeceasedDebtor Then
            btnBankTransferCertificate.Visible = True
        End If
        SetupForm()
    End Sub

    Private Sub SetupForm()
        Dim currentResolution As Single = 1
        Dim __primaryResolution As Single = 96
        ' Ratio of the screen's horizontal DPI to 96; for example 144 DPI gives 1.5 and 120 DPI
        ' gives 1.25.
        Using g As Drawing.Graphics = Me.CreateGraphics()
            currentResolution = g.DpiX / __primaryResolution
        End Using

        ' At any ratio other than 1, automatic scaling is turned off and the form is scaled once
        ' by the ratio on both axes, so controls are not scaled twice; at 96 DPI nothing changes.
        If currentResolution <> 1 Then
            Me.AutoScaleMode = AutoScaleMode.None
            Me.Scale(New Drawing.SizeF(currentResolution, currentResolution))
        End If
    End Sub

    ''' <summary>
    ''' Загрузка данных в таблицу
    ''' </summary>
    Public Sub LoadCards()
        ' Each call re-reads every card of the debtor and replaces the previous dataset, so
        ' calling it again reloads the grid after changes.
        _card = BO.DebtorBankCardBO.GetByDebtorId(_state.DebtorID, Nothing)
        CardGrid.DataLoad(GridSettings, Controller, _card.DebtorBankCard, False)
        RefreshGrid()

        Controller.DoCommand("Resize")
    End Sub

    Private Sub SetCurrentCardGridRowActive()
        ' With an empty grid no row can be selected, so the row-dependent buttons are disabled
        ' here directly.
        If CardGrid.Grid.DataRows.Count = 0 Then
            btnBlockCard.Enabled = False
            btnDeleteCard.Enabled = False
            btnChangeCardData.Enabled = False
            Return
        End If
        'Выделяем в таблице строку которая соответсвует текущей карте
        For Each gridRow As Xceed.Grid.DataRow In CardGrid.Grid.DataRows
            ' Matches the card_id column of each row against the state's current card id; if no
            ' row matches, the existing selection is left unchanged.
            If CType(gridRow.Cells("card_id").Value, Guid) = _state.CurrentCardID Then
                CardGrid.Grid.SelectedRows.Clear()
                CardGrid.Grid.SelectedRows.Add(gridRow)
                CardGrid.Grid.CurrentRow = gridRow
                gridRow.BringIntoView()
                Exit For
            End If
        Next
    End Sub

    Private Sub FormInitialize()
        CardGrid.StartLoading()

        ' Extended multi-selection lets the user pick several cards, which the plural block and
        ' delete captions then reflect.
        CardGrid.Grid.SelectionMode = SelectionMode.MultiExtended

        AddHandler CardGrid.Grid.CurrentRowChanged, AddressOf GridDebtorCardsGlobal_CurrentRowChanged
        AddHandler CardGrid.Grid.SelectedRowsChanged, AddressOf GridDebtorCardsGlobal_SelectedRowsChanged

        GetGridSettings()

        CardGrid.EndLoading()
    End Sub

    Private Sub GetGridSettings()
        'Настройки грида
        GridSettings = UserSettings.Instance.GetGridSettings("GridCard", "", "")
        If GridSettings Is Nothing Then
            GridSettings = New GridSettings("GridCard", "", "", True)
        End If

        If GridSettings.Columns.Count = 0 Then
            GridHelper.MakeColumn(GridSettings, "card_num", "Номер карты", 206, True)
            GridHelper.MakeDateColumn(GridSettings, "card_exp_date", "Срок действия", 100, True)
            GridHelper.MakeColumn(GridSettings, "bank_name", "Банк", 130, True)
            GridHelper.MakeColumn(GridSettings, "account_num", "Номер счёта", 210, True)
            GridHelper.MakeColumn(GridSettings, "_card_state", "Состояние", 136, True)
            ' Zero width keeps the id out of sight, but the column must exist because
            ' SetCurrentCardGridRowActive reads card_id from each row.
            GridHelper.MakeColumn(GridSettings, "card_id", "Индекс карты", 0, True, False)

            ' Rows are ordered by card state, ascending, as the first sort key.
            GridSettings.GetColumnSettings("_card_state").SortDirection = Xceed.Grid.SortDirection.Ascending
            GridSettings.GetColumnSettings("_card_state").SortIndex = 0
        End If
    End Sub

    Public Sub RefreshGrid()
        ' Reselecting after the view refresh restores the current card's row, which a refresh may
        ' otherwise leave unselected.
        CardGrid.RefreshView()
        SetCurrentCardGridRowActive()
    End Sub

    Private Sub btnAddDebtorCard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddDebtorCard.Click
        ' Each action handler follows this pattern: in ProPlus, a missing permission or any
        ' exception from the check shows the same warning and stops; outside ProPlus the command
        ' is sent unchecked. Adding and printing check Create, the other actions check Update.
        Try
            If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            ' Без подтверждения прав операция не выполняется
            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try

        Controller.DoCommand("NewCard")
    End Sub

    Private Sub ChangeCardProperties_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnChangeCardData.Click
        Try
            If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            ' Без подтверждения прав операция не выполняется
            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try

        Controller.DoCommand("CardProperties")
    End Sub

    Private Sub BntBlockUnblock_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBlockCard.Click
        Try
            If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            ' Без подтверждения прав операция не выполняется
            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try

        ' The caption is set by GridDebtorCardsGlobal_SelectedRowsChanged: the singular caption
        ' sends BlockCard, any other caption sends BlockCards, so changing those caption strings
        ' changes which command is sent.
        Dim AppCommand As String = If(sender.Text = "Заблокировать карту", "BlockCard", "BlockCards")
        Controller.DoCommand(AppCommand)
    End Sub

    Private Sub btnDeleteCard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteCard.Click
        Try
            If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            ' Без подтверждения прав операция не выполняется
            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try

        Controller.DoCommand("DeleteCard")
    End Sub

    Private Sub btnBankTransferCertificate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBankTransferCertificate.Click
        Try
            If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            ' Без подтверждения прав операция не выполняется
            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End Try

        ' The analytics action is recorded before the print command runs, whatever that command
        ' later does.
        Dim googleAnalytics = New OBVEVO.Analytics.GoogleAnalytics
        googleAnalytics.SendAction("Печать акта приёма-передачи банк. карты", "Click",
            "Печать акта приёма-передачи банк. карты")
        Controller.DoCommand("PrintTransferCertificate")
    End Sub

    Private Sub GridDebtorCardsGlobal_CurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim active_row As Xceed.Grid.DataRow = CType(CardGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        If active_row Is Nothing Then
            _state.CurrentCard = Nothing
            btnBlockCard.Enabled = False
            btnDeleteCard.Enabled = False
            btnChangeCardData.Enabled = False
            Return
        End If
        ' The grid row's bound row in _card becomes current. If CurrentRow is Nothing, the card is
        ' cleared and the row buttons are disabled.
        Dim row As DebtorBankCardDS.DebtorBankCardRow = CType(CType(active_row.SourceObject, System.Data.DataRowView).Row, DebtorBankCardDS.DebtorBankCardRow)
        _state.CurrentCard = row
    End Sub

    Private Sub GridDebtorCardsGlobal_SelectedRowsChanged(ByVal sender As Object, ByVal e As EventArgs)
        If CardGrid.Grid.DataSource Is Nothing Then
            Return
        End If

        ' Becomes True as soon as one selected row has a card_status other than
        ' BO.CardStatus.IsBlock; the check stops re-testing after that.
        Dim hasStatusMoneyBlockedRow As Boolean = False

        ' A fresh list is built on every change, so the state never holds rows from an earlier
        ' selection.
        Dim selectedRows As New ArrayList
        For Each active_row As Xceed.Grid.DataRow In CardGrid.Grid.SelectedRows
            ' The table row is the one the grid row is bound to, so the grid order may differ.
            Dim row As DataRow = CType(active_row.SourceObject, System.Data.DataRowView).Row
            selectedRows.Add(row)
            If Not hasStatusMoneyBlockedRow AndAlso row("card_status") <> BO.CardStatus.IsBlock Then
                hasStatusMoneyBlockedRow = True
            End If
        Next

        ' Two or more selected rows switch both captions to plural; one or zero rows keep them
        ' singular.
        If selectedRows.Count > 1 Then
            btnBlockCard.Text = "Заблокировать карты"
            btnDeleteCard.Text = "Удалить карты"
        Else
            btnBlockCard.Text = "Заблокировать карту"
            btnDeleteCard.Text = "Удалить карту"
        End If

        ' Blocking is enabled only when at least one selected row has card_status not equal to
        ' BO.CardStatus.IsBlock. The caption does not affect this.
        btnBlockCard.Enabled = hasStatusMoneyBlockedRow
        ' Delete needs at least one selected row, while editing needs exactly one; for example two
        ' selected rows enable delete but disable editing.
        btnDeleteCard.Enabled = selectedRows.Count > 0
        btnChangeCardData.Enabled = selectedRows.Count = 1

        ' The whole list is replaced in the shared state, which the controller can reach through
        ' the State property.
        _state.SelectedRows = selectedRows
    End Sub

    Private Sub FormDebtorCards_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Only Control alone counts as the modifier, so Ctrl+Shift+A does nothing; the selection
        ' is cleared first so each data row is added once.
        If e.KeyCode = Keys.A AndAlso e.Modifiers = Keys.Control Then
            CardGrid.Grid.SelectedRows.Clear()
            For Each row As Xceed.Grid.DataRow In CardGrid.Grid.DataRows
                CardGrid.Grid.SelectedRows.Add(row)
            Next
        End If
    End Sub

#End Region

End Class
End Namespace
