' Lists the registration records returned by LicenseManager2 in a list view and lets the user
' create, view, delete and apply keys to them. Each action opens a dialog and then rebuilds the
' list through FillList. The startup mode in Settings drives the flow: in the two NoRetry modes
' the load handler turns the timer off and runs the private Form_Load at once, while in
' StartProgramAllowRetry the first tick of Timer1 runs it. FillList stores each LicenseInfo in its
' item's Tag, and the button handlers read it back from the first selected item. On close, the
' startup mode decides whether the application exits or the license is initialized.
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace ManagerProcedureForms
Public Class LicenceManagerForm

#Region "Variable Declarations"

    ''' <summary>
    ''' Switches the form to support-key layout: it changes the New button caption, disables the
    ''' compound key button, narrows the first column and allows New only while the list is empty.
    ''' </summary>
    Private IsSupport As Boolean = False

#End Region


#Region "Constructor"

    Public Sub New()

        InitializeComponent()
        ' The screen name sent to analytics is the form caption, read after InitializeComponent
        ' has set it.
        GoogleAnalytics.Instance.SendScreen(Me.Text)

    End Sub

#End Region


#Region "Form Event Procedures"

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If IsSupport Then
            btnNew.Text = "Новый ключ регистрации..."
        Else
            btnNew.Text = "Новый управляющий..."
        End If
        ' In the NoRetry modes the timer is switched off so Timer1_Tick cannot run the load logic;
        ' the logic runs here synchronously instead.
        If Settings.Instance.AStartUpMode = StartUpMode.FirstStartProgramNoRetry OrElse Settings.Instance.AStartUpMode = StartUpMode.StartProgramNoRetry Then
            Timer1.Enabled = False
            Form_Load()
        End If
        WorkspaceState.LoadStatusDB()
    End Sub


    Private Sub Form_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        ' The form is disposed first, and the branch below uses only Settings, Application and
        ' WorkspaceState.
        Dispose()
        If Settings.Instance.AStartUpMode = StartUpMode.StartProgramAllowRetry Then
            Application.Exit()
        Else
            WorkspaceState.InitializeLicense()
        End If
    End Sub


    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' The timer acts as a one-shot: it is disabled on the first tick so the load logic runs
        ' once.
        Timer1.Enabled = False
        If Settings.Instance.AStartUpMode = StartUpMode.StartProgramAllowRetry Then
            Form_Load()
        End If
    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Runs the deferred load: it validates the database, fills the list and, when there are no
    ''' records or no update is required, opens the new-manager flow straight away. The Finally
    ''' block restores the cursor even when Close is called or an exception is thrown.
    ''' </summary>
    Private Sub Form_Load()
        Cursor = Cursors.WaitCursor
        Try
            ' The form closes unless the database check passes or the database status is UpdateNeeded
            ' or NewDatabase.
            If Not DB.CheckDatabase AndAlso WorkspaceState.GetStatusDB(True) <> DB.StatusDB.UpdateNeeded AndAlso WorkspaceState.GetStatusDB(True) <> DB.StatusDB.NewDatabase Then
                Close()
                Exit Sub
            End If
            FillList()
            If IsSupport Then
                btnCompoundKey.Enabled = False
                ColumnHeader1.Text = ""
                ColumnHeader1.Width = 20
                ' The second column takes the list width minus the 20-pixel first column and a
                ' 25-pixel margin; for a 400-pixel list that is 355.
                ColumnHeader2.Width = lbLicence.Width - ColumnHeader1.Width - 25
            End If
            If (lbLicence.Items.Count = 0) Or Not LicenseManager2.IsUpdateRequired Then
                btnNew_Click(btnNew, EventArgs.Empty)
            End If
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub


    Private Sub SetButtonsEnabled()
        ' New is enabled only while the status is UpdateNeeded, and in support mode only while the
        ' list is empty.
        If WorkspaceState.GetStatusDB(True) <> DB.StatusDB.UpdateNeeded OrElse (IsSupport AndAlso lbLicence.Items.Count > 0) Then
            btnNew.Enabled = False
        Else
            btnNew.Enabled = True
        End If
        ' Delete shares New's UpdateNeeded condition; btnSelectedLicence can later narrow it to a
        ' single unregistered item.
        btnDelete.Enabled = WorkspaceState.GetStatusDB(True) = DB.StatusDB.UpdateNeeded
        bttnApplySupportKey.Enabled = lbLicence.Items.Count > 0
    End Sub


    ''' <summary>
    ''' Rebuilds the list from scratch. BeginUpdate and EndUpdate keep the view from redrawing for
    ''' each added item, and the button states are recomputed at the end because they depend on the
    ''' item count.
    ''' </summary>
    Private Sub FillList()
        lbLicence.BeginUpdate()
        lbLicence.Items.Clear()

        Dim lics As ArrayList = LicenseManager2.ListManagers(True)
        For Each llic As LicenseInfo In lics
            Dim lvi As ListViewItem = lbLicence.Items.Add(llic.DisplayName)
            lvi.Tag = llic
            lvi.SubItems.Add(llic.KeyState)
            ' WaitForKey stays for unregistered records, and the two checks below exclude each
            ' other on IsTrial. For example, a registered non-trial record with expired support
            ' gets PartialKey, and an expired registered trial gets WaitForKey.
            lvi.ImageIndex = KeyIconIndex.WaitForKey

            If llic.IsRegistered AndAlso llic.IsTrial Then
                lvi.ImageIndex = IIf(Not llic.IsExpired, KeyIconIndex.PartialKey, KeyIconIndex.WaitForKey)
            End If
            If llic.IsRegistered AndAlso Not llic.IsTrial Then
                lvi.ImageIndex = IIf(Not llic.IsSupportExpired, KeyIconIndex.Key, KeyIconIndex.PartialKey)
            End If
        Next

        If lbLicence.Items.Count > 0 Then
            ' Selecting the first item gives the Apply and tooltip paths a SelectedItems(0) to
            ' read.
            lbLicence.Items(0).Selected = True
        End If
        lbLicence.EndUpdate()
        SetButtonsEnabled()

    End Sub


    ''' <summary>
    ''' Keeps reopening the search dialog until the workplace is licensed, and then closes the form
    ''' without refreshing. If it is not licensed and no update is required, OK repeats the dialog
    ''' and Cancel calls Application.Exit. If an update is required, the loop ends and the list is
    ''' refreshed.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNew.Click
        While True
            Dim f_licence As New ManagerSearchForm2(ManagerSearchForm2.SearchMode.Full, False)
            f_licence.ShowDialog()
            If LicenseManager2.IsLicensed Then
                Close()
                Exit Sub
            Else
                If Not LicenseManager2.IsUpdateRequired Then
                    If Alert.OkCancel(Nothing, "Для продолжения работы необходимо активировать рабочее место. Нажмите ОК для продолжения, либо Отменить для завершения работы.") Then
                        Continue While
                    Else
                        Application.Exit()
                    End If
                End If
            End If
            Exit While
        End While
        FillList()
    End Sub


    Private Sub btnView_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnView.Click
        ' Only a single selection opens the info form.
        If lbLicence.SelectedItems.Count = 1 Then
            Cursor = Cursors.WaitCursor
            Try
                Dim f As New LicenceInfoForm(CType(lbLicence.SelectedItems(0).Tag, LicenseInfo))
                f.ShowDialog()
            Finally
                Cursor = Cursors.Default
            End Try
        End If
    End Sub


    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        If (lbLicence.SelectedItems.Count = 1) AndAlso Alert.YesNo(Me, "Вы действительно хотите удалить этот регистрационный запрос?") Then
            ' The record is deleted by its DisplayName, then the list is rebuilt.
            LicenseManager2.DeleteManager(CType(lbLicence.SelectedItems(0).Tag, LicenseInfo).DisplayName)
            FillList()
        End If
    End Sub


    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnApply.Click
        ' With several items selected, only the first one is passed to the wizard.
        If lbLicence.SelectedItems.Count > 0 Then
            Dim f As New ApplyKeyWizard(CType(lbLicence.SelectedItems(0).Tag, LicenseInfo))
            f.ShowDialog()
            FillList()
        End If
    End Sub


    Private Sub btnSelectedLicence(ByVal sender As Object, ByVal e As EventArgs)
        Dim selItemsCount As Integer = lbLicence.SelectedItems.Count
        ' Delete is allowed only for one selected, unregistered record; with no selection, AndAlso
        ' stops before SelectedItems(0) is read.
        btnDelete.Enabled = (selItemsCount = 1) AndAlso Not CType(lbLicence.SelectedItems(0).Tag, LicenseInfo).IsRegistered
        btnView.Enabled = (selItemsCount = 1)
        btnApply.Enabled = lbLicence.Items.Count > 0
    End Sub


    Private Sub cmdCancelButton(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        ' In the other startup modes this button does nothing, so the form cannot be dismissed
        ' from here.
        If Settings.Instance.AStartUpMode = StartUpMode.StartProgramAllowRetry Then
            Me.Close()
        End If
    End Sub


    Private Sub lbLicence_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Double-click follows the View button's enabled state, so it opens the info form only
        ' when View would.
        If btnView.Enabled Then
            btnView_Click(btnView, EventArgs.Empty)
        End If
    End Sub


    Private Sub btnCompoundKey_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCompoundKey.Click
        Dim f As New CompoundKeyForm
        f.ShowDialog(Me)
        FillList()
    End Sub


    Private Sub bttnSupportBind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bttnApplySupportKey.Click
        If lbLicence.SelectedItems.Count > 0 Then
            Dim f As New ApplySupportKeyWizard(CType(lbLicence.SelectedItems(0).Tag, LicenseInfo))
            f.ShowDialog()
            FillList()
        End If
    End Sub


    Private Sub lbLicence_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lbLicence.MouseMove
        ' The Static local keeps the last hovered item between calls, so the tooltip is hidden and
        ' rebuilt only when the pointer moves onto a different item or off all items.
        Static previouslySelectedChan As ListViewItem

        Dim mouseOveredItem As ListViewItem = lbLicence.GetItemAt(e.X, e.Y)
        If mouseOveredItem Is previouslySelectedChan Then Return
        toolTipKeyInfo.Hide(lbLicence)

        previouslySelectedChan = mouseOveredItem
        If mouseOveredItem Is Nothing Then
            toolTipKeyInfo.SetToolTip(lbLicence, "")
            Return
        End If

        ' The text describes the first selected item, not the hovered one; with nothing selected
        ' the tooltip text is not changed.
        If lbLicence.SelectedItems.Count > 0 Then
            Dim defaultDate As Date = New Date(1900, 1, 1)
            Dim lic As LicenseInfo = CType(lbLicence.SelectedItems(0).Tag, LicenseInfo)
            Dim am As String = String.Format("АУ: {0}{1}", lic.DisplayName, System.Environment.NewLine)
            ' A support date in year 1900 or earlier counts as never activated. Otherwise the
            ' short date is prefixed with ЗАКОНЧЕНА if support has expired, or до if it has not.
            Dim support As String = String.Format("Техподдержка: {0}{1}", _
                                   IIf(lic.SupportDate.Year <= defaultDate.Year, "не активирована", _
                                       String.Format("{0} {1}", IIf(lic.IsSupportExpired, "ЗАКОНЧЕНА", "до"), lic.SupportDate.Date.ToShortDateString)), _
                                   System.Environment.NewLine)
            ' A MaxDebtors of zero or less is shown as НЕОГРАНИЧЕНО.
            Dim lmtd As String = String.Format("Количество предприятий: {0}", IIf(lic.MaxDebtors > 0, lic.MaxDebtors, "НЕОГРАНИЧЕНО"))


            toolTipKeyInfo.SetToolTip(lbLicence, String.Format("{0}{1}{2}", am, support, lmtd))
        End If
    End Sub

    Private Sub lnkSupportEmail_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkSupportEmail.LinkClicked
        ' Opens the default mail handler with a mailto link to the support address from Settings.
        Process.Start("mailto:" + Settings.Instance.SupportEmail)
    End Sub
#End Region


    ''' <summary>
    ''' The values are used directly as ImageIndex, so they must match the order of images in the
    ''' list view's image list.
    ''' </summary>
    Private Enum KeyIconIndex As Integer
        Key = 0
        WaitForKey = 1
        PartialKey = 2
    End Enum

End Class

End Namespace
