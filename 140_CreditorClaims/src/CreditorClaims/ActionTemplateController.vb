' Drives the action-template grid by deciding which commands are enabled, dispatching them, and
' running the create, edit, delete and procedure-selection flows. DoCommand is the entry point: it
' checks EnabledCommand, shows a wait cursor and routes the id to a private handler. Most handlers
' finish by sending "Refresh" back through DoCommand, which falls through to the base class.
' Deletion is split into steps. DeleteActionTmp gathers dependency text through
' CollectActionStatuses and CollectDocuments, and ConfirmAndDelete then blocks, asks or deletes.
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports System.Windows.Forms
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class ActionTemplateController
    Inherits GridViewBase
    ''' <summary>
    ''' The constructor overwrites this, so each new controller replaces the previous one here.
    ''' </summary>
    Shared m_Instance As ActionTemplateController = Nothing
    Sub New(view As IView)
        MyBase.New(view)
        m_Instance = Me
    End Sub

    Public Shared Property ActionTplControllerInstance() As ActionTemplateController
        Get
            Return m_Instance
        End Get
        Set(ByVal value As ActionTemplateController)
            m_Instance = value
        End Set
    End Property
    ''' <summary>
    ''' The constructor already stores the new object in m_Instance, so this assignment writes the
    ''' same object a second time.
    ''' </summary>
    Public Shared Sub CreateInstance(view As IView)
        m_Instance = New ActionTemplateController(view)
    End Sub

    ''' <summary>
    ''' Edit-type ids also require AMAState.IsSingle, but delete ids do not, so delete can run on a
    ''' multi-row selection; NewTplAction and every other id use the base rules.
    ''' </summary>
    Public Overrides Function EnabledCommand(commandId As String) As Boolean
        Dim enabled As Boolean = True
        Select Case commandId
            Case "EditTplAction", "DClick", "BEnter"
                enabled = AMAState.IsCanEditDelActionTpl AndAlso AMAState.IsSingle
            Case "DeleteTplAction", "BDelete"
                enabled = AMAState.IsCanEditDelActionTpl
            Case Else
                Return MyBase.EnabledCommand(commandId)
        End Select
        Return enabled
    End Function
    Public Overrides Function CheckedCommand(commandId As String) As Boolean
        Return MyBase.CheckedCommand(commandId)
    End Function
    Public Overrides Sub DoCommand(commandId As String)
        ' A disabled command is dropped silently, and the cursor is left unchanged.
        If EnabledCommand(commandId) Then
            GAppContext.Instance.MainForm.Cursor = Windows.Forms.Cursors.WaitCursor
            Try
                Select Case commandId
                    Case "NewTplAction", "BInsert"
                        NewProcess()
                    Case "EditTplAction", "DClick", "BEnter"
                        EditProcess()
                    Case "DeleteTplAction", "BDelete"
                        DeleteActionTmp()
                    Case "RefreshTplActionList"
                        RefreshTplActionList()
                    Case "SelectProcedure"
                        SelectProcedure()
                    Case "FillProcedureList"
                        FillProcedureList()
                    Case "ResizeCtrl"
                        ResizeCtrl()
                    ' The empty branch makes this id do nothing and keeps it from reaching the
                    ' base class.
                    Case "CreateSectionMenu"
                    Case Else
                        MyBase.DoCommand(commandId)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Windows.Forms.Cursors.Default
            End Try
        End If
    End Sub

    Public Shared ReadOnly Property PanelActions() As MenuItem2()
        Get
            Return New MenuItem2() {
                New MenuItem2(TemplateActions.NewTemplate, ActionVisibility.Proc),
                New MenuItem2(TemplateActions.EditTemplate, ActionVisibility.Group),
                New MenuItem2(TemplateActions.DeleteTemplate, ActionVisibility.Group),
                New MenuItem2(TemplateActions.RefreshTemplate, ActionVisibility.Group)
            }
        End Get
    End Property


    ''' <summary>
    ''' The toolbar and the popup expose the same three template actions; refresh appears only in
    ''' GridActions.
    ''' </summary>
    Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {TemplateActions.NewTemplate, TemplateActions.EditTemplate, TemplateActions.DeleteTemplate}
        End Get
    End Property


    Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {TemplateActions.NewTemplate, TemplateActions.EditTemplate, TemplateActions.DeleteTemplate}
        End Get
    End Property

    Public Overrides ReadOnly Property PrintActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {GridViewBase.ActionDefinitions.GridReportAction, GridViewBase.ActionDefinitions.GridReportWordAction}
        End Get
    End Property

    Public Overrides ReadOnly Property GridActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {TemplateActions.RefreshTemplate}
        End Get
    End Property

    ''' <summary>
    ''' With custom=True the form gets Guid.Empty and creates a new template; with False it gets the
    ''' current row's action_id and edits that template. Only an OK result refreshes the grid.
    ''' </summary>
    Private Sub EditActionTmp(ByVal custom As Boolean)
        Dim actionRow As ActionDS.ActionRow = AMAState.CurrentRow
        Dim action_id As Guid = Guid.Empty
        If Not custom Then action_id = actionRow.action_id
        Using form As New ActionTemplateForm2(Guid.Empty, AMAState.ProcedureID, Guid.Empty, action_id, False)
            If form.ShowDialog(CType(AMAState, TemplateState2).FormActionTemplate) = DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Using
    End Sub

    Private Sub NewProcess()
        EditActionTmp(True)
    End Sub

    Private Sub EditProcess()
        EditActionTmp(False)
    End Sub

    ''' <summary>
    ''' Finds this template's status rows under the resolved manager-procedure link and lists each
    ''' linked manager-procedure row as "n. p_shortname: d_name". Completed statuses go to type and
    ''' set type_; the rest go to mess and set mess_. The flags are only ever set to True here.
    ''' Counters restart at 1 on each call, so two calls that each find one completed status both
    ''' append a "1." line.
    ''' </summary>
    Private Sub CollectActionStatuses(ByVal type As System.Text.StringBuilder, ByVal mess As System.Text.StringBuilder, ByRef type_ As Boolean, ByRef mess_ As Boolean, ByVal action As ActionDS.ActionRow, ByVal process_id As Guid, ByVal manager_id As Guid)

        Dim i As Integer = 1
        Dim j As Integer = 1
        Dim actStatus As ActionStatusDS = BO.ActionStatusBO.GetByID(BO.ManagerProcedureBO.GetManProcID(process_id, action.procedure_id, manager_id, Nothing), action.action_id)
        For Each item As ActionStatusDS.ActionStatusRow In actStatus.ActionStatus
            Dim dataMngr As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(item.manproc_id)

            For Each rw As ManagerProcedureDS.ManagerProcedureRow In dataMngr.ManagerProcedure
                If item.done_action Then
                    type.Append(vbCrLf).Append(i).Append(". ").Append(rw.p_shortname).Append(": ").Append(rw.d_name)
                    type_ = True
                    i += 1
                Else
                    mess.Append(vbCrLf).Append(j).Append(". ").Append(rw.p_shortname).Append(": ").Append(rw.d_name)
                    mess_ = True
                    j += 1
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' Appends each archived document as "k. document_name" and sets the flag; an empty result
    ''' leaves both the text and the flag untouched.
    ''' </summary>
    Private Sub CollectDocuments(ByVal mess_Efrsb As System.Text.StringBuilder, ByRef mess_Efrsb_ As Boolean, ByVal action As ActionDS.ActionRow, ByVal process_id As Guid, ByVal manager_id As Guid)

        Dim k As Integer = 1

        Dim curDocuments As DocumentArchiveDS = _
            BO.DocumentArchiveBO.GetListByKeys(BO.ManagerProcedureBO.GetManProcID(process_id, action.procedure_id, manager_id, Nothing), action.action_id)


        For Each doc As DocumentArchiveDS.DocumentArchiveRow In curDocuments.DocumentArchive
            mess_Efrsb.Append(vbCrLf).Append(k).Append(". ").Append(doc.document_name)
            mess_Efrsb_ = True
            k += 1
        Next

    End Sub

    ''' <summary>
    ''' A completed status blocks deletion with a warning. With no dependencies the template is
    ''' deleted without a question. Otherwise the lists are shown and deletion waits for a Yes.
    ''' </summary>
    Private Sub ConfirmAndDelete(ByVal action As ActionDS.ActionRow, ByVal type_ As Boolean, ByVal mess_ As Boolean, ByVal mess_Efrsb_ As Boolean, _
                                        ByVal type As String, ByVal mess_Efrsb As String, ByVal mess As String)

        Dim name As String = String.Concat("""", action.name, """")

        If type_ Then
            'при удалении процедуры необходимо показать сообщ
            Alert.Warning(CType(AMAState, TemplateState2).FormActionTemplate, type)
            Exit Sub
        Else
            If Not mess_ AndAlso Not mess_Efrsb_ Then
                BO.ActionBO.Delete(action.action_id)
                Exit Sub
            End If
        End If

        Dim message As String = String.Concat("При удалении шаблона мероприятия ", name, " будут удалены связанные с ним записи: ")
        If mess_Efrsb_ Then
            message = String.Concat(message, vbCrLf, vbCrLf, mess_Efrsb)
        End If
        If mess_ Then
            message = String.Concat(message, vbCrLf, vbCrLf, mess)
        End If

        If Alert.YesNo(CType(AMAState, TemplateState2).FormActionTemplate, String.Concat(message, vbCrLf, vbCrLf, "Вы уверены, что желаете удалить шаблон мероприятия?")) Then
            BO.ActionBO.Delete(action.action_id)
        End If
    End Sub

    ''' <summary>
    ''' Asks once for the whole selection, then processes only the selected rows whose custom flag
    ''' is set. Managers and debtors are loaded before the prompt and reused for every row.
    ''' </summary>
    Private Sub DeleteActionTmp()

        Dim mess_Efrsb As New System.Text.StringBuilder
        Dim mess As New System.Text.StringBuilder
        Dim type As New System.Text.StringBuilder
        Dim mess_Efrsb_, mess_, type_ As Boolean
        Dim dataMngr As ManagerDS = BO.ManagerBO.GetAll(Nothing)

        Dim dsDeptor As DeptorDS = BO.DeptorBO.GetAll(True)

        If Alert.YesNo(CType(AMAState, TemplateState2).FormActionTemplate, "Вы уверены, что хотите удалить шаблоны предприятий?") Then

            For Each selRow As ActionDS.ActionRow In AMAState.SelectedRows

                If selRow.custom Then

                    ' Headers are appended before any lookup, so the builders are never empty;
                    ' only the flags decide which lists ConfirmAndDelete shows.
                    Dim message As String = String.Concat("""", selRow.name, """")
                    type.Append("Удаление шаблона мероприятия ").Append(message).Append(" невозможно, поскольку существует закрытое мероприятие по процедуре:")
                    mess_Efrsb.Append("Отчет по мероприятию ").Append(" в процедурах ")
                    mess.Append("В архиве документов ").Append(" записи по документам:")

                    ' Tries every manager/debtor pair, so 3 managers and 10 debtors give 30
                    ' passes, each with its own lookups.
                    For Each r As ManagerDS.ManagerRow In dataMngr.Manager
                        For Each doc As DeptorDS.DeptorRow In dsDeptor.Deptor
                            Me.CollectActionStatuses(type, mess_Efrsb, type_, mess_, selRow, r.manager_id, doc.deptor_id)
                            Me.CollectDocuments(mess, mess_Efrsb_, selRow, r.manager_id, doc.deptor_id)
                        Next
                    Next

                    ' Open statuses are collected in mess_Efrsb and flagged by mess_, and
                    ' documents in mess flagged by mess_Efrsb_. These arguments pair each text
                    ' with its matching flag in ConfirmAndDelete.
                    Me.ConfirmAndDelete(selRow, type_, mess_, mess_Efrsb_, type.ToString, mess.ToString, mess_Efrsb.ToString)

                    ' Resets the flags and builders so one template's dependencies do not carry
                    ' over to the next.
                    mess_Efrsb_ = False
                    mess_ = False
                    type_ = False
                    mess.Length = 0 : type.Length = 0 : mess_Efrsb.Length = 0

                End If

            Next

        End If

        ' Runs even when the user answered No.
        DoCommand("Refresh")

    End Sub

    Private Sub RefreshTplActionList()
        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Each menu item's Tag carries its ProcedureItem2, so the click handler can read the id. The
    ''' current procedure is shown checked.
    ''' </summary>
    Private Function GetSelectProcMenu() As ContextMenu
        Dim aMenu As New ContextMenu
        For Each itm As ProcedureItem2 In AMAState.ActivityItems
            Dim m As New UiCommandHelper.TaggedMenuItem(itm.ToString)
            m.Tag = itm
            AddHandler m.Click, AddressOf OnProcMenuItemClick
            If itm.ProcedureId = AMAState.ProcedureID Then
                m.Checked = True
            End If
            aMenu.MenuItems.Add(m)
        Next
        Return aMenu
    End Function

    Private Sub OnProcMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim itm As ProcedureItem2 = CType(CType(sender, UiCommandHelper.TaggedMenuItem).Tag, ProcedureItem2)

        ' A menu item without a tag clears the procedure filter to Guid.Empty.
        If itm Is Nothing Then
            SetProcedure(Guid.Empty)
        Else
            SetProcedure(itm.ProcedureId)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the grid, then the procedure caption, then the toolbar.
    ''' </summary>
    Protected Sub SetProcedure(ByVal processID As Guid)
        CType(AMAState, TemplateState2).ProcedureID = processID
        RefreshPanelActions_RefreshView()

    End Sub

    Private Sub RefreshPanelActions_RefreshView()
        DoCommand("Refresh")
        CType(AMAState, TemplateState2).FormActionTemplate.UpdateProcedureName()
        AMAState.MainForm.RefreshToolbar()
    End Sub

    Private Sub SelectProcedure()
        Dim state As TemplateState2 = CType(AMAState, TemplateState2)
        ' Up to 10 procedures appear as a popup menu at the mouse, and 11 or more open a lookup
        ' dialog. Only an OK from the dialog changes the procedure.
        If state.ActivityItems.Count < 11 Then
            UiCommandHelper.ShowContextMenuAt(GetSelectProcMenu(), state.FormActionTemplate.toolbarMain, Control.MousePosition)
        Else
            Using form As New ProcedureListLookupForm(state.FormActionTemplate.toolbarMain)
                If form.ShowDialog(state.FormActionTemplate) = DialogResult.OK Then
                    SetProcedure(form.ProcedureID)
                End If
            End Using
        End If

    End Sub


    ''' <summary>
    ''' Rebuilds the procedure list. If ProcedureID no longer matches any item, it is reset to
    ''' Guid.Empty so the grid does not filter by a procedure that is not in the list.
    ''' </summary>
    Private Sub FillProcedureList()
        AMAState.ActivityItems.Clear()

        Dim MPDS As ProcedureDS = BO.ProcedureBO.GetAllExceptOld
        For Each dr As ProcedureDS.ProcedureRow In MPDS.Procedure.Rows
            AMAState.ActivityItems.Add(New ProcedureItem2(dr.readablename, dr.procedure_id))
        Next

        If CType(AMAState, TemplateState2).CurrentActivityItem Is Nothing Then
            AMAState.ProcedureID = Guid.Empty
        End If
    End Sub


    Private Sub ResizeCtrl()
        BaseXceedListControl.SetXceedColumnWidth(CType(AMAState, TemplateState2).GridContentView.ContentViewGrid.Grid, 4)

    End Sub

    ''' <summary>
    ''' These ids are the strings that EnabledCommand and DoCommand match, so renaming one breaks
    ''' its dispatch.
    ''' </summary>
    Public Class TemplateActions
        Public Shared NewTemplate As New OBVEVO.UIBase.Action("NewTplAction", "Создать шаблон мероприятия", "new_action.png")
        Public Shared EditTemplate As New OBVEVO.UIBase.Action("EditTplAction", "Свойства шаблона мероприятия", "property_action.png")
        Public Shared DeleteTemplate As New OBVEVO.UIBase.Action("DeleteTplAction", "Удалить шаблон мероприятия", "del.gif")
        Public Shared RefreshTemplate As New OBVEVO.UIBase.Action("RefreshTplActionList", "Обновить", "refresh.gif")

    End Class
End Class
End Namespace
