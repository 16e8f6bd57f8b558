' Shows one debtor's bank cards in a grid and turns the user's button clicks into named commands
' for a CardListController. The constructor puts the debtor, procedure and manager-procedure IDs
' into a CardListState, which the form and the controller share. On load, grid settings are
' prepared before the card rows are bound, because binding reads those settings. Grid events then
' keep the state's current card and selected rows in step with the grid. Each button first runs an
' enterprise permission check and then sends its command to the controller.
Imports Xceed.Grid
Imports Xceed.Grid.Collections
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Common.CS.UI.Helpers
Imports GARTARO.Domain
Imports GARTARO.UserPermission.PermissionChecker
Imports GARTARO.Common.CS

Namespace CreditorClaims
Public Class DebtorCardsForm
    Implements IView

#Region " Конструктор "


    Public Sub New(ByVal debtorId As System.Guid, ByVal procedureId As System.Guid, ByVal manProcId As System.Guid)
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows.
        'Add any initialization after the InitializeComponent() call.
        InitializeComponent()

        ' The state must exist and hold all three IDs before the controller is built and before
        ' the project group lookup reads ManProcID.
        m_State = New CardListState(Me)
        CType(m_State, CardListState).DebtorID = debtorId
        CType(m_State, CardListState).ProcedureID = procedureId
        CType(m_State, CardListState).ManProcID = manProcId
        m_Controller = New CardListController(Me)

        ' _projectGroup is only filled in enterprise mode and stays Nothing otherwise; the click
        ' handlers pass it to IsOperationAvailable only when g_IsEnterprise is true.
        If OBVEVO.Common.g_IsEnterprise Then
            _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(CType(m_State, CardListState).ManProcID)
        End If
    End Sub
    ''' <summary>
    ''' Проектная группа
    ''' </summary>
    Private ReadOnly _projectGroup As ProjectGroup = Nothing

#End Region

#Region " Свойства "

    ''' <summary>
    ''' Filled by LoadUserSettings and passed to CardGrid.DataLoad, so it must be set before
    ''' LoadCardData runs.
    ''' </summary>
    Public CardGridSettings As GridSettings = Nothing
    Public IsLoaded As Boolean = False

    Private m_Controller As CardListController = Nothing
    Private m_State As CardListState = Nothing
    ''' <summary>
    ''' Holds the dataset whose DebtorBankCard table the grid is bound to; each LoadCardData call
    ''' replaces it with a fresh fetch.
    ''' </summary>
    Private m_DS As OBVEVO.Data.DebtorBankCardDS

    ''' <summary>
    ''' The setter converts the interface value to CardListController, so any controller assigned
    ''' here must be of that type.
    ''' </summary>
    Public Property Controller() As IController Implements IView.Controller
        Get
            Return m_Controller
        End Get
        Set(ByVal Value As IController)
            m_Controller = Value
        End Set
    End Property

    ''' <summary>
    ''' As with Controller, an assigned state must be a CardListState, because the form casts State
    ''' back to that type everywhere.
    ''' </summary>
    Public Property State() As IState Implements IView.State
        Get
            Return m_State
        End Get
        Set(ByVal Value As IState)
            m_State = Value
        End Set
    End Property

#End Region

#Region " Обработчики событий формы "

    ''' <summary>
    ''' Settings come first because LoadGridSettings attaches the grid handlers and builds the
    ''' column settings that LoadCardData passes to DataLoad.
    ''' </summary>
    Private Sub FormDebtorCards_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadGridSettings()
        LoadCardData()

        Dim procedureType = OBVEVO.Data.DBCommon.GetProcedureType(CType(State, CardListState).ProcedureID, Nothing)
        ' Visible is only ever set to True here, for property-realization and deceased-debtor
        ' procedures; for any other type the button keeps its designer setting.
        If procedureType = OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization OrElse
        procedureType = OBVEVO.Data.DBCommon.ManagerProcedureType.DeceasedDebtor Then
            btnBankTransferCertificate.Visible = True
        End If
        AutoScaleIfNeed()
    End Sub

    ''' <summary>
    ''' The factor is the horizontal DPI over 96, used for both axes: at 144 DPI the form and its
    ''' children grow by 1.5, and at 96 the factor is exactly 1, so nothing is changed.
    ''' </summary>
    Private Sub AutoScaleIfNeed()
        Dim scale As Single = 1, stdDPI As Single
        stdDPI = 96
        Using g As Graphics = Me.CreateGraphics
            scale = g.DpiX / stdDPI
        End Using

        If scale <> 1 Then
            ' Automatic scaling is switched off first so the framework does not apply its own
            ' factor on top of the manual one.
            Me.AutoScaleMode = Windows.Forms.AutoScaleMode.None
            Me.Scale(New SizeF(scale, scale))
        End If
    End Sub

#End Region

#Region " Обновление списка должников "

    ''' <summary>
    ''' Public so it can be called again after data changes: it refetches the cards by DebtorID,
    ''' rebinds the grid, reselects the current card and then asks the controller to resize.
    ''' </summary>
    Public Sub LoadCardData()
        m_DS = OBVEVO.Data.BO.DebtorBankCardBO.GetByDebtorId(CType(State, CardListState).DebtorID)
        CardGrid.DataLoad(CardGridSettings, Controller, m_DS.DebtorBankCard, False)
        RefreshCards()
        Controller.DoCommand("Resize")
    End Sub

#End Region

#Region " Обновление грида "

    ''' <summary>
    ''' With no rows it disables block, delete and change. Otherwise it leaves the buttons alone and
    ''' selects only the row whose card_id equals CurrentCardID, scrolling to it; if no row matches,
    ''' the selection is left as it was.
    ''' </summary>
    Private Sub SetBlockDelChangeBtns()
        If CardGrid.Grid.DataRows.Count = 0 Then
            btnBlockCard.Enabled = False
            btnDeleteCard.Enabled = False
            btnChangeCardData.Enabled = False
        Else
            For Each row As Xceed.Grid.DataRow In CardGrid.Grid.DataRows
                ' card_id is a hidden column (width 0) but must still exist in the grid settings,
                ' because this lookup reads it from every row.
                Dim cardID = CType(row.Cells("card_id").Value, Guid)
                If cardID = CType(m_State, CardListState).CurrentCardID Then
                    CardGrid.Grid.SelectedRows.Clear()
                    CardGrid.Grid.SelectedRows.Add(row)
                    CardGrid.Grid.CurrentRow = row
                    row.BringIntoView()
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handlers are attached with AddHandler on each call, so this must run once per form, as it
    ''' does from Load.
    ''' </summary>
    Private Sub LoadGridSettings()
        CardGrid.StartLoading()
        ' Multi-selection lets several cards be blocked or deleted at once, which drives the
        ' plural captions in the selection handler.
        CardGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended

        AddHandler CardGrid.Grid.CurrentRowChanged, AddressOf CardGrid_CurrentRowChanged
        AddHandler CardGrid.Grid.SelectedRowsChanged, AddressOf CardGrid_SelectedRowsChanged

        LoadUserSettings()

        CardGrid.EndLoading()
    End Sub

    ''' <summary>
    ''' Загрузка настроек
    ''' </summary>
    Private Sub LoadUserSettings()
        ' Saved settings under the key "GridCard" are reused as they are; default columns are
        ' built only when no columns are saved.
        CardGridSettings = UserSettings.Instance.GetGridSettings("GridCard", "", "")
        If CardGridSettings Is Nothing Then
            CardGridSettings = New GridSettings("GridCard", "", "", True)
        End If

        If CardGridSettings.Columns.Count = 0 Then
            GridHelper.MakeColumn(CardGridSettings, "card_num", "Номер карты", 206, True)
            GridHelper.MakeDateColumn(CardGridSettings, "card_exp_date", "Срок действия", 100, True)
            GridHelper.MakeColumn(CardGridSettings, "bank_name", "Банк", 130, True)
            GridHelper.MakeColumn(CardGridSettings, "account_num", "Номер счёта", 210, True)
            GridHelper.MakeColumn(CardGridSettings, "_card_state", "Состояние", 136, True)
            GridHelper.MakeColumn(CardGridSettings, "card_id", "Индекс карты", 0, True, False)
            ' Cards are sorted by the _card_state column, ascending, as the first sort key.
            CardGridSettings.GetColumnSettings("_card_state").SortDirection = Xceed.Grid.SortDirection.Ascending
            CardGridSettings.GetColumnSettings("_card_state").SortIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Called after each reload so the view is redrawn before the current card is reselected.
    ''' </summary>
    Public Sub RefreshCards()
        CardGrid.RefreshView()
        SetBlockDelChangeBtns()
    End Sub

