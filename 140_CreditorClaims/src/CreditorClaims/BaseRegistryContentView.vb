' Abstract grid view that registry screens build on. The constructor creates six bold or plain
' total labels and shows the bottom body panel. InitView routes the grid's AddingDataRow and
' GroupAdded events to abstract handlers. LoadInterface lets the base load finish before the
' subclass's ApplyDefaultState runs. Subclasses also supply the default groups and columns.
' PromptAddPledgeAccount is a separate entry point that offers to open the debtor bank-account
' form for the current debtor.
Imports OBVEVO.UIBase
Imports Xceed.Grid
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports OBVEVO.Data
Namespace CreditorClaims
Public MustInherit Class BaseRegistryContentView
    Inherits ExtGridControl

#Region "Начальная настройка грида"
    Friend WithEvents ltotal1 As Label, ltotal2 As Label, ltotal3 As Label, ltotal4 As Label, ltotal5 As Label, ltotal6 As Label
    Private m_isFirstLoad As Boolean = True

    Protected Overrides Sub InitView()
        MyBase.InitView()

        ' Subscribed here rather than in the constructor so that the grid built by the base
        ' InitView exists; each added row and group goes to the subclass override.
        AddHandler Me.ContentViewGrid.Grid.AddingDataRow, AddressOf OnAddingDataRow
        AddHandler Me.ContentViewGrid.Grid.GroupAdded, AddressOf OnGroupAdded
    End Sub

    Public Sub New()
        MyBase.New()
        ' Set before InitComponent, so the flag is already in place while the labels are built.
        IsShowInstruction = True
        InitComponent()
    End Sub

    ''' <summary>
    ''' ltotal1 and ltotal6 are bold and frame the sum: ltotal1 is the fixed prefix and ltotal5 the
    ''' equals sign. ltotal2 to ltotal4 and ltotal6 start with no text, to be filled elsewhere. With
    ''' DockStyle.Left and AutoSize each label takes the width of its own text.
    ''' </summary>
    Private Sub InitComponent()
        ltotal1 = New Label()
        ltotal2 = New Label()
        ltotal3 = New Label()
        ltotal4 = New Label()
        ltotal5 = New Label()
        ltotal6 = New Label()

        Me.pnlBodyBottom.Visible = True

        ltotal1.Name = "ltotal1"
        ltotal1.Dock = DockStyle.Left
        ltotal1.AutoSize = True
        ltotal1.Font = New Drawing.Font("Segoe UI", 13.25!, FontStyle.Bold)
        ltotal1.TextAlign = Drawing.ContentAlignment.BottomLeft
        ltotal1.Text = "Итого: "

        ltotal2.Name = "ltotal1"
        ltotal2.Dock = DockStyle.Left
        ltotal2.AutoSize = True
        ltotal2.Font = New Drawing.Font("Segoe UI", 13.25!)
        ltotal2.TextAlign = Drawing.ContentAlignment.BottomLeft

        ltotal3.Name = "ltotal1"
        ltotal3.Dock = DockStyle.Left
        ltotal3.AutoSize = True
        ltotal3.Font = New Drawing.Font("Segoe UI", 13.25!)
        ltotal3.TextAlign = Drawing.ContentAlignment.BottomLeft

        ltotal4.Name = "ltotal1"
        ltotal4.Dock = DockStyle.Left
        ltotal4.AutoSize = True
        ltotal4.Font = New Drawing.Font("Segoe UI", 13.25!)
        ltotal4.TextAlign = Drawing.ContentAlignment.BottomLeft

        ltotal5.Name = "ltotal5"
        ltotal5.Dock = DockStyle.Left
        ltotal5.AutoSize = True
        ltotal5.Font = New Drawing.Font("Segoe UI", 13.25!)
        ltotal5.TextAlign = Drawing.ContentAlignment.BottomLeft
        ltotal5.Text = "="

        ltotal6.Name = "ltotal6"
        ltotal6.Dock = DockStyle.Left
        ltotal6.AutoSize = True
        ltotal6.Font = New Drawing.Font("Segoe UI", 13.25!, FontStyle.Bold)
        ltotal6.TextAlign = Drawing.ContentAlignment.BottomLeft

        Me.Name = "BaseRegistryContentView"
    End Sub
#End Region

    ''' <summary>
    ''' Reading always yields the shared AccountingController instance, whatever was assigned. The
    ''' setter only forwards the value to the base.
    ''' </summary>
    Public Overrides Property Controller() As IController
        Get
            Return AccountingController.AccountingControllerInstance
        End Get
        Set(ByVal Value As OBVEVO.UIBase.IController)
            MyBase.Controller = Value
        End Set
    End Property

#Region "Частные настройки"

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return GetDefaultGroups()
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return GetDefaultColumns()
        End Get
    End Property

    ''' <summary>
    ''' The base loads the interface first, so the subclass's default state is applied on top of it
    ''' and is not overwritten by it.
    ''' </summary>
    Public Overrides Sub LoadInterface(ByVal PrintState As Boolean)
        MyBase.LoadInterface(PrintState)
        ApplyDefaultState()
    End Sub

    Protected MustOverride Function GetDefaultGroups() As System.Collections.IList
    Protected MustOverride Function GetDefaultColumns() As System.Collections.IList
    Protected MustOverride Sub ApplyDefaultState()
    Protected MustOverride Sub OnAddingDataRow(ByVal sender As Object, ByVal e As AddingDataRowEventArgs)
    Protected MustOverride Sub OnGroupAdded(ByVal sender As Object, ByVal e As GroupAddedEventArgs)

    Public Sub PromptAddPledgeAccount()
        ' Checks against both Nothing and Guid.Empty, so a debtor that is not set leaves the
        ' method with no query and no prompt.
        If (Not AMAState.DebtorID = Nothing) AndAlso (Not AMAState.DebtorID = System.Guid.Empty) Then
            Dim accountingContactDS = OBVEVO.Data.BO.ContactBO.FindContactByString("НЕИЗВЕСТНЫЙ БАНК", False)
            Dim contactRow As OBVEVO.Data.ContactDS.ContactRow = Nothing

            ' Exactly one contact match is required. No match or several matches leave contactRow
            ' as Nothing, and the method ends silently.
            If (accountingContactDS.Contact.Count = 1) Then
                contactRow = accountingContactDS.Contact(0)
            End If

            If Not contactRow Is Nothing Then
                Dim dsDeptorAccount = OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorIdAndAccountContactId(AMAState.DebtorID, contactRow.contact_id)
                Dim dsDeptorAccountRow As DeptorAccountDS.DeptorAccountRow = Nothing

                ' The same exactly-one rule applies to the debtor's account at that contact;
                ' otherwise nothing is shown.
                If (dsDeptorAccount.DeptorAccount.Count = 1) Then
                    dsDeptorAccountRow = dsDeptorAccount.DeptorAccount(0)
                End If

                ' AndAlso keeps the message box from being built unless the row exists, because
                ' its text reads dsDeptorAccountRow.account. Space(35) pads the heading line. {0}
                ' receives the contact's lastname and {1} the account number.
                If ((Not dsDeptorAccountRow Is Nothing) AndAlso (MessageBox.Show(String.Format(Space(35) + "ВНИМАНИЕ!" + vbCrLf + vbCrLf +
                                                                                "Обнаружены движения денежных средств по Учетной группе Залоговый без указания банковского счета." + vbCrLf + vbCrLf +
                                                                                "Мы отнесли эти операции на банковский счет {0} р/с {1}" + vbCrLf + vbCrLf +
                                                                                "Указать верный счёт?" + vbCrLf,
                                                                                contactRow.lastname,
                                                                                dsDeptorAccountRow.account), "Добавление Залогового счета", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes)) Then

                    Dim dAcount = New DebtorAccountBridge()
                    ' The form works on the same dataset the row came from, together with the
                    ' current license, support date, procedure, debtor and user.
                    Dim debtorAccountForm As GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount = New GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount(LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate, dAcount, dsDeptorAccount, AMAState.ManProcId, dsDeptorAccountRow.deptor_id, WorkspaceState.CurrentUser.Id, False, False, False)
                    debtorAccountForm.DebtorBankAccount = GARTARO.Data.CS.Debtor.Model.DebtorAccountHelper.GetDebtorBankAccount(dsDeptorAccountRow)
                    Call debtorAccountForm.ShowDialog()
                    ' A form shown with ShowDialog is not disposed when it closes, so it is
                    ' disposed explicitly here.
                    debtorAccountForm.Dispose()
                End If
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
