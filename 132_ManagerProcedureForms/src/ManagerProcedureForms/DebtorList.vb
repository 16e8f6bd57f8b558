' Lists a manager's debtors, split into one category string versus all other categories, and
' creates debtors by hand or from an analytics search result. The category passed to the
' constructor decides the title, whether analytics search is on, and which query LoadData runs.
' Both ways of creating a debtor check the host's debtor limit first. The analytics way builds and
' saves a DeptorDS row in GetDeptor and opens DebtorForm when fields are missing or editing is
' forced. Deleting a debtor is refused while any manager procedure still refers to it.
Imports OBVEVO.Common.CS.UI.Grids
Imports Xceed.Grid
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Forms
Imports OBVEVO.Analytics.Serialization

Namespace ManagerProcedureForms
Public Class DebtorList
    Inherits LookupFilterBase
    ''' <summary>
    ''' Set once by the constructor. _deptorId is passed on to every DebtorForm opened from here,
    ''' and _managerId goes to the list queries.
    ''' </summary>
    Private _deptorId, _managerId As Guid
    Private _category As String

    Public Sub New(deptorId As Guid, managerId As Guid, category As String)
        ' Only the exact string "Физическое лицо" takes the first branch; any other value, Nothing
        ' included, takes the second.
        If category = "Физическое лицо" Then

            Me.Title = "Гражданин"
            Me.Analytics.SearchInAnalytics = False
        Else

            Me.Title = "Предприятия"
            Me.Analytics.SearchInAnalytics = True
        End If

        Columns = New ColumnInfo() {
                            New ColumnInfo("name", "Наименование", 100, True, True, GridColumnTypes.String, SortDirection.Ascending, 0),
                            New ColumnInfo("inn"),
                            New ColumnInfo("ogrn"),
                            New ColumnInfo("a_address"),
                            New ColumnInfo("city"),
                            New ColumnInfo("region1"),
                            New ColumnInfo("post_index"),
                            New ColumnInfo("a_address2"),
                            New ColumnInfo("city2"),
                            New ColumnInfo("post_index2"),
                            New ColumnInfo("region2")}
        Me._managerId = managerId
        _deptorId = deptorId
        IsCreateNewObject = True
        _category = category
    End Sub

    Public Overrides Function LoadData() As DataTable
        ' The same category test picks the query: either that category alone, or every category
        ' except it.
        If _category = "Физическое лицо" Then
            Return DeptorBO.GetListButProcedureByCategory(_managerId, _deptorId, _category).Deptor
        Else
            Return DeptorBO.GetListButProcedureByNotIncludingСategory(_managerId, _deptorId, "Физическое лицо").Deptor
        End If

    End Function

    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form

        ' A MaxDeptors above zero enforces the licensed debtor count. A missing license state or
        ' a zero limit means no limit. For example, with a limit of 5, creation is allowed while
        ' the manager has 0 to 4 debtors.
        If Launcher.Host IsNot Nothing AndAlso Launcher.Host.MaxDebtors > 0 Then

            Dim deptor = DeptorBO.GetByManagerId(WorkspaceState.CurrentManagerId, True)
            If deptor.Deptor.Count < Launcher.Host.MaxDebtors Then

                Dim f As New AddDeptorForm(WorkspaceState.CurrentManagerId, deptor.Deptor.Count)
                ' Returns Nothing when the add dialog is cancelled. The debtor it created goes to
                ' the editor.
                If (f.ShowDialog() = DialogResult.OK) Then
                    Return New DebtorForm(WorkspaceState.CurrentManagerId, f._createdDeptorId, _deptorId)
                End If

            Else
                LicenseManager3.ShowDebtorLimitReached(Nothing)
                Return Nothing
            End If
        Else

            ' Without a limit, the editor opens directly with empty ids instead of going through
            ' AddDeptorForm.
            Return New DebtorForm(Guid.Empty, Guid.Empty, _deptorId)

        End If
        Return Nothing
    End Function

    Public Overrides Function CreateDialogNewObjectOfAnalytics(contactLite As ContactLite, forceEdit As Boolean,
                                                               Optional ByVal showEditor As Boolean = True) As System.Data.DataRow

        ' The manager's debtor set is loaded before the limit check because GetDeptor adds the new
        ' row to this same dataset and saves it. The limit rule is the same as in
        ' CreateDialogNewObject.
        Dim deptor = DeptorBO.GetByManagerId(WorkspaceState.CurrentManagerId, True)
        If Launcher.Host IsNot Nothing AndAlso Launcher.Host.MaxDebtors > 0 Then
            If deptor.Deptor.Count < (Launcher.Host.MaxDebtors) Then

                Return GetDeptor(contactLite, deptor, forceEdit, showEditor)

            Else
                LicenseManager3.ShowDebtorLimitReached(Nothing)
                Return Nothing
            End If
        Else
            Return GetDeptor(contactLite, deptor, forceEdit, showEditor)
        End If
    End Function

    ''' <summary>
    ''' Builds a debtor row from the resolved contact, decides whether the editor is needed, saves
    ''' the row, and deletes it again if the editor is cancelled. Returns Nothing when the contact
    ''' does not resolve.
    ''' </summary>
    Private Function GetDeptor(contactLite As ContactLite, deptor As DeptorDS, forceEdit As Boolean,
                               showEditor As Boolean) As System.Data.DataRow
        Dim contact As ContactFull = ResolveContact(contactLite)
        If Not IsNothing(contact) Then
            Dim row As DeptorDS.DeptorRow = deptor.Deptor.NewDeptorRow()
            row.manager_id = _managerId
            row.deptor_id = Guid.NewGuid()
            row.inn = contact.inn
            row.name = contact.stitle
            row.fullname = contact.title
            row.ogrn = contact.ogrn

            ' inn, stitle and title are required; if any is empty, the editor opens when
            ' showEditor allows it.
            Dim isEmptyRequireFields As Boolean = String.IsNullOrEmpty(row.inn) Or String.IsNullOrEmpty(row.name) Or String.IsNullOrEmpty(row.fullname)
            ' A missing fio leaves the manager name blank with type 1, and also requires editing.
            If contact.fio Is Nothing Or String.IsNullOrEmpty(contact.fio) Then
                row.manager_type = 1
                row.manager_firstname = String.Empty
                row.manager_middlename = String.Empty
                row.manager_lastname = String.Empty
                isEmptyRequireFields = True
            Else
                ' fio is split on single spaces, and exactly three parts fill last, first and
                ' middle name in that order: "A B C" gives last A, first B, middle C. "A B" stores
                ' type 2 with the whole string as lastname. "A  B" with a doubled space yields
                ' three parts with an empty first name, so it requires editing.
                Dim FIO = contact.fio.Split(" ".ToCharArray)

                If FIO.Count = 3 Then
                    row.manager_type = 1
                    row.manager_firstname = FIO(1)
                    row.manager_middlename = FIO(2)
                    row.manager_lastname = FIO(0)
                    ' This adds to the earlier required-field result, so the name parts
                    ' and the required fields decide it in this branch.
                    isEmptyRequireFields = isEmptyRequireFields OrElse String.IsNullOrEmpty(FIO(1)) OrElse String.IsNullOrEmpty(FIO(0))
                Else
                    row.manager_type = 2
                    row.manager_lastname = contact.fio
                End If
            End If
            ' A kpp of 1 to 6 characters is cleared; other values are copied.
            If Not String.IsNullOrEmpty(contact.kpp) AndAlso contact.kpp.Length < 7 Then
                row.kpp = String.Empty
            Else
                row.kpp = contact.kpp
            End If
            row.okpo = contact.okpo
            Dim str As String
            ' okved entries are appended in list order with no separator between them.
            If Not IsNothing(contact.okved) Then
                For Each str In contact.okved
                    row.okved = row.okved + str
                Next
            End If

            SplitAddresses(contact, row.post_index, row.region1, row.city, row.a_address, row.post_index2, row.region2, row.city2, row.a_address2)

            row.phone = contact.phone
            row.fax = contact.fax

            ' The stored manager id is the current workspace manager, replacing the value set when
            ' the row was created.
            row.manager_id = WorkspaceState.CurrentManagerId
            deptor.Deptor.AddDeptorRow(row)

            DeptorBO.Create(deptor, Nothing)

            ' forceEdit can only add the editor, never suppress it.
            If forceEdit Then
                isEmptyRequireFields = forceEdit
            End If

            ' The debtor is already saved, so cancelling the editor deletes it and returns
            ' Nothing; OK returns the row.
            If showEditor AndAlso isEmptyRequireFields Then
                Dim deptorFolder As New DebtorForm(WorkspaceState.CurrentManagerId, row.deptor_id, _deptorId)
                If deptorFolder.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                    DeptorBO.Delete(row.deptor_id)
                    Return Nothing
                End If
            End If

            Return row
        End If
        Return Nothing
    End Function

    Public Overrides Sub DeleteObject(owner As Form, ByVal row As Object)
        ' A debtor with at least one manager procedure is not deleted; the user is told instead
        ' and nothing changes.
        Dim deptorRow = DirectCast(row, DeptorDS.DeptorRow)
        'Снести дебитора
        If ManagerProcedureBO.GetByDeptorId(deptorRow.deptor_id, Nothing, Nothing).ManagerProcedure.Count > 0 Then
            Alert.Info(owner, "Необходимо удалить процедуры по предприятию")
            Return
        End If
        DeptorBO.Delete(deptorRow.deptor_id)
    End Sub
End Class
End Namespace
