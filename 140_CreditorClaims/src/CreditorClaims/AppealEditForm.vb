' Edits one appeal record in a modal dialog. The constructor stores the item and the read-only
' flag. Load copies the item's text fields into the boxes and its review date into the masked box.
' OK writes the boxes back into that same item and closes with DialogResult.OK, so the caller
' reads the changes from the object it passed in. The two contact pickers fill their text box with
' the chosen contact's name and keep its id in Tag.
Imports OBVEVO.UIBase.Lookup
Imports log4net
Imports OBVEVO.Data
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class AppealEditForm

    Public CurrentAppeal As AppealItem
    Public _isReadOnly As Boolean = False

#Region " Init "

    Private Shared Log As ILog = LogManager.GetLogger(GetType(AppealEditForm))

    Public Sub New(Optional isReadOnly As Boolean = False, Optional appeal As AppealItem = Nothing)
        InitializeComponent()
        ' A missing appeal becomes a new item, so Load and OK never work on Nothing.
        If appeal Is Nothing Then appeal = New AppealItem()

        ' Read only - запрет на добавление/изменение (т.к. недостаточно прав)
        _isReadOnly = isReadOnly
        CurrentAppeal = appeal
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub fmProceduralActions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' In read-only mode only Cancel is left to close the dialog.
        btnOK.Enabled = Not _isReadOnly

        Dim reviewDate As Date
        With CurrentAppeal
            ucAppealContact.txtText.Text = .СведенияОЗаявителе
            txtAppealText.Text = .СодержаниеЖалобы
            txtAppealFoundation.Text = .Статья
            ucAppealLook.txtText.Text = .СведенияОРассмотрении
            txtAppealResultNumber.Text = .НомерДокументаПоИтогам
            txtAppealResultText.Text = .ПриятоеРешение
            txtAppealRe.Text = .СведенияОПересмотре
        End With

        ' The date is kept as text; if it does not parse, the masked box stays empty.
        reviewDate = Date.MinValue
        If Date.TryParse(CurrentAppeal.ДатаРассмотрения, reviewDate) Then
            mtbAppealDate.Text = reviewDate.ToString("dd.MM.yyyy")
        End If

        ' Both pickers use the same contacts filter and differ only in their title.
        ucAppealContact.Init(New LookupSettings("Выбор заявителя", New LookupFilter() {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup), False)
        ucAppealLook.Init(New LookupSettings("Выбор органа, рассмотревшего жалобу", New LookupFilter() {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup), False)
    End Sub

#End Region

    Private Sub OnOkClick(sender As Object, e As EventArgs) Handles btnOK.Click
        If _isReadOnly Then
            MessageBox.Show("Недостаточно прав для измения данных о жалобе на АУ")
            DialogResult = DialogResult.Cancel
        End If

        With CurrentAppeal
            .СведенияОЗаявителе = ucAppealContact.txtText.Text
            .СодержаниеЖалобы = txtAppealText.Text
            .Статья = txtAppealFoundation.Text
            .СведенияОРассмотрении = ucAppealLook.txtText.Text
            .НомерДокументаПоИтогам = txtAppealResultNumber.Text
            .ПриятоеРешение = txtAppealResultText.Text
            .СведенияОПересмотре = txtAppealRe.Text
        End With

        ' The typed date is re-read and saved in day.month.year form; a blank or unparsable entry
        ' clears the stored date rather than keeping the old one.
        Dim reviewDate As Date = Date.MinValue
        If Date.TryParse(mtbAppealDate.Text, reviewDate) Then
            CurrentAppeal.ДатаРассмотрения = reviewDate.ToString("dd.MM.yyyy")
        Else
            CurrentAppeal.ДатаРассмотрения = String.Empty
        End If

        DialogResult = DialogResult.OK
    End Sub

    Private Sub OnCancelClick(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub OnDelegateSelected(sender As UCObjectPicker, row As System.Data.DataRow) Handles ucAppealContact.Selected
        ' The cast expects picker rows to be contact rows; Tag gets the id, but only the displayed
        ' name reaches the appeal on OK.
        Dim contact = DirectCast(row, ContactDS.ContactRow)
        ucAppealContact.txtText.Text = contact.ContactFullName
        ucAppealContact.Tag = contact.contact_id
    End Sub

    Private Sub OnDePominAuthoritySelected(sender As UCObjectPicker, row As System.Data.DataRow) Handles ucAppealLook.Selected
        Dim contact = DirectCast(row, ContactDS.ContactRow)
        ucAppealLook.txtText.Text = contact.ContactFullName
        ucAppealLook.Tag = contact.contact_id
    End Sub

End Class
End Namespace
