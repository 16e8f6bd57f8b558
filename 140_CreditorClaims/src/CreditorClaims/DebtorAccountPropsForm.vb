' A dialog for viewing and editing the AccountGroup2 passed to the constructor. The constructor
' first makes sure the controller's DebtorAccounts list exists. It then binds four text boxes to
' controller properties through one BindingSource and builds the accounts grid over that same
' list. Text box edits are written back into the controller as they happen, so the OK button only
' sets the result and closes.
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI.Helpers

Namespace CreditorClaims
Public Class DebtorAccountPropsForm

    '#Region " Поля "

    Private ctlr As AccountGroup2
    Private TextBoxBinding As BindingSource

    '#End Region

    ' *****************************************************************************************************************

    '#Region " Конструктор "

    Public Sub New(controller As AccountGroup2)
        MyBase.New()

        Me.InitializeComponent()

        Me.ctlr = controller

        ' Nothing is replaced by an empty list held by the controller itself, so the grid set up
        ' later always receives a list to show.
        If Not Me.ctlr.DebtorAccounts Is Nothing Then
        Else
            Me.ctlr.DebtorAccounts = New List(Of DebtorAccountEntry)
        End If

        Me.DataBind()
        Me.InitializeObjects()
    End Sub

    '#End Region

    ' *****************************************************************************************************************

    '#Region " Инициализация "

    Private Sub InitializeObjects()
        ' The handler is attached before SetUpGrid fills the grid, so rows created from the
        ' existing list are styled too.
        AddHandler Me.debtorAccountsGrid.Grid.AddingDataRow, New Xceed.Grid.AddingDataRowEventHandler(AddressOf debtorAccountsGrid_AddingDataRow)
        Dim gridSettings As New USettings.GridSettings("DebtorAccountsGrid", "", "", True)
        GridHelper.MakeColumn(gridSettings, "BankName", "Банк", 100, True)
        GridHelper.MakeColumn(gridSettings, "DebtorAccount", "Банковский счёт", 100, True)
        GridHelper.MakeMoneyColumn(gridSettings, "Summ", "Сумма", 100, True)
        GridHelper.MakeDateColumn(gridSettings, "DateOpen", "Дата", 100, True)
        GridHelper.MakeColumn(gridSettings, "Note", "Основание", 100, True)
        GridHelper.SetUpGrid(debtorAccountsGrid.Grid, gridSettings, Me.ctlr.DebtorAccounts)
        ' Looks the column up by the "Summ" key made above, so it must run after SetUpGrid has
        ' created the columns.
        debtorAccountsGrid.Grid.Columns("Summ").CellViewer = New CenteredTextRow
    End Sub

    Private Sub DataBind()
        TextBoxBinding = New BindingSource()
        TextBoxBinding.DataSource = Me.ctlr
        ' With OnPropertyChanged, each parseable edit reaches the controller immediately rather
        ' than on leaving the field, so closing without OK does not undo it.
        txtProcBeginDate.DataBindings.Add("Text", TextBoxBinding, "ProcedureBeginDate", True, DataSourceUpdateMode.OnPropertyChanged)
        txtAccountName.DataBindings.Add("Text", TextBoxBinding, "AccountGroupName", True, DataSourceUpdateMode.OnPropertyChanged)
        txtSaldo.DataBindings.Add("Text", TextBoxBinding, "BeginningSaldo", True, DataSourceUpdateMode.OnPropertyChanged)
        txtMainAccount.DataBindings.Add("Text", TextBoxBinding, "MainAccount", True, DataSourceUpdateMode.OnPropertyChanged)
    End Sub

    '#End Region

    ' *****************************************************************************************************************

    '#Region " Grid Events "

    Private Sub debtorAccountsGrid_AddingDataRow(sender As Object, e As Xceed.Grid.AddingDataRowEventArgs)
        Dim dataRowCells As Xceed.Grid.CellCollection = (CType(e.DataRow, Xceed.Grid.CellRow)).Cells
        ' Runs once per added row, giving every Note cell blue, underlined text.
        dataRowCells("Note").ForeColor = System.Drawing.Color.FromArgb(&H0, &H0, &HFF)
        dataRowCells("Note").Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Underline)
    End Sub

    '#End Region

    '*******************************************************************************************************************

    '#Region " Button Event "

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    '#End Region

End Class
End Namespace