#End Region

#Region " Обработчики событий грида "

    Private Sub btnAddDebtorCard_Click(sender As Object, e As EventArgs) _
                                            Handles btnAddDebtorCard.Click
        ' Adding a card needs Create permission in enterprise mode. Any exception from the check
        ' counts as a denial and shows the same warning; outside enterprise mode no check is run.
        Try
            If g_IsEnterprise AndAlso
                Not IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then

                Alert.Warning(Me, NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            Alert.Warning(Me, NotEnoughEmplAccessLevel)
            Exit Sub
        End Try

        Controller.DoCommand("NewCard")
    End Sub

    Private Sub btnChangeCardData_Click(sender As Object, e As EventArgs) _
                                            Handles btnChangeCardData.Click
        ' Changing, blocking and deleting cards all need Update permission, checked in the same
        ' way as for adding.
        Try
            If g_IsEnterprise AndAlso
                Not IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then

                Alert.Warning(Me, NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            Alert.Warning(Me, NotEnoughEmplAccessLevel)
            Exit Sub
        End Try
        Controller.DoCommand("CardProperties")
    End Sub

    Private Sub btnBlockCard_Click(sender As Object, e As EventArgs) _
                                        Handles btnBlockCard.Click
        Try
            If g_IsEnterprise AndAlso
                Not IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then

                Alert.Warning(Me, NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            Alert.Warning(Me, NotEnoughEmplAccessLevel)
            Exit Sub
        End Try

        Dim cmd As String
        ' The caption is set by the selection handler: it is singular for zero or one selected row
        ' and plural for more. So with three rows selected the plural caption sends "BlockCards".
        If sender.Text = "Заблокировать карту" Then
            cmd = "BlockCard"
        Else
            cmd = "BlockCards"
        End If
        Controller.DoCommand(cmd)
    End Sub

    Private Sub btnDeleteCard_Click(sender As Object, e As EventArgs) _
                                        Handles btnDeleteCard.Click
        Try
            If g_IsEnterprise AndAlso
                Not IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then

                Alert.Warning(Me, NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            Alert.Warning(Me, NotEnoughEmplAccessLevel)
            Exit Sub
        End Try
        Controller.DoCommand("DeleteCard")
    End Sub

    Private Sub btnBankTransferCertificate_Click(sender As Object, e As EventArgs) Handles btnBankTransferCertificate.Click
        Try
            If g_IsEnterprise AndAlso
                Not IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            Alert.Warning(Me, NotEnoughEmplAccessLevel)
            Exit Sub
        End Try

        ' The analytics event is sent before the print command is issued, so it is recorded even
        ' if the command then fails.
        Dim googleAnalytics = New OBVEVO.Analytics.GoogleAnalytics()
        googleAnalytics.SendAction("Печать акта приёма-передачи банк. карты", "Click", "Печать акта приёма-передачи банк. карты")
        Controller.DoCommand("PrintTransferCertificate")

    End Sub

    ''' <summary>
    ''' A missing current row clears CurrentCard and disables the three row buttons, so the
    ''' controller is not given a stale card.
    ''' </summary>
    Private Sub CardGrid_CurrentRowChanged(ByVal Sender As Object, ByVal e As EventArgs)
        Dim gridRow As Xceed.Grid.DataRow = CType(CardGrid.Grid.CurrentRow, Xceed.Grid.DataRow)

        If gridRow Is Nothing Then
            CType(State, CardListState).CurrentCard = Nothing
            btnBlockCard.Enabled = False
            btnDeleteCard.Enabled = False
            btnChangeCardData.Enabled = False
            Exit Sub
        End If

        ' The row in m_DS.DebtorBankCard is the one the grid row is bound to, so the grid order and
        ' the table order may differ.
        Dim debtorRow As OBVEVO.Data.DebtorBankCardDS.DebtorBankCardRow = CType(CType(gridRow.SourceObject, System.Data.DataRowView).Row, OBVEVO.Data.DebtorBankCardDS.DebtorBankCardRow)
        CType(State, CardListState).CurrentCard = debtorRow

    End Sub

    ''' <summary>
    ''' Runs only while a data source is bound. It rebuilds the list of selected table rows and sets
    ''' the buttons from it: block is enabled if any selected card is Active, delete if anything is
    ''' selected, and change only for exactly one row. For example, two rows, one Active and one
    ''' not, enable block and delete, disable change and use the plural captions.
    ''' </summary>
    Private Sub CardGrid_SelectedRowsChanged(ByVal Sender As Object, ByVal e As EventArgs)
        If Not CardGrid.Grid.DataSource Is Nothing Then
            Dim Enabled As Boolean = False
            Dim selRows As New ArrayList

            Dim row As Xceed.Grid.DataRow
            For Each row In CardGrid.Grid.SelectedRows
                Dim dt As DataTable = CardGrid.Grid.DataSource
                ' The table row is the one the grid row is bound to, as in CurrentRowChanged.
                Dim tableRow As System.Data.DataRow = CType(row.SourceObject, System.Data.DataRowView).Row
                selRows.Add(tableRow)
                ' Once one Active card has been found, the status of the remaining rows is no
                ' longer checked; they are only collected.
                If Enabled = False Then
                    If tableRow("card_status") = OBVEVO.Data.BO.CardStatus.Active Then
                        Enabled = True
                    End If
                End If
            Next

            If selRows.Count > 1 Then
                btnBlockCard.Text = "Заблокировать карты"
                btnDeleteCard.Text = "Удалить карты"
            Else
                btnBlockCard.Text = "Заблокировать карту"
                btnDeleteCard.Text = "Удалить карту"
            End If
            btnBlockCard.Enabled = Enabled
            btnDeleteCard.Enabled = selRows.Count > 0
            btnChangeCardData.Enabled = selRows.Count = 1

            ' The state receives an ArrayList of bound DataRows, in the grid's selection order.
            CType(State, CardListState).SelectedRows = selRows
        End If
    End Sub

#End Region

#Region " Контекстное меню "

    ''' <summary>
    ''' Despite its name, this handles the form's KeyDown event. Ctrl+A replaces the current
    ''' selection with every data row in the grid.
    ''' </summary>
    Private Sub Grid_KeyUp(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.A AndAlso e.Modifiers = Keys.Control) Then
            With Me.CardGrid.Grid
                .SelectedRows.Clear()
                Dim userRow As Xceed.Grid.DataRow
                For Each userRow In .DataRows
                    .SelectedRows.Add(userRow)
                Next
            End With
        End If
    End Sub

#End Region

End Class
End Namespace
