' Shows and edits the sale details of one item (price, contract number, sale date) and, for some
' procedure types, the sale method and a paid flag, plus links to related account transactions.
' LoadSoldItem or LoadFromDebtor fill the controls from a data row, edits raise ContentChanged,
' ValidateSoldFields checks the input, and the properties read values back. The Enabled state of
' txtPriceSold acts as the sold switch: the other sale fields follow it and validation depends on
' it. LoadSoldItem stores the accounts and procedure id that the link handlers later open.
#Region "Imports"

Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation

#End Region

Namespace CreditorClaims
Public Class SoldItemPanel

#Region "Events"

    Public Event ContentChanged As EventHandler

#End Region

#Region "Properties"

    Public Property PriceSold() As String
        Get
            Return Me.txtPriceSold.Text
        End Get
        Set(ByVal value As String)
            Me.txtPriceSold.Text = value
        End Set
    End Property

    Public Property SoldContractNumber() As String
        Get
            Return Me.txtSoldContractNumber.Text
        End Get
        Set(ByVal value As String)
            Me.txtSoldContractNumber.Text = value
        End Set
    End Property

    Public Property SoldDate() As String
        Get
            Return Me.mtbSoldDate.Text
        End Get
        Set(ByVal value As String)
            Me.mtbSoldDate.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Reads true only when the price box is enabled and the panel is visible, but setting it
    ''' changes only the Enabled state, which the EnabledChanged handler then copies to the other
    ''' sale fields.
    ''' </summary>
    Public Property ItemSold() As Boolean
        Get
            Return Me.txtPriceSold.Enabled AndAlso Me.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.txtPriceSold.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the combo index back to the list entry; this works because the combo items are added
    ''' from the same list in the same order on Load. Returns Nothing when nothing is selected.
    ''' </summary>
    Public ReadOnly Property GetSelectedMethodImplementation() As String
        Get
            If Me.cmbMethodImplementation.SelectedIndex = -1 Then
                Return Nothing
            Else
                Return Me.methodImplementationList(Me.cmbMethodImplementation.SelectedIndex)
            End If
        End Get
    End Property

#End Region

#Region "Fields"

    Private _accounts As AccountDS
    Private _manprocId As Guid = Guid.Empty
    ''' <summary>
    ''' Overwritten by every LoadSoldItem call.
    ''' </summary>
    Private _isInstructionAccounting As Boolean = True
    ''' <summary>
    ''' Serves both as the combo contents and as the lookup table for the stored method text, so
    ''' entries must match the stored values exactly.
    ''' </summary>
    Private methodImplementationList As List(Of String) = New List(Of String) From {
        "открытые торги в форме аукциона (первоначальные)",
        "открытые торги в форме аукциона (повторные)",
        "закрытые торги в форме аукциона (первоначальные)",
        "закрытые торги в форме аукциона (повторные)",
        "открытые торги в форме конкурса (первоначальные)",
        "открытые торги в форме конкурса (повторные)",
        "закрытые торги в форме конкурса (первоначальные)",
        "закрытые торги в форме конкурса (повторные)",
        "торги посредством публичного предложения ",
        "прямой договор"}

#End Region

