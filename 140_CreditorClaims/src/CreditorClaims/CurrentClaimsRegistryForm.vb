' Collects the options for a current claims registry: an optional creditor filter, an unpaid-only
' flag, grouping of award lines and the sort order. The creditor checkbox and picker handlers
' re-run validation to enable OK. The OK click copies the control states into the public fields
' for the caller to read.
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Common.Validation
Imports OBVEVO.UIBase.Lookup

Namespace CreditorClaims
Partial Public Class CurrentClaimsRegistryForm
    ''' <summary>
    ''' These defaults remain in effect until OK is clicked and copies the control states.
    ''' </summary>
    Public OnlyNotPayedClaims As Boolean = True
    Public GroupAwardLines As Boolean = True
    Public ByClaimDate As Boolean = True
    Public ByClaimProcedure As Boolean = False

    Public ReadOnly Property SelectedCreditorId As Guid
        Get
            ' When no creditor is picked, Tag is Nothing, which DirectCast turns into Guid.Empty.
            Return DirectCast(Me.linkCreditor.Tag, Guid)
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        'Этот вызов обязателен для конструктора форм Windows.
        Me.InitializeComponent()

        'Добавьте все инициализирующие действия после вызова InitializeComponent().
        Me.linkCreditor.Init(New LookupSettings("Выбор кредитора", New LookupFilter() {LFilters.Creditors}, TypeLookup.Lookup), True)

        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub cbOnlySelectedCreditor_CheckedChanged() Handles cbOnlySelectedCreditor.CheckedChanged
        lblCreditor.Enabled = cbOnlySelectedCreditor.Checked
        linkCreditor.Enabled = cbOnlySelectedCreditor.Checked
        ' Clearing the text and Tag stops a stale creditor from being used once the filter is off.
        If Not cbOnlySelectedCreditor.Checked Then
            linkCreditor.txtText.Text = String.Empty
            linkCreditor.Tag = Nothing
        End If
        btnOk.Enabled = ValidateForm()
    End Sub

    Private Sub linkCreditor_Selected(ByVal sender As OBVEVO.UIBase.UCObjectPicker, ByVal row As System.Data.DataRow) Handles linkCreditor.Selected
        Dim contact As OBVEVO.Data.ContactDS.ContactRow = DirectCast(row, OBVEVO.Data.ContactDS.ContactRow)
        linkCreditor.txtText.Text = contact.ContactFullName
        ' The contact id stored here is what SelectedCreditorId returns.
        linkCreditor.Tag = contact.contact_id
        btnOk.Enabled = ValidateForm()
    End Sub

    Private Function ValidateForm() As Boolean
        Dim vc As New ValidationContext(tipValidation)
        If cbOnlySelectedCreditor.Checked Then
            vc.ValidateRequired(linkCreditor.txtText, -1, False)
        Else
            ' This clears any error tip left on the picker while the filter was on.
            vc.MarkValid(linkCreditor.txtText)
        End If
        Return vc.Validated
    End Function

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Cursor = Cursors.WaitCursor
        Try
            OnlyNotPayedClaims = chbOnlyNotPayedClaims.Checked
            GroupAwardLines = rbGroupAward.Checked
            ' Choosing procedure-and-date sets both ByClaimDate and ByClaimProcedure to True.
            ByClaimDate = rbClaimDate.Checked OrElse rbClaimProcedureAndDate.Checked
            ByClaimProcedure = rbClaimProcedure.Checked OrElse rbClaimProcedureAndDate.Checked
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' A DialogResult of None keeps the dialog open after the error box.
            DialogResult = Windows.Forms.DialogResult.None
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

End Class
End Namespace
