' Edits one appeal record in a modal dialog, working directly on the AppealItem held in the public
' Appeal field. The constructor stores that item and the read-only flag, Load copies its text
' fields and received date into the controls and sets up two contact pickers, and OK writes the
' controls back into the same item before closing. The two Selected handlers fill each picker's
' text from the chosen contact row.
Imports OBVEVO.Data.ContactDS
Imports OBVEVO.Domain.Procedures
Imports System.Windows.Forms
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class ArbitrationAppealForm
    Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ArbitrationAppealForm))

    Public Appeal As AppealItem
    Public [ReadOnly] As Boolean = False
    Public Sub New(Optional isReadOnly As Boolean = False, Optional appealData As AppealItem = Nothing)
        InitializeComponent()
        ' A missing item is replaced with an empty one, so Load and OK never dereference Nothing.
        If appealData Is Nothing Then appealData = New AppealItem
        [ReadOnly] = isReadOnly
        Me.Appeal = appealData
    End Sub

    Private Sub ArbitrationAppealForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' In read-only mode the form can still be viewed, but OK is disabled.
        btnOK.Enabled = Not [ReadOnly]
        With Appeal
            ucAppealContact.txtText.Text = .СведенияОЗаявителе
            txtAppealText.Text = .СодержаниеЖалобы
            ucAppealLook.txtText.Text = .СведенияОРассмотрении
            txtAppealResultNumber.Text = .НомерДокументаПоИтогам
            txtAppealResultText.Text = .ПриятоеРешение
            txtAppealRe.Text = .СведенияОПересмотре
        End With
        Dim receivedDate As DateTime = DateTime.MinValue
        ' The date is kept as a string. Text that does not parse leaves the masked box blank
        ' instead of failing.
        If DateTime.TryParse(Appeal.ДатаПоступленияЖалобы, receivedDate) Then
            mtbAppealDate.Text = receivedDate.ToString("dd.MM.yyyy")
        End If

        ucAppealContact.Init(New LookupSettings("Выбор заявителя", {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup), False)
        ucAppealLook.Init(New LookupSettings("Выбор органа, рассмотревшего жалобу", {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup), False)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If [ReadOnly] Then
            MessageBox.Show("Недостаточно прав для измения данных о жалобе на АУ")
            DialogResult = DialogResult.Cancel
        End If

        With Appeal
            .СведенияОЗаявителе = ucAppealContact.txtText.Text
            .СодержаниеЖалобы = txtAppealText.Text
            .СведенияОРассмотрении = ucAppealLook.txtText.Text
            .НомерДокументаПоИтогам = txtAppealResultNumber.Text
            .ПриятоеРешение = txtAppealResultText.Text
            .СведенияОПересмотре = txtAppealRe.Text
        End With
        Dim receivedDate As DateTime = DateTime.MinValue
        ' A blank or partly filled mask fails to parse and is saved as an empty string. A valid
        ' entry is saved back in dd.MM.yyyy form.
        If DateTime.TryParse(mtbAppealDate.Text, receivedDate) Then
            Appeal.ДатаПоступленияЖалобы = receivedDate.ToString("dd.MM.yyyy")
        Else
            Appeal.ДатаПоступленияЖалобы = String.Empty
        End If
        ' Setting DialogResult closes the modal form, and the caller then reads the edited Appeal.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub ucAppealContact_Selected(sender As UCObjectPicker, row As DataRow) Handles ucAppealContact.Selected
        ' This narrowing conversion throws if the picker ever passes a row that is not a
        ' ContactRow.
        Dim rNewRow As ContactRow = row
        ' Non-person contacts show the short name, falling back to the full name when it is null
        ' or empty. Persons always show the full name.
        If (rNewRow.type_id <> DBCommon.GetGuid(DBCommon.ContactType.Person)) Then
            ucAppealContact.txtText.Text = If(rNewRow.IsshortnameNull() OrElse String.IsNullOrEmpty(rNewRow.shortname), rNewRow.ContactFullName, rNewRow.shortname)
        Else
            ucAppealContact.txtText.Text = rNewRow.ContactFullName
        End If
        ' Tag keeps the contact id, but only the displayed text is copied into Appeal on OK.
        ucAppealContact.Tag = rNewRow.contact_id
    End Sub

    Private Sub ucAppealLook_Selected(sender As UCObjectPicker, row As DataRow) Handles ucAppealLook.Selected
        Dim rNewRow As ContactRow = row
        ' Uses the same name rule as the applicant picker.
        If (rNewRow.type_id <> DBCommon.GetGuid(DBCommon.ContactType.Person)) Then
            ucAppealLook.txtText.Text = If(rNewRow.IsshortnameNull() OrElse String.IsNullOrEmpty(rNewRow.shortname), rNewRow.ContactFullName, rNewRow.shortname)
        Else
            ucAppealLook.txtText.Text = rNewRow.ContactFullName
        End If
        ucAppealLook.Tag = rNewRow.contact_id
    End Sub
End Class
End Namespace