#Region "Methods"

    ''' <summary>
    ''' An empty id returns False without a database lookup; otherwise only the three listed
    ''' procedure types return True.
    ''' </summary>
    Private Shared Function IsInstructionAccounting(ByVal procedureId As Guid) As Boolean
        If procedureId = Guid.Empty Then
            Return False
        Else
            Dim procedureType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(procedureId, Nothing)
            Select Case procedureType
                Case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, _
                     DBCommon.ManagerProcedureType.AbsentDebtorNew, _
                     DBCommon.ManagerProcedureType.PropertyRealization
                    Return True
                Case Else
                    Return False
            End Select
        End If
    End Function

    Public Sub LoadSoldItem(ByVal row As ItemListDS.ItemListRow, ByVal accounts As AccountDS, ByVal procedureId As Guid)

        ' Decides whether the sale method combo and the paid check box are shown and filled.
        Me._isInstructionAccounting = IsInstructionAccounting(procedureId)

        Me.txtPriceSold.Enabled = DBCommon.BoolDBValue(row, "item_sold")
        Me.txtPriceSold.Text = DBCommon.StringDBValue(row, "price_sold", DBCommon.DBTypeEnum.Currency)
        ' The contract number is loaded only together with a sale date; with a null date both keep
        ' their previous text.
        If Not row.Isdate_soldNull Then
            Me.mtbSoldDate.Text = DBCommon.DateDBValue(row, "date_sold").ToShortDateString()
            Me.txtSoldContractNumber.Text = DBCommon.StringDBValue(row, "sold_contract_number", DBCommon.DBTypeEnum.String)
        End If

        Me.lblMethodImplementation.Visible = Me._isInstructionAccounting
        Me.cmbMethodImplementation.Visible = Me._isInstructionAccounting
        Me.cbPaid.Visible = Me._isInstructionAccounting

        If Me._isInstructionAccounting Then
            ' IndexOf gives -1 for text not in the list, which leaves the combo with no selection.
            ' Setting an index of 0 or more needs the items that the Load handler adds.
            Me.cmbMethodImplementation.SelectedIndex = Me.methodImplementationList.IndexOf(row.method_implementation)
            Me.cbPaid.Checked = row.is_sale_paid
        End If

        Me._manprocId = row.manproc_id
        Me._accounts = accounts
        ' Link visibility follows the number of related transactions: none hides all, one shows
        ' only the income link, two or more show the label and income link.
        If Me._accounts.AccountTransaction.Count = 0 Then
            Me.lblRelatedRecords.Visible = False
            Me.lnkIncome.Visible = False
            Me.lnkTransfer.Visible = False
        Else
            If Me._accounts.AccountTransaction.Count = 1 Then
                Me.lblRelatedRecords.Visible = False
                Me.lnkIncome.Visible = True
                Me.lnkIncome.Text = "Связанный доход"
                Me.lnkTransfer.Visible = False
            Else
                Me.lblRelatedRecords.Visible = True
                Me.lnkIncome.Visible = True
                ' For example, three rows with two of type 3 show the transfer link with the first
                ' text; if not, exactly two rows of type 1 give the second text, and otherwise the
                ' transfer link keeps its current visibility.
                If Me._accounts.AccountTransaction.Where(Function(transaction As AccountDS.AccountTransactionRow) transaction.transaction_type = 3).Count = 2 Then
                    Me.lnkTransfer.Visible = True
                    Me.lnkTransfer.Text = "Перенос задатка"
                Else
                    If Me._accounts.AccountTransaction.Where(Function(transaction As AccountDS.AccountTransactionRow) transaction.transaction_type = 1).Count = 2 Then
                        Me.lnkTransfer.Visible = True
                        Me.lnkTransfer.Text = "Поступление задатка"
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills only the price and sale fields; the method combo, paid flag and links stay as they
    ''' were.
    ''' </summary>
    Public Sub LoadFromDebtor(ByVal row As DeptorsDebtDS.DeptorsDebtRow)
        Me.txtPriceSold.Enabled = DBCommon.BoolDBValue(row, "item_sold")
        Me.txtPriceSold.Text = DBCommon.StringDBValue(row, "price_sold", DBCommon.DBTypeEnum.Currency)
        If Not row.Isdate_soldNull Then
            Me.mtbSoldDate.Text = DBCommon.DateDBValue(row, "date_sold").ToShortDateString()
            Me.txtSoldContractNumber.Text = DBCommon.StringDBValue(row, "sold_contract_number", DBCommon.DBTypeEnum.String)
        End If
    End Sub

    ''' <summary>
    ''' Writing the zero amount into a blank price box raises TextChanged again, so the handler runs
    ''' a second time with non-blank text and ContentChanged is raised twice.
    ''' </summary>
    Private Sub HandleAmountChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged, txtPriceSold.TextChanged, txtSoldContractNumber.TextChanged, mtbSoldDate.TextChanged
        If Me.txtPriceSold.Text.Trim() = "" Then
            Me.txtPriceSold.Text = Util.FormatCurrency(0.0)
        End If
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Sale fields are validated only when the price box is enabled; the date is required and must
    ''' parse, and the price must be at least 0.01. Otherwise the fields are marked valid so earlier
    ''' errors are cleared.
    ''' </summary>
    Public Sub ValidateSoldFields(ByVal context As ValidationContext)
        If Me.txtPriceSold.Enabled Then
            context.ValidateRequired(Me.mtbSoldDate)
            context.ValidateDate(Me.mtbSoldDate, False)
            context.ValidateRequired(Me.txtSoldContractNumber, -1, False)
            context.ValidateCurrency(Me.txtPriceSold, 0.01, Double.MaxValue)
        Else
            context.MarkValid(Me.mtbSoldDate)
            context.MarkValid(Me.txtSoldContractNumber)
            context.MarkValid(Me.txtPriceSold)
        End If
    End Sub

    ''' <summary>
    ''' BeginInvoke defers the caret move until the pending Enter or Click processing has finished,
    ''' so the caret ends up at the start of the blank pattern.
    ''' </summary>
    Private Sub blankTextSelect(sender As MaskedTextBox, e As EventArgs) Handles mtbSoldDate.Enter, mtbSoldDate.Click
        If sender.Text = "  .  ." Then
            Me.BeginInvoke(New MethodInvoker(Sub() sender.Select(0, 0)))
        End If
    End Sub

    Private Sub HandleAmountLinkLabel(ByVal sender As Object, ByVal e As EventArgs) Handles txtPriceSold.Click
        Me.txtPriceSold.SelectAll()
    End Sub

    ''' <summary>
    ''' Opens the first transaction row, which exists whenever this link is visible.
    ''' </summary>
    Private Sub HandleLink(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkIncome.LinkClicked
        Dim manprocId As Guid = Me._manprocId
        Dim transactionId As Guid = Me._accounts.AccountTransaction(0).transaction_id
        Dim accountId As Guid = Me._accounts.AccountTransaction(0).account_id
        Dim transactionType As Integer = Me._accounts.AccountTransaction(0).transaction_type

        Dim transactionForm As New AccountTransactionForm(manprocId, transactionId, accountId, CType(transactionType, DBCommon.AccountingTypeEnum), False, False, False, False, Nothing, New Guid(), True, Nothing, Nothing, Nothing, False)
        transactionForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens the second transaction row; the link is shown only when there are at least two rows.
    ''' </summary>
    Private Sub HandleTransferLabel(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkTransfer.LinkClicked
        Dim manprocId As Guid = Me._manprocId
        Dim transactionId As Guid = Me._accounts.AccountTransaction(1).transaction_id
        Dim accountId As Guid = Me._accounts.AccountTransaction(1).account_id
        Dim transactionType As Integer = Me._accounts.AccountTransaction(1).transaction_type

        Dim transactionForm As New AccountTransactionForm(manprocId, transactionId, accountId, CType(transactionType, DBCommon.AccountingTypeEnum), False, False, False, False, Nothing, New Guid(), True, Nothing, Nothing, Nothing, False)
        transactionForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Keeps the contract number, the masked date and the date picker enabled exactly when the
    ''' price box is.
    ''' </summary>
    Private Sub cbPaid_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtPriceSold.EnabledChanged
        Me.txtSoldContractNumber.Enabled = Me.txtPriceSold.Enabled
        Me.mtbSoldDate.Enabled = Me.txtPriceSold.Enabled
        Me.dtpSoldDate.Enabled = Me.txtPriceSold.Enabled
    End Sub

    Private Sub SoldItemPanel_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.cmbMethodImplementation.Items.AddRange(Me.methodImplementationList.ToArray())
    End Sub

#End Region

#Region "Constructors"

    Public Sub New()

        Me.InitializeComponent()

        ' Reports a screen view under the panel's Text after the designer controls are built.
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

#End Region

End Class
End Namespace
