' Collects the parameters for building the buildings registry: the registry date, an optional
' former registry holder, an optional single creditor with a fund flag, and whether to copy the
' result to storage. Every relevant control change runs ValidateForm, which enables OK only when
' the input is valid. The OK handler then copies the control values into the public properties.
Imports Interop.Datamart
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class RegistryBuildingsParamsDialog

    ''' <summary>
    ''' Stays Date.MinValue unless the OK handler finds the date text valid.
    ''' </summary>
    Property RegistryDate As Date = Date.MinValue
    Property OldHolderName As String = String.Empty
    Property IsOldHolder As Boolean = False
    Property SaveInFM As Boolean
    Property CreditorID As Guid = Guid.Empty

    Private _manprocId As Guid

    ''' <summary>
    ''' The creditor picker and the fund checkbox start disabled and are enabled only through the
    ''' single-creditor checkbox. That checkbox is wired here by AddHandler and also by the Handles
    ''' clause of ValidateForm_Handler, so one change runs both handlers.
    ''' </summary>
    Public Sub New(ByVal manprocId As Guid)
        InitializeComponent()

        linkCreditors.Enabled = False
        cbIsFund.Enabled = False

        AddHandler cbIsSingleCreditor.CheckedChanged, AddressOf cbIsSingleCreditor_CheckedChanged
        _manprocId = manprocId

        GoogleAnalytics.Instance().SendScreen(Text)

    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click

        ' The country notice appears only when the fund option is off and the user has not
        ' suppressed it. The checkbox result is written back, so ticking it hides later notices.
        If Not cbIsFund.Checked AndAlso Not Settings.Instance.DoNotShowMessageAboutCountryInRegistryBuilding Then
            Dim message As String = String.Format("У всех кредиторов в адресе для почтовых уведомлений, адресе места жительства/местонахождения будет указана {0}.{1}" +
                                                  "Если в реестре жилых помещений есть кредиторы, являющиеся иностранными лицами, то укажите наименование страны у этих кредиторов.",
                                                  Settings.Instance.DefaultCountryForContact, vbNewLine)
            Dim dialog As New GARTARO.Data.CS.CustomMessageBox.FormMessageWithCheckBox(message, Nothing, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, 450)
            dialog.ShowDialog(Me)

            Settings.Instance.DoNotShowMessageAboutCountryInRegistryBuilding = dialog.DontShowAgain
        End If

        SaveInFM = cbCopyToStorage.Checked
        If cbOldRegistryHolder.Checked Then
            OldHolderName = txtOldRegistryHolder.Text
        End If
        ' If the date text does not validate, RegistryDate keeps its previous value.
        If txtDate.ValidateText() IsNot Nothing Then
            RegistryDate = Util.ParseDate(txtDate.Text, Util.DateFormat.Long)
        End If

        IsOldHolder = cbOldRegistryHolder.Checked

        ' The creditor is read from the picker's Tag, and only in single-creditor mode; otherwise
        ' CreditorID keeps its previous value, which is Guid.Empty at first.
        If cbIsSingleCreditor.Checked Then
            CreditorID = CType(linkCreditors.Tag, Guid)
        End If

        If cbIsFund.Checked Then
            DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manprocId, Interop.Datamart.DMStatisticSections.RegistryBuildingParamsIsFund, Nothing)
        End If
    End Sub

    Private Sub cbOldRegistryHolder_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbOldRegistryHolder.CheckedChanged
        txtOldRegistryHolder.Enabled = cbOldRegistryHolder.Checked
    End Sub

    Private Sub ValidateForm()
        Dim context = New ValidationContext(tpValidation)
        context.ValidateDate(txtDate, False)

        ' The creditor is required only in single-creditor mode. For example, with the box ticked
        ' and no creditor picked, OK stays disabled even when the date is valid.
        If cbIsSingleCreditor.Checked Then
            context.ValidateRequired(linkCreditors.txtText, -1, False)
        End If

        btnOk.Enabled = context.Validated
    End Sub

    Private Sub ValidateForm_Handler(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate.TextChanged, txtOldRegistryHolder.TextChanged, cbOldRegistryHolder.CheckedChanged, linkCreditors.TextChanged, cbIsSingleCreditor.CheckedChanged
        ValidateForm()
    End Sub

    Private Sub RegistryBuildingsParamsDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtDate.Text = Util.GetDate(Date.Now, Util.DateFormat.Long)
        ' The date box defaults to today, and the picker offers only person-type representative
        ' creditors.
        linkCreditors.Init(New LookupSettings("Выбор кредитора", New LookupFilter() {New RepresentativeCreditorsGrid(False, 0, ContactType.Person)}, TypeLookup.Lookup), True)
    End Sub

    ''' <summary>
    ''' The fund option follows the single-creditor box. Ticking it enables and checks the fund
    ''' option, and unticking disables and clears it, so the user can change the fund option only in
    ''' single-creditor mode.
    ''' </summary>
    Private Sub cbIsSingleCreditor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        linkCreditors.Enabled = cbIsSingleCreditor.Checked
        cbIsFund.Enabled = cbIsSingleCreditor.Checked
        cbIsFund.Checked = cbIsSingleCreditor.Checked
    End Sub

    Private Sub linkCreditors_Selected(ByVal sender As UCObjectPicker, ByVal selectedRow As System.Data.DataRow) Handles linkCreditors.Selected
        Dim row = CType(selectedRow, ContactDS.ContactRow)
        ' Shows the contact's full name in the picker and passes it the contact_id.
        linkCreditors.SetValue(row.ContactFullName, row.contact_id)
    End Sub
End Class
End Namespace
