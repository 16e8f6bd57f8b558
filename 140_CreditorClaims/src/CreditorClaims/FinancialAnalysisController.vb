' Grid controller for the financial analysis records of the current procedure
' (AMAState.ManProcId). It maps command strings from the toolbar, the context menu, grid keys and
' double-clicks to handlers that open modal forms for creating, editing, filling, cloning or
' deleting a record. The shared FinalaizID is read as the target record by every handler except
' create, and this class never assigns it. After a dialog ends with OK, or after a delete, a
' handler sets FinanalysisJsonBuilder.CurrentId and then issues "Refresh". In the enterprise
' edition, create, clone and delete first check the user's rights on the procedure's project
' group.
Option Explicit On
Option Strict Off
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.FA
Imports OBVEVO.Domain.FA
Imports GARTARO.Domain
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports App.Balance

Namespace CreditorClaims
Public Class FinancialAnalysisController

    Inherits GridViewBase

    ''' <summary>
    ''' The record that properties, fill, clone and delete act on. Nothing in this class writes it,
    ''' so it must already hold the selected record's id before those commands run.
    ''' </summary>
    Public Shared Property FinalaizID As Guid


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        ' Each new controller replaces the shared instance, so the most recently built controller
        ' is the one that FAControllerInstance returns.
        FAControllerInstance = Me
    End Sub

    ''' <summary>
    ''' Создание экземпляра класса
    ''' </summary>
    Public Shared Sub CreateInstance(ByVal view As IView)
        ' The constructor has already stored the new object in FAControllerInstance, so this
        ' assignment stores the same object again.
        FAControllerInstance = New FinancialAnalysisController(view)
    End Sub

    ''' <summary>
    ''' Экземпляр класса FAController
    ''' </summary>
    Public Shared Property FAControllerInstance As FinancialAnalysisController
    
    ''' <summary>
    ''' Доступность команды
    ''' </summary>
    ''' <param name="command">Идентификан иция действия</param>
    ''' <returns>1 - Команда доступна, 0 - Команда не доступна</returns>
    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        ' There are no command-specific cases, so availability comes entirely from the base class.
        ' Because DoCommand checks this first, a command the base class disables never reaches a
        ' handler.
        Select Case command
            Case Else
                Return MyBase.EnabledCommand(command)
        End Select
    End Function

    ''' <param name="command">Идентификан иция действия</param>
    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        Return MyBase.CheckedCommand(command)
    End Function

    ''' <param name="command">Идентификан иция действия</param>
    Public Overrides Sub DoCommand(ByVal command As String)
        If Not EnabledCommand(command) Then
            Return
        End If
        ' The Finally block restores the cursor even when a handler throws. Exceptions, including
        ' those rethrown by the permission checks, end in the error box here rather than reaching
        ' the caller.
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case command
                Case "ServiceInstruction"
                    System.Diagnostics.Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.ProcedureAction))
                ' Toolbar command ids share handlers with grid key and mouse aliases: "BInsert"
                ' creates a record, and "BEnter" or "DClick" opens its properties.
                Case "NewFinanaliz", "BInsert"
                    CreateFinanaliz()

                Case "ShowFinanalizProps", "BEnter", "DClick"
                    ShowFinanalizProps()

                Case "FinanalizData"
                    FinanalizData()

                Case "DeleteFinanaliz", "BDelete"
                    DeleteFinanaliz()
                Case "CloneFinanaliz"
                    CloneFinanaliz()

                Case "Refresh"
                    ' For a physical debtor, a refresh is passed to the base class as
                    ' "ActionSection" instead of "Refresh".
                    If AMAState.IsPhysicalDeptor Then
                        MyBase.DoCommand("ActionSection")
                    Else
                        MyBase.DoCommand(command)
                    End If
                Case Else
                    MyBase.DoCommand(command)
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

#Region "Действия раздела"

    Public Shared ReadOnly Property PanelActions() As MenuItem2()
        Get
            ' The array is empty, so this section contributes no panel actions.
            Return New MenuItem2() {}
        End Get
    End Property

#End Region

#Region "Действия на панели инструментов"

    Public Overrides ReadOnly Property ToolbarActions() As Action()
        Get
            ' The toolbar offers Add but not Properties. The popup menu is the reverse.
            Return New Action() _
                    {
                        FinanalizActions.AddAction,
                        FinanalizActions.FillBalanceAction,
                        FinanalizActions.CloneAction,
                        FinanalizActions.DeleteAction
                    }
        End Get
    End Property

#End Region

#Region "Действия в контекстном меню"


    Public Overrides ReadOnly Property PopupActions() As Action()
        Get
            Return New Action() _
                   {
                                FinanalizActions.PropertiesAction,
                                FinanalizActions.FillBalanceAction,
                                FinanalizActions.CloneAction,
                                FinanalizActions.DeleteAction
                   }
        End Get
    End Property

#End Region

#Region "Действия в области печати"

    Public Overrides ReadOnly Property PrintActions() As Action()
        Get
            Return New Action() _
                   {
                   GridViewBase.ActionDefinitions.GridReportAction
                   }
        End Get
    End Property

 
#End Region
    ''' <summary>
    ''' A single dialog handles both a new record (finanalizId = Guid.Empty) and an existing one. On
    ''' OK, the resulting id becomes FinanalysisJsonBuilder.CurrentId before the grid refreshes.
    ''' </summary>
    Private Sub CreateFinanaliz(ByVal finanalizId As Guid)
        Dim pf As New FinanalizPropertiesForm(finanalizId, AMAState.ManProcId, WorkspaceState.CurrentUser.Id)
        ' Takes the first row of the procedure's data to prefill the debtor name and procedure
        ' type. If there are no rows, this throws, and DoCommand reports the error.
        Dim by As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId).ManagerProcedure(0)
        pf.ResultsOfFAUserControl.Наименование_должника = by.d_name
        pf.ResultsOfFAUserControl.тип_процедуры = Результаты.По_названию(by.p_name)
        pf.ShowDialog(AMAState.MainForm)
        If Not pf.DialogResult = DialogResult.OK Then
            ' For a Guid, Nothing equals Guid.Empty. A cancelled dialog therefore refreshes only
            ' on the new-record path, and editing an existing record refreshes nothing.
            If finanalizId = Nothing Then
                DoCommand("Refresh")
            End If
            Return
        End If
        ' A new record's id exists only after the form has saved it, so the id is read back from
        ' pf.FinanalizID.
        If finanalizId = Guid.Empty Then
            FinanalysisJsonBuilder.CurrentId = pf.FinanalizID
        Else
            FinanalysisJsonBuilder.CurrentId = finanalizId
        End If

        DoCommand("Refresh")

    End Sub

    Private Sub CreateFinanaliz()
        ' Permission checks run only in the enterprise edition. Any exception from the group
        ' lookup or the check is rethrown, so creation does not go ahead.
        Try
            If Common.g_IsEnterprise Then
                Dim pg As ProjectGroup = ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId)
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, pg, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughAccessLevel)
                    Return
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
        ' Guid.Empty tells the shared dialog method to create a record rather than open an
        ' existing one.
        CreateFinanaliz(Guid.Empty)

    End Sub

    Private Sub ShowFinanalizProps()
        CreateFinanaliz(FinalaizID)
    End Sub

    Public Sub EditFinanalizUnit(ByVal finanalizId As Guid)


        ' The unit comes from the finanalizId argument, while the form below opens on the shared
        ' FinalaizID. FinanalizData passes the same value for both.
        Dim td As FinanalizDS = FinanalizBO.GetById(finanalizId)
        Dim unit$ = String.Empty
        ' If several rows are returned, the last row's unit is used. If none are returned, unit
        ' stays empty.
        For Each bn As FinanalizDS.FinanalizRow In td.Finanaliz
            unit$ = bn.unit
        Next
        ' The Boolean is True whenever unit is not exactly "руб.", which includes the empty case.
        ' For example, "тыс. руб." gives True and "руб." gives False.
        Dim cd As New FinanalizForm(FinalaizID, unit <> "руб.", AMAState.ManProcId)

        cd.ShowDialog(AMAState.MainForm)

        If cd.DialogResult = DialogResult.OK Then
            FinanalysisJsonBuilder.CurrentId = finanalizId
            DoCommand("Refresh")
        End If
    End Sub

    Private Sub FinanalizData()
        EditFinanalizUnit(FinalaizID)
    End Sub

    Private Sub DeleteFinanaliz()
        Try
            If Common.g_IsEnterprise Then
                Dim pg As ProjectGroup = ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId)
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, pg, AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughAccessLevel)
                    Return
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
        ' Nothing is deleted unless the user confirms. Every row that GetById returns for
        ' FinalaizID is then deleted one at a time.
        If Alert.YesNo(AMAState.MainForm, "Вы уверены, что хотите удалить запись финансового анализа?") Then
            Dim td As FinanalizDS = FinanalizBO.GetById(FinalaizID)
            Dim cd$ = String.Empty
            For Each bn As FinanalizDS.FinanalizRow In td.Finanaliz
                FinanalizBO.Delete(bn.finanaliz_id)
            Next
            ' CurrentId is set to the id just deleted before the refresh runs.
            FinanalysisJsonBuilder.CurrentId = FinalaizID
            DoCommand("Refresh")
        End If
    End Sub

    Private Sub CloneFinanaliz()

        CloneFinanaliz(FinalaizID)
    End Sub

    Private Sub CloneFinanaliz(ByVal finanalizId As Guid)
        Try
            ' Cloning is gated by the Create right, the same right as new records. A failing check
            ' is rethrown here as well.
            If Common.g_IsEnterprise Then
                Dim pg As ProjectGroup = ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId)
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, pg, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughAccessLevel)
                    Return
                End If
            End If
        Catch ex As Exception
            Throw
        End Try

        ' The clone dialog receives the procedure and the source record id, and any new record is
        ' made inside the form.
        Dim pf As New FinanalizCloneForm(AMAState.ManProcId, finanalizId)


        pf.ShowDialog(AMAState.MainForm)

        If pf.DialogResult = DialogResult.OK Then
            ' Unlike create and edit, a successful clone clears CurrentId instead of pointing it
            ' at a record.
            FinanalysisJsonBuilder.CurrentId = Nothing
            DoCommand("Refresh")
        End If


    End Sub

    Private Sub InitializeShablons()

    End Sub


#Region "Функциональные кнопки"

    ''' <summary>
    ''' Shared action definitions used by ToolbarActions and PopupActions. The first constructor
    ''' argument is the command string that DoCommand dispatches on, so renaming one breaks its
    ''' Select Case match.
    ''' </summary>
    Public Class FinanalizActions

        ''' <summary>
        ''' IsAdd is set only on this action, which marks it as the add button.
        ''' </summary>
        Public Shared AddAction As Action = New ActionToolbar _
           (
           "NewFinanaliz",
           "Создать запись финанализа",
           "TAddButton.png"
           ) With {
                .IsAdd = True,
               .IsVisibleText = True
           }

        ''' <summary>
        ''' This action does not set IsVisibleText, unlike the other four.
        ''' </summary>
        Public Shared PropertiesAction As Action = New ActionToolbar _
         (
         "ShowFinanalizProps",
         "Свойства",
         "TOpenInfo.png"
         )

        Public Shared DeleteAction As Action = New ActionToolbar _
           (
           "DeleteFinanaliz",
           "Удалить",
           "TDelete.png"
           ) With {
               .IsVisibleText = True
           }



        Public Shared FillBalanceAction As Action = New ActionToolbar _
         (
         "FinanalizData",
         "Заполнить баланс и отчет",
         "TBalance.png"
         ) With {.IsVisibleText = True}


        Public Shared CloneAction As Action = New ActionToolbar _
        (
        "CloneFinanaliz",
        "Клонировать",
        "TCopy.png"
        ) With {.IsVisibleText = True}


    End Class

#End Region

End Class
End Namespace
