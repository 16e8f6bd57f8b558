' Shows the users who belong to the current manager in a list, and lets the operator create, edit
' or delete them through UserPropertiesForm dialogs. m_LoadList rebuilds the list from UserBO. It
' keeps each user's id in the item Tag and collects the ids of access-level-1 users in
' m_admin_ids. The list reloads after any dialog returns OK and after every delete attempt.
' Selection changes decide which buttons are enabled, and double-click runs the Edit handler only
' while Edit is enabled.
Imports OBVEVO.Data.DBCommon

Namespace CreditorClaims
Public Class UserListForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Ids of users whose accesslevel is 1, keyed and valued by user_id; cleared and refilled on
    ''' every reload.
    ''' </summary>
    Private m_admin_ids As System.Collections.Hashtable = New System.Collections.Hashtable

    Private Sub FormUserList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left -= 120
        Me.Top -= 80
        m_LoadList()
    End Sub

    Private Sub m_LoadList()
        ' Keeps the selection position across a reload; with nothing selected it defaults to the
        ' first row.
        Dim IndexSelected As Integer = 0
        If Me.ctlList.SelectedIndices.Count > 0 Then
            IndexSelected = Me.ctlList.SelectedIndices(0)
        End If

        Me.ctlList.Items.Clear()
        Me.m_admin_ids.Clear()

        Dim ds_user As OBVEVO.Data.UserDS = OBVEVO.Data.BO.UserBO.GetByManagerId(WorkspaceState.CurrentManagerId)

        Dim dr_user As OBVEVO.Data.UserDS.UserRow
        For Each dr_user In ds_user.User.Rows
            Dim item As New ListViewItem
            item.Text = StringDBValue(dr_user, "Login", DBTypeEnum.String)
            item.Tag = dr_user.user_id
            If dr_user.accesslevel = 1 Then
                Me.m_admin_ids.Add(dr_user.user_id, dr_user.user_id)
            End If
            Me.ctlList.Items.Add(item)
        Next

        If Me.ctlList.Items.Count > 0 Then
            ' If the list shrank, for example from 6 rows to 3 while row 5 was selected, selection
            ' falls back to row 0.
            If Me.ctlList.Items.Count <= IndexSelected Then
                IndexSelected = 0
            End If
            Me.ctlList.Items(IndexSelected).Selected = True
        End If
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Dim aBaseController As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
        aBaseController.DoSendStatisticToDatamart( _
                Interop.Datamart.DMStatisticSections.FormUsersCreateNewUserClick, Nothing)
        Dim form As UserPropertiesForm = New UserPropertiesForm()
        If form.ShowDialog(Me) = DialogResult.OK Then
            aBaseController.DoSendStatisticToDatamart( _
                    Interop.Datamart.DMStatisticSections.FormUsersNewUserSave, Nothing)
            m_LoadList()
        End If

    End Sub

    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If Me.ctlList.SelectedItems.Count = 0 Then Exit Sub
        Dim user_id As System.Guid = CType(ctlList.SelectedItems(0).Tag, System.Guid)
        ' The flag is true only when the selected user is the sole access-level-1 user; with two
        ' such users Count is 2, so it is false.
        Dim form As UserPropertiesForm = New UserPropertiesForm(user_id, Me.m_admin_ids.ContainsKey(CType(ctlList.SelectedItems(0).Tag, System.Guid)) And Me.m_admin_ids.Count = 1)
        If form.ShowDialog(Me) = DialogResult.OK Then
            m_LoadList()
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If Me.ctlList.SelectedItems.Count = 0 Then Exit Sub
        Dim user_id As System.Guid = CType(ctlList.SelectedItems(0).Tag, System.Guid)
        If OBVEVO.Common.Alert.YesNo(Me, "Вы уверены что хотите удалить этого пользователя?") = False Then Exit Sub
        Try
            OBVEVO.Data.BO.UserBO.Delete(user_id)
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart( _
                    Interop.Datamart.DMStatisticSections.FormUsersDeleteUser, Nothing)
        Catch ex As System.Exception
            OBVEVO.Common.Alert.ShowErrorBox(ex)
        End Try
        ' Runs even when Delete threw, so the list always reflects the stored data.
        m_LoadList()
    End Sub

    Private Sub ctlList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlList.DoubleClick
        ' Edit's enabled state, set on selection change, limits double-click the same way as the
        ' button.
        If Not Me.btnEdit.Enabled Then Exit Sub
        btnEdit_Click(Nothing, Nothing)
    End Sub

    Private Sub ctlList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlList.SelectedIndexChanged
        If Me.ctlList.SelectedItems.Count = 0 Then Exit Sub
        Dim user_id As System.Guid = CType(ctlList.SelectedItems(0).Tag, System.Guid)
        ' Users without access level 1 may edit only their own entry and cannot create or delete
        ' users.
        If WorkspaceState.AccessLevel <> 1 Then
            Me.btnEdit.Enabled = user_id = WorkspaceState.CurrentUser.Id
            Me.btnNew.Enabled = False
            Me.btnDelete.Enabled = False
        Else
            ' Admins cannot delete their own account or the login named "admin"; Edit and New are
            ' left unchanged here.
            Me.btnDelete.Enabled = user_id <> WorkspaceState.CurrentUser.Id AndAlso ctlList.SelectedItems(0).Text <> "admin"
        End If


    End Sub
End Class
End Namespace
