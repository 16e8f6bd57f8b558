' Lists the licence keys of managers and lets the user create, view, delete and apply keys or
' support keys through modal dialogs. In manual or undefined startup mode the form loads its keys
' directly on Load; in automatic mode the first Timer1 tick does it instead. InitializeKeys checks
' the database, fills the list and may open the new-key dialog at once. Every dialog action ends
' by refilling the list with FillKeyList, which in turn refreshes button states. Closing the form
' either ends the application or hands control back to WorkspaceState.InitializeLicense.
Imports OBVEVO.Analytics
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class LicenceManagerForm

    ''' <summary>
    ''' When True, the new button gets a registration-key caption, the compound key button is
    ''' disabled and the first column is narrowed to an icon column.
    ''' </summary>
    Private oneClickAccess As Boolean = False

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Values are used directly as ListViewItem.ImageIndex, so their order must match the images in
    ''' the list view's image list.
    ''' </summary>
    Private Enum KeyImage As Integer
        Key = 0 'зеленый ключ (действ.)
        WaitForKey = 1 'желтый ключ (ожид.)
        PartialKey = 2 'красный ключ (просроч.)
    End Enum

	Private Sub LicenceManagerForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'инициализируем form и вызывам диалог запроса ключа
        ' Add a small delay here between startup and key request dialog to eliminate thread exception

        If oneClickAccess Then
            btnNew.Text = "Новый ключ регистрации..."
        Else
            btnNew.Text = "Новый управляющий..."
        End If

        ' Loading happens here only in manual or undefined mode; the timer is stopped so its tick
        ' cannot load the keys a second time.
        If OBVEVO.Common.Settings.Instance.AStartUpMode = OBVEVO.Common.StartUpMode.NotDefined OrElse OBVEVO.Common.Settings.Instance.AStartUpMode = OBVEVO.Common.StartUpMode.Manual Then
            Me.Timer1.Enabled = False
            InitializeKeys()
        End If

        WorkspaceState.LoadStatusDB()
	End Sub


	Private Sub LicenceManagerForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
		MyBase.Dispose()
        ' In automatic mode closing the form ends the application; in the other modes licence
        ' initialization in WorkspaceState continues.
        If OBVEVO.Common.Settings.Instance.AStartUpMode = OBVEVO.Common.StartUpMode.Automatic Then
            Application.Exit()
        Else
            WorkspaceState.InitializeLicense()
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is disabled first so the key loading runs on a single tick only.
        Me.Timer1.Enabled = False
        If OBVEVO.Common.Settings.Instance.AStartUpMode = OBVEVO.Common.StartUpMode.Automatic Then
            InitializeKeys()
        End If
    End Sub


    ''' <summary>
    ''' Loads and shows the keys under a wait cursor, closing the form early when the database check
    ''' fails with an unusable status.
    ''' </summary>
    Private Sub InitializeKeys()
        Me.Cursor = Cursors.WaitCursor
        Try
            ' When the database check fails, the dialog stays open only for status Full or
            ' NewDatabase. The Finally still restores the cursor after the early
            ' Return.
            If Not DB.CheckDatabase Then
                ' The form stays open only for status NewDatabase or UpdateNeeded; any other
                ' status closes it.
                If Not WorkspaceState.GetStatusDB(True) = DB.StatusDB.NewDatabase AndAlso Not WorkspaceState.GetStatusDB(True) = DB.StatusDB.UpdateNeeded Then
                    Me.Close()
                    Return
                End If
            End If

            ' After filling, the new-key dialog is opened when the list is empty or when
            ' LicenseManager2.IsUpdateRequired is False.
            FillKeyList()

            If oneClickAccess Then
                Me.btnCompoundKey.Enabled = False

                Me.ColumnHeader1.Text = ""
                Me.ColumnHeader1.Width = 20
                ' The second column takes the rest of the list width, e.g. a 400-pixel list gives
                ' 400 - 20 - 25 = 355.
                Me.ColumnHeader2.Width = Me.lbLicence.Width - Me.ColumnHeader1.Width - 25
            End If

            'если ключей нет - предлагаем создать первый
            If (Me.lbLicence.Items.Count = 0) Or (Not LicenseManager2.IsUpdateRequired) Then btnNew_Click(btnNew, System.EventArgs.Empty)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

	Private Sub UpdateButtons()
        'управляем состоянием кнопок

        'если ключ существует и доступ к базе "в один клик"
        If ((WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.UpdateNeeded) And (oneClickAccess)) AndAlso Me.lbLicence.Items.Count > 0 Then
            Me.btnNew.Enabled = False
        Else
            Me.btnNew.Enabled = True
        End If

        ' Delete follows only the database status here, not the selected key.
        Me.btnDelete.Enabled = WorkspaceState.GetStatusDB(True) = OBVEVO.Data.DB.StatusDB.UpdateNeeded
        Me.bttnApplySupportKey.Enabled = Me.lbLicence.Items.Count > 0
	End Sub

	Private Sub FillKeyList()
		'инициализируем список ключей
		Me.lbLicence.BeginUpdate()
		Me.lbLicence.Items.Clear()

        ' Each element is cast to LicenseInfo by the loop, and the object is stored in the item's
        ' Tag for the other handlers.
        Dim aCol As ArrayList = LicenseManager2.ListManagers(True)
        Dim objKey As LicenseInfo
        Dim li As ListViewItem

        For Each objKey In aCol
            li = Me.lbLicence.Items.Add(objKey.DisplayName)
            li.Tag = objKey

            li.SubItems.Add(objKey.KeyState)
            ' Index 1 (WaitForKey) stays for unregistered keys. A registered trial gets PartialKey
            ' while unexpired and WaitForKey once expired; a registered full key gets Key until
            ' support expires, then PartialKey.
            li.ImageIndex = 1

            'присваиваем индекс иконки
            If objKey.IsRegistered AndAlso objKey.IsTrial Then
                If Not objKey.IsExpired Then
                    li.ImageIndex = KeyImage.PartialKey
                Else
                    li.ImageIndex = KeyImage.WaitForKey
                End If
            End If

            If objKey.IsRegistered AndAlso Not objKey.IsTrial Then
                If Not objKey.IsSupportExpired Then
                    li.ImageIndex = KeyImage.Key
                Else
                    li.ImageIndex = KeyImage.PartialKey
                End If
            End If
        Next objKey

        If Me.lbLicence.Items.Count > 0 Then
            ' Selecting the first item lets the handlers that need a selection work without a
            ' click.
            Me.lbLicence.Items(0).Selected = True
        End If

        Me.lbLicence.EndUpdate()
        Me.UpdateButtons()
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
' Target of the retry loop: the search dialog is shown again each time the user confirms the alert
' below.
reask:
        'создаем новый запрос
        Dim ls As ManagerSearchForm2 = New ManagerSearchForm2(ManagerSearchForm2.StartMode.Full, False)
        ls.ShowDialog()

        ' Closing here raises the Closed handler, which exits or continues licence initialization
        ' depending on the startup mode.
        If LicenseManager2.IsLicensed Then
            Me.Close()
            Exit Sub
        ElseIf Not LicenseManager2.IsUpdateRequired Then
            'попадаем сюда, если не ввели пароль или не создали запрос
            If OBVEVO.Common.Alert.OkCancel(Nothing, "Для продолжения работы необходимо активировать рабочее место. Нажмите ОК для продолжения, либо Отменить для завершения работы.") Then
                GoTo reask
            End If
            Application.Exit()
        End If

        FillKeyList()
	End Sub

	Private Sub btnView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnView.Click
		'открываем состояние регистрационного запроса
		If Not (Me.lbLicence.SelectedItems.Count = 1) Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Try
            ' The Tag holds the LicenseInfo stored by FillKeyList.
            Dim form As LicenceInfoForm = New LicenceInfoForm(DirectCast(Me.lbLicence.SelectedItems(0).Tag, LicenseInfo))
            form.ShowDialog()
        Finally
            Me.Cursor = Cursors.Default
        End Try
	End Sub

	Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
		'удаляем регистрационный запрос
		If Not Me.lbLicence.SelectedItems.Count = 1 Then Exit Sub

        If OBVEVO.Common.Alert.YesNo(Me, "Вы действительно хотите удалить этот регистрационный запрос?") Then
            Dim objKey As LicenseInfo = DirectCast(Me.lbLicence.SelectedItems(0).Tag, LicenseInfo)
            ' The key is removed by its DisplayName, not by the LicenseInfo object.
            LicenseManager2.DeleteManager(objKey.DisplayName)
            FillKeyList()
        End If
    End Sub

	Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click
		If Me.lbLicence.SelectedItems.Count <= 0 Then Exit Sub

		' Only the first selected item is passed, even if several are selected.
		Dim frm As ApplyKeyWizard = New ApplyKeyWizard(DirectCast(Me.lbLicence.SelectedItems(0).Tag, LicenseInfo))
		frm.ShowDialog()
        FillKeyList()
	End Sub

	Private Sub lbLicence_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'управляем доступностью кнопок при изменении выбранного ключа
        Dim intSel As Integer = Me.lbLicence.SelectedItems.Count
        ' Delete is offered only for exactly one selected key that is not registered.
        Me.btnDelete.Enabled = intSel = 1 AndAlso Not DirectCast(Me.lbLicence.SelectedItems(0).Tag, LicenseInfo).IsRegistered
        Me.btnView.Enabled = intSel = 1
        Me.btnApply.Enabled = Me.lbLicence.Items.Count > 0
    End Sub

	Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        'закрываем форму с корректным кодом выхода
        If OBVEVO.Common.Settings.Instance.AStartUpMode = OBVEVO.Common.StartUpMode.Automatic Then
            Me.Close()
        End If
	End Sub

	Private Sub lbLicence_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		' A click opens the details only when the view button is enabled, i.e. exactly one item is
		' selected.
		If Me.btnView.Enabled Then btnView_Click(Me.btnView, System.EventArgs.Empty)
	End Sub

	Private Sub btnCompoundKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCompoundKey.Click
		Dim dlg As CompoundKeyForm = New CompoundKeyForm
        dlg.ShowDialog(Me)
        FillKeyList()
    End Sub

	Private Sub bttnApplySupportKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bttnApplySupportKey.Click
		If Me.lbLicence.SelectedItems.Count <= 0 Then Exit Sub

		Dim frm As ApplySupportKeyWizard = New ApplySupportKeyWizard(DirectCast(Me.lbLicence.SelectedItems(0).Tag, LicenseInfo))
		frm.ShowDialog()
        FillKeyList()
	End Sub

	Private Sub lbLicence_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbLicence.MouseMove
        Dim MouseItem As ListViewItem = Me.lbLicence.GetItemAt(e.X, e.Y)
        ' The tooltip is rebuilt only when the pointer moves onto a different item, so it is not
        ' reset on every mouse move.
        If MouseItem IsNot toolTipItem_ Then
            Me.toolTipKeyInfo.Hide(Me.lbLicence)

            Me.toolTipItem_ = MouseItem
            If MouseItem Is Nothing Then
                Me.toolTipKeyInfo.SetToolTip(Me.lbLicence, "")
            Else
                If TypeOf MouseItem.Tag Is LicenseInfo Then
                    ' A support date in year 1900 or earlier is treated as not activated, e.g.
                    ' 1900-01-01 shows the not-activated text instead of a date.
                    Dim dd As Date = New Date(1900, 1, 1)
                    Dim c As LicenseInfo = DirectCast(MouseItem.Tag, LicenseInfo)

                    Dim AUString As String = String.Format("АУ: {0}{1}", c.DisplayName, System.Environment.NewLine)

                    Dim supportExpireDate As String = String.Format("Техподдержка: {0}{1}", _
                        IIf(c.SupportDate.Year <= dd.Year, "не активирована", String.Format("{0} {1}", IIf(c.IsSupportExpired, "ЗАКОНЧЕНА", "до"), c.SupportDate.Date.ToShortDateString)), System.Environment.NewLine)

                    ' A MaxDebtors of zero or less shows the unlimited text instead of a number.
                    Dim dealLimitString As String = String.Format("Количество предприятий: {0}", IIf(c.MaxDebtors > 0, c.MaxDebtors, "НЕОГРАНИЧЕНО"))

                    Me.toolTipKeyInfo.SetToolTip(Me.lbLicence, String.Format("{0}{1}{2}", AUString, supportExpireDate, dealLimitString))
                End If
            End If
        End If


    End Sub

    Private Sub lnkSupportEmail_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkSupportEmail.LinkClicked
        ' Opens the default mail client through a mailto URI built from the configured support
        ' address.
        System.Diagnostics.Process.Start("mailto:" & OBVEVO.Common.Settings.Instance.SupportEmail)
    End Sub

    ''' <summary>
    ''' Item currently under the pointer, Nothing over empty list area; compared in
    ''' lbLicence_MouseMove to detect item changes.
    ''' </summary>
    Private toolTipItem_ As ListViewItem

End Class
End Namespace
