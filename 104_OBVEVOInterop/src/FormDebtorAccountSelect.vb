' Lets the user pick two of a debtor's bank accounts for a proceeding: one for deposits and one
' for transferring the remaining balance. On Load the accounts for _manProcId are read once, and
' FillComboBoxes then fills both combo boxes from PrepareItemList and preselects an account by
' account_type. The selection handler keeps the public fields _markingDebtorAccount and
' _debtorAccountForRest in step with each combo box, so the caller reads them after the form
' closes.
Imports OBVEVO.Data

Namespace OBVEVO.Interop
Public Class FormDebtorAccountSelect
    Private _manProcId As Guid

    ''' <summary>
    ''' Written only by cmbChanged; Nothing when the deposit combo box has no selected item.
    ''' </summary>
    Public _markingDebtorAccount As DeptorAccountDS.DeptorAccountRow
    Public _debtorAccountForRest As DeptorAccountDS.DeptorAccountRow

    ''' <summary>
    ''' Набор данных с банковскими счетами должника
    ''' </summary>
    Private _deptorAccoutDS As DeptorAccountDS

    Public Sub New(manProcId As Guid)
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова процедуры InitializeComponent().
        _manProcId = manProcId
    End Sub

    Private Sub FormDebtorAccountSelect_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Must run before FillComboBoxes, because PrepareItemList filters this dataset.
        _deptorAccoutDS = BO.DeptorAccountBO.GetByManprocIdWithContactInfo(_manProcId)

        FillComboBoxes(cmbMakingDebtorAccount)
        FillComboBoxes(cmbDebtorAccountForRest)
    End Sub

    Private Sub FillComboBoxes(comboBox As ComboBox)

        comboBox.DataSource = Nothing

        Dim itemSource = PrepareItemList(comboBox)
        comboBox.DataSource = itemSource

        ' If no account matches, the index stays -1, which leaves the combo box with no selection.
        Dim selectedIndex As Integer = -1

        If comboBox Is cmbMakingDebtorAccount Then
            'Для комбобокса, в котором выбирается счет для задатков, ищем счет задатков
            selectedIndex =
                itemSource.FindIndex(
                    Function(i) i.DebtorAccount.account_type = 2)
        Else
            'Для комбобокса, в котором выбирается счет для перевода остатка, ищем счет залогов, а если его нет - основной счет
            selectedIndex =
                itemSource.FindIndex(
                    Function(i) i.DebtorAccount.account_type = 3)

            ' Fallback order: with accounts of types 1 and 3, type 3 is chosen. With only type 1,
            ' type 1 is chosen. With neither, nothing is selected.
            If selectedIndex = -1 Then
                selectedIndex =
                    itemSource.FindIndex(
                        Function(i) i.DebtorAccount.account_type = 1)
            End If

        End If

        ' A change of index raises SelectedIndexChanged, so cmbChanged also records this
        ' preselection in the public fields.
        comboBox.SelectedIndex = selectedIndex

    End Sub


    Private Function PrepareItemList(comboBox As ComboBox) As List(Of DebtorAccountItem)

        Dim result As New List(Of DebtorAccountItem)

        'Перебираем открытые и незаблокированные счета из DS должника, для остатка суммы - без счета задатков
        Dim accounts As EnumerableRowCollection
        ' Both lists drop closed and blocked accounts. The balance list also drops type 2, so the
        ' deposit account can never be chosen for the remainder.
        If comboBox Is cmbMakingDebtorAccount Then

            accounts =
                _deptorAccoutDS.DeptorAccount.Where(Function(i) Not i.is_close AndAlso
                                                                Not i.is_blocked)
        Else

            accounts =
                _deptorAccoutDS.DeptorAccount.Where(Function(i) i.account_type <> 2 AndAlso
                                                                Not i.is_close AndAlso
                                                                Not i.is_blocked)
        End If

        For Each deptorAccount As DeptorAccountDS.DeptorAccountRow In accounts
            result.Add(New DebtorAccountItem(deptorAccount))
        Next

        Return result

    End Function

    ''' <summary>
    ''' The sender parameter is typed as ComboBox directly, since both handled events come from
    ''' combo boxes.
    ''' </summary>
    Private Sub cmbChanged(comboBox As ComboBox, e As EventArgs) Handles cmbMakingDebtorAccount.SelectedIndexChanged, cmbDebtorAccountForRest.SelectedIndexChanged

        If comboBox Is cmbMakingDebtorAccount Then
            _markingDebtorAccount = If(comboBox.SelectedItem IsNot Nothing, CType(comboBox.SelectedItem, DebtorAccountItem).DebtorAccount, Nothing)
        Else
            _debtorAccountForRest = If(comboBox.SelectedItem IsNot Nothing, CType(comboBox.SelectedItem, DebtorAccountItem).DebtorAccount, Nothing)
        End If

    End Sub

    Private Class DebtorAccountItem

        Public Property DebtorAccount As DeptorAccountDS.DeptorAccountRow

        ''' <summary>
        ''' When bank_fullname is empty, the first contact row for account_contact_id fills it in.
        ''' This writes to the shared dataset row itself, not to a copy.
        ''' </summary>
        Public Sub New(debtorAccountRow As DeptorAccountDS.DeptorAccountRow)
            Me.DebtorAccount = debtorAccountRow
            If Me.DebtorAccount IsNot Nothing Then
                If String.IsNullOrEmpty(Me.DebtorAccount.bank_fullname) Then
                    Dim contact As ContactDS.ContactRow = BO.ContactBO.GetById(Me.DebtorAccount.account_contact_id, Nothing, Nothing).Contact(0)
                    Me.DebtorAccount.bank_fullname = contact.ContactFullName
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the display text as name, account and purpose; type 2 shows as "{bank_fullname} -
        ''' {account} (Задатки)", and unknown types get "(Без назначения)".
        ''' </summary>
        Public Overrides Function ToString() As String
            If Me.DebtorAccount Is Nothing Then Return String.Format("")
            Dim accountStr As String = "{0} - {1}"
            Select Case Me.DebtorAccount.account_type
                Case 1 : accountStr = accountStr & " (Основной)"
                Case 2 : accountStr = accountStr & " (Задатки)"
                Case 3 : accountStr = accountStr & " (Залоги)"
                Case Else : accountStr = accountStr & " (Без назначения)"
            End Select
            Return String.Format(accountStr, Me.DebtorAccount.bank_fullname, Me.DebtorAccount.account)
        End Function

    End Class
End Class
End Namespace
