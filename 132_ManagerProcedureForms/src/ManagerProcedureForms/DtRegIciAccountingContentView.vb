' Provides the base for registry grid sections that run on the shared accounting controller, and
' adds a prompt for correcting a pledge bank account. Derived classes supply the default groups
' and columns, reload the registry data, and handle the grid's row-adding and group-added events.
' InitView connects those two handlers to the grid. BuildView runs the base build and then calls
' ReloadRegistry. ViewCommandNames holds string names for two view commands.
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Partial Public MustInherit Class RegistryContentView
    Inherits GridSectionControl

    Private _needAutoCompleteCondition As Boolean = True

    ''' <summary>
    ''' Derived registries must implement all five members. The DefaultGroups and DefaultColumns
    ''' properties forward to the two functions on every read, and the two subs become grid event
    ''' handlers in InitView.
    ''' </summary>
    Protected MustOverride Function GetDefaultGroups() As IList
    Protected MustOverride Function GetDefaultColumns() As IList
    Protected MustOverride Sub ReloadRegistry()
    Protected MustOverride Sub OnAddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
    Protected MustOverride Sub OnGroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)

    Public Sub New()
        IsShowInstruction = True
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' AddHandler adds a subscription each time it runs, so calling InitView more than once would
    ''' make each grid event reach the derived handler more than once.
    ''' </summary>
    Protected Overrides Sub InitView()
        MyBase.InitView()
        AddHandler ContentViewGrid.Grid.AddingDataRow, AddressOf OnAddingDataRow
        AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf OnGroupAdded
    End Sub

    ''' <summary>
    ''' The getter always returns the shared AccountingControllerInstance. A value that is set is
    ''' passed to the base property and does not change what this getter returns.
    ''' </summary>
    Public Overrides Property Controller As IController
        Get
            Return AccountingController.AccountingControllerInstance
        End Get
        Set(value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Public Overrides ReadOnly Property DefaultGroups As IList
        Get
            Return GetDefaultGroups()
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As IList
        Get
            Return GetDefaultColumns()
        End Get
    End Property

    ''' <summary>
    ''' ReloadRegistry runs after every base build, including sort-triggered ones. fromCustomSort is
    ''' only passed on to the base.
    ''' </summary>
    Public Overrides Sub BuildView(ByVal fromCustomSort As Boolean)
        MyBase.BuildView(fromCustomSort)
        ReloadRegistry()
    End Sub

    ''' <summary>
    ''' This does nothing unless a debtor is selected, exactly one contact matches the fixed name
    ''' search, and that debtor has exactly one account with that contact. For example, two matching
    ''' contacts, or no account for the debtor, means no prompt appears.
    ''' </summary>
    Public Sub OfferPledgeAccountCorrection()
        If AMAState.DebtorID <> Nothing AndAlso AMAState.DebtorID <> Guid.Empty Then
            Dim contacts As ContactDS = BO.ContactBO.FindContactByString("НЕИЗВЕСТНЫЙ БАНК", False)
            Dim contactRow As ContactDS.ContactRow = Nothing

            If contacts.Contact.Count = 1 Then
                contactRow = contacts.Contact(0)
            End If

            If contactRow IsNot Nothing Then
                Dim DeptorAccount As DeptorAccountDS = BO.DeptorAccountBO.GetByDeptorIdAndAccountContactId(AMAState.DebtorID, contactRow.contact_id)

                Dim DeptorAccountRow As DeptorAccountDS.DeptorAccountRow = Nothing

                If DeptorAccount.DeptorAccount.Count = 1 Then
                    DeptorAccountRow = DeptorAccount.DeptorAccount(0)
                End If

                If DeptorAccountRow IsNot Nothing Then
                    ' The prompt shows the contact's last name and the account number. Only a Yes
                    ' answer opens the account form as a modal dialog.
                    If MessageBox.Show(String.Format(Space(35) & "ВНИМАНИЕ!" & vbNewLine & vbNewLine & _
                                                     "Обнаружены движения денежных средств по Учетной группе Залоговый без указания банковского счета." & vbNewLine & vbNewLine & _
                                                     "Мы отнесли эти операции на банковский счет {0} р/с {1}" & vbNewLine & vbNewLine & _
                                                     "Указать верный счёт?" & vbNewLine, contactRow.lastname, _
                                                     DeptorAccountRow.account), "Добавление Залогового счета", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Dim accountBridge As New DebtorAccountBridge
                        ' The form gets the same DeptorAccount dataset that was just loaded, along
                        ' with the current procedure, debtor and user, and starts on the bank
                        ' account built from the found row.
                        Dim debtorAccount = New FormDebtorAccount(LicenseManager2.CurrentLicense.license_id, Global.CreditorClaims.WorkspaceState.MaxSupportDate, accountBridge, DeptorAccount, AMAState.ManProcId, DeptorAccountRow.deptor_id, Global.CreditorClaims.WorkspaceState.CurrentUser.Id, False, False, False) With {.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(DeptorAccountRow)}
                        debtorAccount.ShowDialog()
                    End If
                End If
            End If
        End If
    End Sub
End Class

Public NotInheritable Class ViewCommandNames
    Public Const OpenSummaryFiltersCommand As String = "OpenFormAccountSummaryFiltersDialog"
    Public Const HighlightFirstRowCommand As String = "HighlightFirstGridRow"
End Class
End Namespace
