' Maintains several editable lookup lists: account categories for incomes, expenses, debit and
' passport (codes "I", "E", "D", "P"), commitment kinds ("C"), suggestions ("Suggestion") and
' custom personal property groups ("G"). On load each ListView is filled from its business object,
' and every item's Tag holds the row id, which later handlers cast back to Guid. The New, Edit and
' Delete handlers first check permissions when running in enterprise mode. Each then finds the
' first visible list in a fixed order and passes its type code to ChangeAccount or DeleteAccount.
' Those methods write through the matching business object and reload only that list. Procedure
' and user context comes from AMAState, which the shared controller supplies.
Imports OBVEVO.Common
Imports GARTARO.Common.CS

Namespace CreditorClaims
Public Class LookupsForm

    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()
        ' The screen is reported after InitializeComponent, because only then does Me.Text hold
        ' the caption set in the designer.
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)

        'Добавьте все инструкции инициализации после вызова InitializeComponent().

    End Sub

    Private Sub FormLookups_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This runs before the lists are filled because it may remove TabPage4. It also loads the
        ' suggestions list, but only for a procedure named "Внешнее управление".
        RefreshProcedureTabs()
        Dim ds As OBVEVO.Data.AccountDS

        ' These one-letter type codes are the same ones ChangeAccount and DeleteAccount pass back
        ' to AccountCategoryBO.GetByType when they reload a list after a change.
        ds = OBVEVO.Data.BO.AccountCategoryBO.GetByType("I")
        RefreshListView(lvIncomes, ds)

        ds = OBVEVO.Data.BO.AccountCategoryBO.GetByType("E")
        RefreshListView(lvExpenses, ds)

        ds = OBVEVO.Data.BO.AccountCategoryBO.GetByType("D")
        RefreshListView(lvDebit, ds)

        ds = OBVEVO.Data.BO.AccountCategoryBO.GetByType("P")
        RefreshListView(lvPassport, ds)

        ' The group list uses the ItemGroupDS overload of RefreshListView, so its Tags hold
        ' group_id rather than category_id.
        Dim itemGroupDS As OBVEVO.Data.ItemGroupDS = OBVEVO.Data.BO.ItemGroupBO.GetCustomGroupForPhysicList
        RefreshListView(lvCustomGroupName, itemGroupDS)

        ' Fills the commitments list. The suggestions list is filled only by RefreshProcedureTabs,
        ' so it stays empty when the procedure check does not reach that call.
        RefreshView()
    End Sub

    Private Sub RefreshProcedureTabs()
        Dim mpdDS As OBVEVO.Data.ManagerProcedureDS
        ' When the procedure lookup returns no rows, every tab is kept and suggestions are not
        ' loaded. When it returns rows, only the first row's p_name is compared.
        mpdDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(Me.AMAState.ManProcId)
        If mpdDS.ManagerProcedure.Count <> 0 Then
            If mpdDS.ManagerProcedure(0).p_name <> "Внешнее управление" Then
                Me.TabControl1.TabPages.Remove(TabPage4)
            Else
                RefreshSuggestionsView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The shared controller instance must implement MainController, otherwise the cast throws.
    ''' </summary>
    Protected ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

#Region "Добавление записей"

    Private Sub btnNew_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ' Any exception thrown while checking permission is handled the same way as a denial: a
        ' warning is shown and nothing is created. Outside enterprise mode no check is made.
        Try
            If Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable( _
                    WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, _
                    AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Exit Sub
        End Try
        ' In WinForms a control on a tab page that is not shown reports Visible as False. The
        ' first list found visible in this order therefore decides which lookup gets a new record.
        ' If no list is visible, nothing happens.
        If lvExpenses.Visible = True Then
            ChangeAccount(lvExpenses, "E", True)
            Exit Sub
        End If

        If lvIncomes.Visible = True Then
            ChangeAccount(lvIncomes, "I", True)
            Exit Sub
        End If

        If lvCommitment.Visible = True Then
            ChangeAccount(lvCommitment, "C", True)
            Exit Sub
        End If

        If lvDebit.Visible = True Then
            ChangeAccount(lvDebit, "D", True)
            Exit Sub
        End If

        If lvPassport.Visible = True Then
            ChangeAccount(lvPassport, "P", True)
            Exit Sub
        End If

        If lvSuggestions.Visible = True Then
            ChangeAccount(lvSuggestions, "Suggestion", True)
            Exit Sub
        End If


        If lvCustomGroupName.Visible = True Then
            ChangeAccount(lvCustomGroupName, "G", True)
            ' After a group change, the controller's Refresh command is issued when the current
            ' section key is "PersonalItemList", so that section is rebuilt with the new group
            ' list.
            If Me.AMAState.MassaAllSectionKey = "PersonalItemList" Then
                OBVEVO.UIBase.AMABaseController.Instance.DoCommand("Refresh")
            End If
            Exit Sub
        End If
    End Sub

#End Region

#Region "Редактирование записей"
    ''' <summary>
    ''' Double-click is wired only for the incomes, expenses, commitments and debit lists. Passport,
    ''' suggestion and group items can be edited only through the Edit button.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click, lvIncomes.DoubleClick, lvExpenses.DoubleClick, lvCommitment.DoubleClick, lvDebit.DoubleClick
        Try
            If Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable( _
                    WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, _
                    AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Exit Sub
        End Try
        
        ' Uses the same visibility order as btnNew_Click, with IsNew False. ChangeAccount does
        ' nothing if the chosen list has no selection.
        If lvExpenses.Visible = True Then
            ChangeAccount(lvExpenses, "E", False)
            Exit Sub
        End If

        If lvIncomes.Visible = True Then
            ChangeAccount(lvIncomes, "I", False)
            Exit Sub
        End If

        If lvCommitment.Visible = True Then
            ChangeAccount(lvCommitment, "C", False)
            Exit Sub
        End If

        If lvDebit.Visible = True Then
            ChangeAccount(lvDebit, "D", False)
            Exit Sub
        End If

        If lvPassport.Visible = True Then
            ChangeAccount(lvPassport, "P", False)
            Exit Sub
        End If

        If lvSuggestions.Visible = True Then
            ChangeAccount(lvSuggestions, "Suggestion", False)
            Exit Sub
        End If

        If lvCustomGroupName.Visible = True Then
            ChangeAccount(lvCustomGroupName, "G", False)
            ' Renaming a group also changes what the personal item list shows, so that section is
            ' refreshed here as well.
            If Me.AMAState.MassaAllSectionKey = "PersonalItemList" Then
                OBVEVO.UIBase.AMABaseController.Instance.DoCommand("Refresh")
            End If
            Exit Sub
        End If
    End Sub
#End Region

#Region "Удаление записей"

    Private Sub btnDelete_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        ' Permission is checked here and again inside DeleteAccount. Both checks use the Delete
        ' operation, so a denial in either one stops the delete.
        Try
            If Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable( _
                    WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, _
                    AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Exit Sub
        End Try

        ' In this handler the suggestions list is checked before debit and passport, which is a
        ' different order from New and Edit. With the visibility rule, only the list on the shown
        ' tab can match either way.
        If lvExpenses.Visible = True Then
            DeleteAccount(lvExpenses, "E")
            Exit Sub
        End If

        If lvIncomes.Visible = True Then
            DeleteAccount(lvIncomes, "I")
            Exit Sub
        End If

        If lvCommitment.Visible = True Then
            DeleteAccount(lvCommitment, "C")
            Exit Sub
        End If

        If lvSuggestions.Visible = True Then
            DeleteAccount(lvSuggestions, "Suggestion")
            Exit Sub
        End If

        If lvDebit.Visible = True Then
            DeleteAccount(lvDebit, "D")
            Exit Sub
        End If

        If lvPassport.Visible = True Then
            DeleteAccount(lvPassport, "P")
            Exit Sub
        End If

        If lvCustomGroupName.Visible = True Then
            DeleteAccount(lvCustomGroupName, "G")
            ' After a group is deleted, the personal item list section is refreshed in the same
            ' way as after an add or rename.
            If Me.AMAState.MassaAllSectionKey = "PersonalItemList" Then
                OBVEVO.UIBase.AMABaseController.Instance.DoCommand("Refresh")
            End If
            Exit Sub
        End If
    End Sub

#End Region

#Region "  Методы "

    ''' <summary>
    ''' Rebuilds the list from the dataset, replacing all items. Add returns the new ListViewItem,
    ''' and its Tag receives category_id so DeleteAccount and ChangeAccount can cast it to Guid.
    ''' </summary>
    Private Sub RefreshListView(ByVal lookupList As ListView, ByVal ds As OBVEVO.Data.AccountDS)
        lookupList.Items.Clear()

        For Each acl As OBVEVO.Data.AccountDS.AccountCategoryRow In ds.AccountCategory
            lookupList.Items.Add(acl.category_name).Tag = acl.category_id
        Next
    End Sub

    ''' <summary>
    ''' Group overload: the item text is the group name and the Tag is group_id. ChangeAccount and
    ''' DeleteAccount pass that id to the group business object or controller.
    ''' </summary>
    Private Sub RefreshListView(ByVal lookupList As ListView, ByVal itemGroupDS As OBVEVO.Data.ItemGroupDS)
        lookupList.Items.Clear()

        For Each itemgroup As OBVEVO.Data.ItemGroupDS.ItemGroupRow In itemGroupDS.ItemGroup
            lookupList.Items.Add(itemgroup.name).Tag = itemgroup.group_id
        Next
    End Sub

    Private Sub RefreshView()
        ' Loads every commitment kind, whatever the procedure. Each Tag holds commitment_id.
        Dim item As OBVEVO.Data.CommitmentDS = OBVEVO.Data.BO.CommitmentBO.GetAll()

        lvCommitment.Items.Clear()

        For Each row As OBVEVO.Data.CommitmentDS.CommitmentRow In item.Commitment
            lvCommitment.Items.Add(row.commitment_name).Tag = row.commitment_id
        Next
    End Sub

    Private Sub RefreshSuggestionsView()
        ' Each Tag holds id_suggestion. IsCustom, GetById and Delete later use it as a Guid.
        Dim item As OBVEVO.Data.SuggestionDS = OBVEVO.Data.SuggestionBO.GetAll()

        lvSuggestions.Items.Clear()

        For Each row As OBVEVO.Data.SuggestionDS.SuggestionRow In item.Suggestion
            lvSuggestions.Items.Add(row.suggestion_text).Tag = row.id_suggestion
        Next
    End Sub

#End Region


#Region "Добавление/редактированиеи удаление вида расходов/доходов"

    Private Sub DeleteAccount(ByVal lookupList As ListView, ByVal et As String)

        Try
            If Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable( _
                    WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, _
                    AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Exit Sub
        End Try


        ' The "Suggestion" code sends deletion to SuggestionBO instead of AccountCategoryBO.
        Dim isSuggestion As Boolean = et = "Suggestion"

        ' Suggestions not flagged as custom are refused before the confirmation prompt appears.
        ' New suggestions created by ChangeAccount are always flagged custom, so only those can be
        ' removed.
        If lookupList.SelectedItems.Count <> 0 Then
            If isSuggestion Then
                If Not OBVEVO.Data.SuggestionBO.IsCustom(CType(lookupList.SelectedItems(0).Tag, System.Guid)) Then
                    Alert.Warning(Me, "Системные предложения не полежат удалению или редактированию.")
                    Exit Sub
                End If

            End If
        End If

        ' Nothing is deleted if the list has no selection or the user answers No. Only the first
        ' selected item is used, even when several are selected.
        If lookupList.SelectedItems.Count <> 0 AndAlso Alert.YesNo(Me, "Вы действительно хотите удалить выбранную запись?") Then
            If isSuggestion Then
                OBVEVO.Data.SuggestionBO.Delete(CType(lookupList.SelectedItems(0).Tag, System.Guid), Nothing)
                RefreshSuggestionsView()
            Else
                If et = "C" Then
                    OBVEVO.Data.BO.CommitmentBO.Delete(CType(lookupList.SelectedItems(0).Tag, System.Guid))
                    RefreshView()
                Else
                    ' The expense check depends on lvExpenses being visible, not on et. An expense
                    ' category that any budget setting still references is refused, and the
                    ' warning lists those settings using the text from GetMessageForDel.
                    If lvExpenses.Visible Then
                        Dim bssds As OBVEVO.Data.BudgetSettingsDS
                        bssds = OBVEVO.Data.BO.BudgetSettingsBO.GetByCategoryID(CType(lookupList.SelectedItems(0).Tag, System.Guid))
                        If bssds.BudgetSettings.Count > 0 Then
                            Alert.Warning(Me, "Вид расходов '" & lookupList.SelectedItems(0).Text & "' не может быть удален, т.к." & Chr(13) & Chr(10) _
                                & "привязан к следующим статьям бюджета:" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & OBVEVO.Data.BO.BudgetSettingsBO.GetMessageForDel(bssds))
                            Exit Sub
                        End If
                    End If

                    ' A group is refused while any item in any procedure still belongs to it.
                    ' Otherwise it is deleted and the group list is reloaded from
                    ' GetCustomGroupForPhysicList.
                    If lvCustomGroupName.Visible Then
                        Dim itemlistds As OBVEVO.Data.ItemListDS
                        itemlistds = OBVEVO.Data.BO.ItemListBO.GetAllByGroup(CType(lookupList.SelectedItems(0).Tag, System.Guid))
                        If itemlistds.ItemList.Count > 0 Then
                            Alert.Warning(Me, "Группа '" & lookupList.SelectedItems(0).Text & "' не может быть удалена." _
                                & " В одной из процедур зарегистрированы объекты имущества принадлежащие этой группе.")
                            Exit Sub
                        Else
                            OBVEVO.Data.BO.ItemGroupBO.Delete(CType(lookupList.SelectedItems(0).Tag, System.Guid))
                            RefreshListView(lookupList, OBVEVO.Data.BO.ItemGroupBO.GetCustomGroupForPhysicList)
                        End If
                    End If

                    ' Every non-group code that reaches here ("E", "I", "D", "P") is deleted as an
                    ' account category. The list is then reloaded with GetByType and the same
                    ' code.
                    If Not lvCustomGroupName.Visible Then
                        OBVEVO.Data.BO.AccountCategoryBO.Delete(CType(lookupList.SelectedItems(0).Tag, Global.System.Guid))
                        RefreshListView(lookupList, OBVEVO.Data.BO.AccountCategoryBO.GetByType(et))
                    End If
                End If
            End If
        End If
    End Sub


    Private Sub ChangeAccount(ByVal lookupList As ListView, ByVal et As String, ByVal IsNew As Boolean)
        ' The body runs when adding, or when editing with an item selected. An edit with no
        ' selection returns without doing anything.
        If Not (lookupList.SelectedItems.Count = 0 AndAlso Not IsNew) Then
            Dim name As String = String.Empty
            Dim newname As String = String.Empty
            ' is_nonvoting is True only for the commitments list ("C"). NonVoting carries that
            ' commitment's non-voting flag into the prompt and on to the saved row. For all other
            ' codes it stays False.
            Dim is_nonvoting As Boolean = et = "C"
            Dim obj As Object
            Dim NonVoting As Boolean = False
            Dim isSuggestion As Boolean = et = "Suggestion"

            ' In edit mode, name becomes the prompt title and newname is filled with the selected
            ' item's current text.
            If Not IsNew Then
                If isSuggestion Then
                    If Not OBVEVO.Data.SuggestionBO.IsCustom(CType(lookupList.SelectedItems(0).Tag, System.Guid)) Then
                        Alert.Warning(Me, "Системные предложения не полежат удалению или редактированию.")
                        Exit Sub
                    End If
                    ' "Suggestion" matches no case in the Select below, so this title is kept. For
                    ' example, editing a suggestion shows the title "Предложение ВУ" with the
                    ' suggestion's text prefilled.
                    name = "Предложение ВУ"
                End If

                If is_nonvoting Then
                    name = "Вид обязательств"

                    If is_nonvoting Then
                        ' Reads the stored flag so the prompt opens showing the commitment's
                        ' current non-voting state.
                        NonVoting = (OBVEVO.Data.BO.CommitmentBO.IsNonVoting(CType(lookupList.SelectedItems(0).Tag, System.Guid)))
                    Else
                        NonVoting = False
                    End If
                Else
                    Select Case et
                        Case "E" : name = "Вид расходов"
                        Case "I" : name = "Источник поступлений"
                        Case "D" : name = "Цель расходов"
                        Case "P" : name = "Вид документа"
                        Case "G" : name = "Группа"
                    End Select

                End If

                newname = lookupList.SelectedItems(0).Text
            Else

                ' For a new record, the title and the default text are the same string. A code
                ' with no matching case leaves both empty.
                If isSuggestion Then
                    name = "Новое предложение ВУ"
                    newname = "Новое предложение ВУ"
                ElseIf is_nonvoting Then
                    name = "Новый вид обязательств"
                    newname = "Новый вид обязательств"
                Else
                    Select Case et
                        Case "E" : name = "Новый вид расходов"
                            newname = "Новый вид расходов"
                        Case "I" : name = "Новый источник поступлений"
                            newname = "Новый источник поступлений"
                        Case "D" : name = "Новая цель расходов"
                            newname = "Новая цель расходов"
                        Case "P" : name = "Новый вид документа"
                            newname = "Новый вид документа"
                        Case "G" : name = "Новая группа имущества гражданина"
                            newname = "Новая группа имущества гражданина"
                    End Select
                End If
            End If

            ' Collects the text of every item in the list and passes it to FormPromptParam.Show.
            Dim ItemsArray As New System.Collections.Generic.List(Of String)
            For Each item As ListViewItem In lookupList.Items
                ItemsArray.Add(item.Text)
            Next

            If Not IsNew Then
                ' In edit mode the item's own current text is removed from the collection.
                ' List.Remove drops only the first match, so if two items share that text, one
                ' copy remains.
                ItemsArray.Remove(newname)
            End If

            ' The prompt's return value replaces newname. An empty string skips saving, but the
            ' list below is still reloaded.
            newname = FormPromptParam.Show(Me, name, newname, NonVoting, False, ItemsArray, is_nonvoting)

            If newname <> String.Empty Then
                If IsNew Then
                    If isSuggestion Then
                        Dim ds As OBVEVO.Data.SuggestionDS = New OBVEVO.Data.SuggestionDS
                        ' The row is added to its table before the values are written, and then
                        ' the dataset goes to Create. Setting custom to True is what lets
                        ' DeleteAccount and the edit path accept this suggestion later.
                        Dim sa As OBVEVO.Data.SuggestionDS.SuggestionRow = OBVEVO.Data.SuggestionBO.NewSuggestionRow(ds)

                        ds.Suggestion.AddSuggestionRow(sa)
                        OBVEVO.Data.DBCommon.SetDbValue(sa, "suggestion_text", newname, OBVEVO.Data.DBCommon.DBTypeEnum.String)
                        OBVEVO.Data.DBCommon.SetDbValue(sa, "custom", True, OBVEVO.Data.DBCommon.DBTypeEnum.Boolean)

                        OBVEVO.Data.SuggestionBO.Create(ds, Nothing)
                    ElseIf is_nonvoting Then
                        Dim ds As OBVEVO.Data.CommitmentDS = New OBVEVO.Data.CommitmentDS
                        ' A new commitment stores the name and the NonVoting value from the prompt
                        ' in the same way, through SetDbValue, before Create.
                        Dim dr As OBVEVO.Data.CommitmentDS.CommitmentRow = OBVEVO.Data.BO.CommitmentBO.NewCommitmentRow(ds)

                        ds.Commitment.AddCommitmentRow(dr)
                        OBVEVO.Data.DBCommon.SetDbValue(dr, "commitment_name", newname, OBVEVO.Data.DBCommon.DBTypeEnum.String)
                        OBVEVO.Data.DBCommon.SetDbValue(dr, "non_voting", NonVoting, OBVEVO.Data.DBCommon.DBTypeEnum.Boolean)

                        OBVEVO.Data.BO.CommitmentBO.Create(ds, Nothing)
                    Else
                        If et = "G" Then
                            Dim itemGroupDS As New OBVEVO.Data.ItemGroupDS
                            ' A new group is marked as a custom personal property group with
                            ' group_type, kind and showall fixed. GetCustomGroupForPhysicList then
                            ' returns it in the reload below.
                            Dim itemGroupRow As OBVEVO.Data.ItemGroupDS.ItemGroupRow = OBVEVO.Data.BO.ItemGroupBO.NewItemGroupRow(itemGroupDS)
                            itemGroupDS.ItemGroup.AddItemGroupRow(itemGroupRow)
                            itemGroupRow.name = newname
                            itemGroupRow.is_personal_property_group = True
                            itemGroupRow.group_type = 0
                            itemGroupRow.iscustom = True
                            itemGroupRow.kind = 0
                            itemGroupRow.showall = False

                            OBVEVO.Data.BO.ItemGroupBO.Create(itemGroupDS)

                        Else
                            ' Every other code creates an account category from just the name and
                            ' the type code that GetByType uses to read it back.
                            OBVEVO.Data.BO.AccountCategoryBO.Create(newname, et)
                        End If
                    End If

                Else
                    If isSuggestion Then
                        obj = lookupList.SelectedItems(0).Tag
                        ' The row is re-read by its Guid Tag and the first row is updated. The
                        ' custom flag is written as True again, so an edited suggestion stays
                        ' editable.
                        Dim ds As OBVEVO.Data.SuggestionDS = OBVEVO.Data.SuggestionBO.GetById(CType(obj, System.Guid))
                        Dim row As OBVEVO.Data.SuggestionDS.SuggestionRow = ds.Suggestion(0)

                        OBVEVO.Data.DBCommon.SetDbValue(row, "suggestion_text", newname, OBVEVO.Data.DBCommon.DBTypeEnum.String)
                        OBVEVO.Data.DBCommon.SetDbValue(row, "custom", True, OBVEVO.Data.DBCommon.DBTypeEnum.Boolean)
                        OBVEVO.Data.SuggestionBO.Update(ds, Nothing)
                    ElseIf is_nonvoting Then
                        obj = lookupList.SelectedItems(0).Tag
                        Dim ds As OBVEVO.Data.CommitmentDS = OBVEVO.Data.BO.CommitmentBO.GetById(CType(obj, System.Guid))
                        Dim row As OBVEVO.Data.CommitmentDS.CommitmentRow = ds.Commitment(0)

                        OBVEVO.Data.DBCommon.SetDbValue(row, "commitment_name", newname, OBVEVO.Data.DBCommon.DBTypeEnum.String)
                        OBVEVO.Data.DBCommon.SetDbValue(row, "non_voting", NonVoting, OBVEVO.Data.DBCommon.DBTypeEnum.Boolean)
                        ' The commitment's name and non-voting flag are updated together, even if
                        ' only one of them changed.
                        OBVEVO.Data.BO.CommitmentBO.Update(ds)
                    Else
                        If et = "G" Then
                            Dim group_id As Guid
                            group_id = CType(lookupList.SelectedItems(0).Tag, Global.System.Guid)
                            ' Group renames go through the personal property controller rather
                            ' than ItemGroupBO. The controller is built on the shared DB
                            ' connection with Guid.Empty, loads the group by id and saves it with
                            ' the new Title.
                            Dim itemGroupController As New GARTARO.PersonalProperty.Core.PersonalPropertyController(OBVEVO.Data.DB.g_Connection, Guid.Empty)
                            Dim group As OBVEVO.Domain.PersonalProperty.PersonalPropertyGroup = itemGroupController.GetPersonalPropertyGroupById(group_id)
                            group.Title = newname
                            itemGroupController.UpdatePersonalPropertyGroup(group)
                        Else
                            ' Account categories are renamed by id. Their type code is not sent
                            ' again.
                            OBVEVO.Data.BO.AccountCategoryBO.Update(CType(lookupList.SelectedItems(0).Tag, Global.System.Guid), newname)
                        End If

                    End If

                End If
            End If

            ' Only the list that was changed is reloaded. Commitments and suggestions use their
            ' own loaders and return early. Groups and account categories reuse the
            ' RefreshListView overloads.
            If is_nonvoting Then
                RefreshView()
                Exit Sub
            End If

            If isSuggestion Then
                RefreshSuggestionsView()
                Exit Sub
            End If
            If et = "G" Then
                RefreshListView(lookupList, OBVEVO.Data.BO.ItemGroupBO.GetCustomGroupForPhysicList)
            Else
                RefreshListView(lookupList, OBVEVO.Data.BO.AccountCategoryBO.GetByType(et))
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
