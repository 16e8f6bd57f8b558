' Runs the tabbed property form of a manager procedure. Most tabs are web browser controls that
' load the same HTML page and talk to the form through scripting objects and window functions.
' InitializeBrowsers gives each browser its scripting object and loads the page, and pages report
' readiness through SetTabReady. Switching tabs checks one page against another by reading its
' JSON content and passing it to the next page's validateTab, while CollectTabData and
' ValidateAllTabs pull content and validation flags from the pages. A page's dialog requests come
' in through OpenModalBackgroundForm, run on the UI thread, and are answered to the requesting
' page by callback id in CompleteBackgroundWork. The form's own dataset is always read at row 0,
' so it must hold at least one procedure row.
Imports System.ComponentModel

Imports OBVEVO.Common
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Model

Imports GARTARO.Domain
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Data.CS.UserPermission.Forms
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections

Imports Newtonsoft.Json

Imports OBVEVO.ManagerProcedureSerialization

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements IManagerProcedurePropsExternal, IManagerProcedureForm

#Region "Поля"


#End Region

#Region "Методы"

    ''' <summary>
    ''' Wraps each MeasureInfo in a new DataMeasureInfo filled by FillData, keeping the input order.
    ''' An empty list gives an empty list, and a Nothing list throws when Count is read.
    ''' </summary>
    Public Shared Function ToDataMeasureInfos(ByVal measureInfos As List(Of MeasureInfo)) As List(Of DataMeasureInfo)
        Dim t As New List(Of DataMeasureInfo)()
        For i As Integer = 0 To measureInfos.Count - 1
            Dim act As MeasureInfo = measureInfos(i)
            Dim el As New DataMeasureInfo()
            el.FillData(act)
            t.Add(el)
        Next
        Return t
    End Function


    ''' <summary>
    ''' Each branch runs only when the user enters that tab, so the tab is checked against the
    ''' current content of the tab before it. Entering the publish tab checks it against the main
    ''' tab, and entering the other tab checks it against the publish tab.
    ''' </summary>
    Private Sub OnTabSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabProps.SelectedIndexChanged
        If tabProps.SelectedTab Is tabMeasure Then
            _measureList.SetFocusForLoading()
        End If
        If tabProps.SelectedTab Is tabPublishInfo Then
            ValidatePublishTab()
        End If
        If tabProps.SelectedTab Is tabOther Then
            ValidateAdditionalTab()
        End If
    End Sub

    ''' <summary>
    ''' Builds the label by appending a procedure-specific ending to a fixed prefix. For example,
    ''' the observation types give a label ending in "о ходе процедуры наблюдения":, and any type
    ''' not listed keeps the prefix unchanged, which ends in "о " with no closing quote.
    ''' </summary>
    Private Sub BuildOtherInformationLabel()
        Dim labelText As String = "Сведения для отображения в отчете управляющего в разделе ""Иные сведения о "
        Select Case _procedureTypeId
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor)
                labelText += "ходе конкурсного производства"":"
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)
                labelText += "ходе процедуры наблюдения"":"

            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement)
                labelText += "ходе внешнего управления"":"


            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                labelText += "ходе проведения процедуры реструктуризации долгов"":"

            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
                labelText += "ходе проведения процедуры реализации имущества должника"":"
            ' This case adds the same ending as the property realization case.
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                labelText += "ходе проведения процедуры реализации имущества должника"":"
        End Select

        lblOtherInformation.Text = labelText
    End Sub

    Public Sub ReCreateActions() Implements IManagerProcedureForm.ReCreateActions
        ManagerProcedureBO.RecreateActionForAllProcedures()
    End Sub

    Public Function GetFormAsOwner() As System.Windows.Forms.IWin32Window Implements IManagerProcedureForm.GetFormAsOwner
        Return Me
    End Function

    ''' <summary>
    ''' Reloads the procedure from the database and copies only its subsidiary value into row 0 of
    ''' the form's dataset, including a null. If the query returns no rows, the form's value is left
    ''' as it was.
    ''' </summary>
    Private Sub LoadSubsidiary()
        Dim procedures As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(_manProcId)
        If procedures.ManagerProcedure.Count > 0 Then
            Dim sourceRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = procedures.ManagerProcedure(0)
            If Not sourceRow.IssubsidiaryNull Then
                _procedureDataSet.ManagerProcedure(0).subsidiary = sourceRow.subsidiary
            Else
                _procedureDataSet.ManagerProcedure(0).SetsubsidiaryNull()
            End If
        End If
    End Sub

    Private Sub FormatDeclarationDate()
        Dim declarationText As String = String.Empty

        If (Not _procedureDataSet.ManagerProcedure(0).Isdeclaration_dateNull()) Then
            declarationText = _procedureDataSet.ManagerProcedure(0).declaration_date.ToString("dd.MM.yyyy")
        End If
    End Sub

    ''' <summary>
    ''' Метод для смены рабочей группы для данной процедуры
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ChangeProjectGroup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangerProcedureProjectGroup.Click
        ' The permission check runs only in ProPlus mode, and only the leader update operation is
        ' checked on the current project group. If the check itself throws, the error is logged
        ' and the group change still goes on to the dialog.
        Try
            'режим ПРОФ предусматривает наличие прав на работу с проверкой доступа
            If (Common.g_IsProPlus _
            AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonLeader.Update)) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughLeaderAccessLevel())

                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        Dim declaratedProcId As Integer = 5

        Dim permissionController As New UserPermissionController(DB.g_Connection)
        ' The list of groups the current user may pick from is fetched for the fixed id above and
        ' fills the choice dialog.
        Dim projectGroups As List(Of ProjectGroup) = CType(permissionController.GetAvailableProjectGroup(WorkspaceState.CurrentUser, declaratedProcId), List(Of ProjectGroup))

        ' Debtor name and short procedure name, shown in the dialog so the user can see which
        ' procedure is being moved.
        Dim description = $"{_procedureDataSet.ManagerProcedure(0).d_name}, {_procedureDataSet.ManagerProcedure(0).p_shortname}"

        Using formChooseProjectGroup As New FormChangeManagerProcedureProjectGroup(WorkspaceState.CurrentUser, projectGroups, _projectGroup.Title, description)
            If formChooseProjectGroup.ShowDialog() = DialogResult.OK Then
                Dim newGroup As ProjectGroup = formChooseProjectGroup.NewProjectGroup

                ' The database update comes first, so if it throws, the label and the dataset keep
                ' the old group and only the message is shown. A failure in the statistic call
                ' after it also shows the message, even though the group has already changed.
                Try
                    permissionController.SetProjectGroupForManProcId(_procedureDataSet.ManagerProcedure(0).manproc_id, newGroup)
                    lblProjectGroupTitle.Text = newGroup.Title

                    _procedureDataSet.ManagerProcedure(0).project_group_id = newGroup.Id

                    CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ProjectGroupByProcedureSelected, Nothing)
                Catch ex As Exception
                    MessageBox.Show($"Не удалось перенести процедуру в рабочую группу ""{newGroup.Title}""")
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Отрисовка вкладок
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DrawTabHeader(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles tabProps.DrawItem
        ' Owner-drawn tab headers: each header fills its own bounds with a background and draws
        ' its text in Segoe UI 12.
        Dim g As System.Drawing.Graphics = e.Graphics
        Dim tabText As String = Me.tabProps.TabPages(e.Index).Text
        Dim offsetY As Integer = 12
        ' This title is matched exactly and split over two lines. It is drawn 2 pixels from the
        ' top instead of 12, so the taller text still fits in the header.
        If tabText = "Привлеченные специалисты" Then
            tabText = $"Привлеченные{vbCrLf}специалисты"
            offsetY = 2
        End If
        Dim rect As System.Drawing.Rectangle = Me.tabProps.GetTabRect(e.Index)
        Dim textBrush As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        ' The selected tab gets a white background, and every other tab gets the system control
        ' color.
        If e.State = System.Windows.Forms.DrawItemState.Selected Then
            Using backBrush As New System.Drawing.SolidBrush(System.Drawing.Color.White)
                g.FillRectangle(backBrush, e.Bounds)
            End Using
        Else
            Using backBrush As New System.Drawing.SolidBrush(System.Drawing.SystemColors.Control)
                e.Graphics.FillRectangle(backBrush, e.Bounds)
            End Using
        End If
        Dim tabFont As System.Drawing.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Dim textFormat As New System.Drawing.StringFormat
        textFormat.Alignment = System.Drawing.StringAlignment.Near
        textFormat.LineAlignment = System.Drawing.StringAlignment.Center
        ' The text is placed at a fixed point inside the header: 4 pixels from the left, and the
        ' vertical offset chosen above from the top.
        g.DrawString(tabText, tabFont, textBrush, New System.Drawing.Point(e.Bounds.X + 4, e.Bounds.Y + offsetY))
        textBrush.Dispose()
        tabFont.Dispose()
        textFormat.Dispose()


    End Sub

    ''' <summary>
    ''' Loads the manager and debtor rows that every tab's scripting object receives, together with
    ''' the form's procedure row. Each lookup reads Item(0), so a missing manager or debtor throws
    ''' here.
    ''' </summary>
    Private Sub InitializeBrowsers()
        ProcedureBO.GetById(_procedureRow.procedure_id, Nothing, Nothing)
        Dim mdt As OBVEVO.Data.ManagerDS = ManagerBO.GetById(_managerId)
        Dim ddt As OBVEVO.Data.DeptorDS = DeptorBO.GetById(_deptorId)

        Dim manProcRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = _procedureDataSet.ManagerProcedure.Item(0)
        Dim managerRow As OBVEVO.Data.ManagerDS.ManagerRow = mdt.Manager.Item(0)

        _deptorRow = ddt.Deptor.Item(0)

        ' Each scripting object is set before its browser navigates, so the page's scripts can
        ' reach it from the start. All five browsers load the same page, so the tabs differ only
        ' in these objects.
        wbMainInfo.ObjectForScripting = New MainTabExternal(Me, manProcRow, _deptorRow, managerRow)
        NavigateMainInfo()
        wbPublishInfo.ObjectForScripting = New PublishInfoTabExternal(Me, manProcRow, _deptorRow, managerRow)
        NavigatePublishInfo()
        wbAdditionalInfo.ObjectForScripting = New AdditionalInfoTab(Me, manProcRow, _deptorRow, managerRow)
        NavigateAdditionalInfo()
        wbManProcTeam.ObjectForScripting = New ManProcTeamController(Me, manProcRow, _deptorRow, managerRow)
        NavigateTeamTab()
        wbAttacedFiles.ObjectForScripting = New AttachedFilesTab(Me, manProcRow, _deptorRow, managerRow)
        NavigateAttachedFiles()

        ' Removing before adding keeps one subscription per document, even if this method runs
        ' more than once on the same documents.
        RemoveHandler wbMainInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuShowing
        RemoveHandler wbPublishInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuShowing
        RemoveHandler wbAdditionalInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuShowing
        RemoveHandler wbManProcTeam.Document.ContextMenuShowing, AddressOf HandleContextMenuShowing
        RemoveHandler wbAttacedFiles.Document.ContextMenuShowing, AddressOf HandleContextMenuShowing

        AddHandler wbMainInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuShowing
        AddHandler wbPublishInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuShowing
        AddHandler wbAdditionalInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuShowing
        AddHandler wbManProcTeam.Document.ContextMenuShowing, AddressOf HandleContextMenuShowing
        AddHandler wbAttacedFiles.Document.ContextMenuShowing, AddressOf HandleContextMenuShowing
    End Sub

    ''' <summary>
    ''' Decides, for each right click inside a tab page, whether the browser's own context menu may
    ''' appear. Setting ReturnValue to False suppresses it, based on the element under the mouse.
    ''' </summary>
    Private Sub HandleContextMenuShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs)
        Dim oDoc As System.Windows.Forms.HtmlDocument = TryCast(sender, HtmlDocument)
        If oDoc IsNot Nothing Then
            Dim oElement As System.Windows.Forms.HtmlElement = oDoc.GetElementFromPoint(e.ClientMousePosition)
            e.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(oElement)
        End If
    End Sub

    ''' <summary>
    ''' The five Navigate methods are only called from InitializeBrowsers, each after its browser's
    ''' scripting object is set.
    ''' </summary>
    Private Sub NavigateMainInfo()
        wbMainInfo.Navigate(PathHelper.ManagerProcedureProps)
    End Sub

    Private Sub NavigatePublishInfo()
        wbPublishInfo.Navigate(PathHelper.ManagerProcedureProps)
    End Sub

    Private Sub NavigateAdditionalInfo()
        wbAdditionalInfo.Navigate(PathHelper.ManagerProcedureProps)
    End Sub

    Private Sub NavigateAttachedFiles()
        wbAttacedFiles.Navigate(PathHelper.ManagerProcedureProps)
    End Sub

    Private Sub NavigateTeamTab()
        wbManProcTeam.Navigate(PathHelper.ManagerProcedureProps)
    End Sub

    ''' <summary>
    ''' Runs both cross-tab validations first, then reads each page's getContentFromTab JSON into
    ''' its field. Each tab is read in its own Try, so a failing tab is logged and keeps its
    ''' previous field value while the others are still read. The attached files browser is not read
    ''' here.
    ''' </summary>
    Private Sub CollectTabData()
        ValidatePublishTab()
        ValidateAdditionalTab()
        Try
            Dim tab As String = CType(wbMainInfo.InvokeScript("return window.getContentFromTab();"), String)
            _generalTab2 = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(tab)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация': {0}", ex)
        End Try

        Try
            Dim tab As String = CType(wbPublishInfo.InvokeScript("return window.getContentFromTab();"), String)
            _publishInfoTab2 = JsonConvert.DeserializeObject(Of ManProcPublishInfoTab)(tab)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Публикация о введении': {0}", ex)
        End Try

        Try
            Dim tab As String = CType(wbAdditionalInfo.InvokeScript("return window.getContentFromTab();"), String)
            _additionalTab = JsonConvert.DeserializeObject(Of ManProcAdditionalTab)(tab)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Дополнительно': {0}", ex)
        End Try

        Try
            Dim tab As String = CType(wbManProcTeam.InvokeScript("return window.getContentFromTab();"), String)
            _teamTabData = JsonConvert.DeserializeObject(Of ManProcTeamTab)(tab)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Привлеченные специалисты': {0}", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Returns True only when the main, publish and additional pages all return True from validate.
    ''' A browser whose handle is not created counts as False, which makes the whole result False.
    ''' </summary>
    Private Function ValidateAllTabs() As Boolean

        Dim mainMistake As Boolean = False
        If wbMainInfo.IsHandleCreated Then
            mainMistake = CType(wbMainInfo.InvokeScript("return window.validate();"), Boolean)
        End If
        Dim publishMistake As Boolean = False
        If wbPublishInfo.IsHandleCreated Then
            publishMistake = CType(wbPublishInfo.InvokeScript("return window.validate();"), Boolean)
        End If
        Dim additionalMistake As Boolean = False
        If wbAdditionalInfo.IsHandleCreated Then
            additionalMistake = CType(wbAdditionalInfo.InvokeScript("return window.validate();"), Boolean)
        End If

        If mainMistake And publishMistake And additionalMistake Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Does nothing until _isAllTabsReady is set, because both pages must be loaded before their
    ''' scripts can be called. The main tab's JSON is round-tripped through ManProcGeneralTab, so
    ''' only that class's properties reach the publish page's validateTab. Any script or JSON error
    ''' is logged and not rethrown.
    ''' </summary>
    Private Sub ValidatePublishTab()
        Try
            If (Me._isAllTabsReady) Then
                Dim tab As String = String.Empty
                tab = CType(wbMainInfo.InvokeScript("return window.getContentFromTab();"), String)
                Dim generalTab As ManProcGeneralTab = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(tab)

                wbPublishInfo.InvokeVoidScript("window.validateTab", JsonConvert.SerializeObject(generalTab))
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при валидации вкладки 'Сведения о публикации': {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works like ValidatePublishTab one step further along: the publish tab's content,
    ''' round-tripped through ManProcPublishInfoTab, goes to the additional page's validateTab,
    ''' under the same readiness guard and with the same logging.
    ''' </summary>
    Private Sub ValidateAdditionalTab()
        Try
            If (Me._isAllTabsReady) Then
                Dim tab As String = String.Empty
                tab = CType(wbPublishInfo.InvokeScript("return window.getContentFromTab();"), String)
                Dim publishTab As ManProcPublishInfoTab = JsonConvert.DeserializeObject(Of ManProcPublishInfoTab)(tab)

                wbAdditionalInfo.InvokeVoidScript("window.validateTab", JsonConvert.SerializeObject(publishTab))
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при валидации вкладки 'Дополнительно': {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Called by the pages through their scripting objects with a fixed tab key. Each known key
    ''' sets one boolean field, and unknown keys are ignored.
    ''' </summary>
    Public Sub SetTabReady(ByVal tabName As String) Implements IManagerProcedureForm.SetTabReady, IManagerProcedurePropsExternal.SetTabReady
        Select Case tabName
            Case "main"
                _hasChanges = True
            Case "additional"
                _additionalTabReady = True
            Case "publish"
                _canDelete = True
            Case "manProcTeam"
                _canMove2 = True
        End Select
    End Sub

#Region "Implements"
    ''' <summary>
    ''' A new worker is created for each request and stored in the single _backgroundWorker field,
    ''' and CompleteBackgroundWork releases it. The args carry the callback id and form name that
    ''' route the answer back to the page.
    ''' </summary>
    Private Sub OpenModalBackgroundForm(ByVal args As BwFormArgs) Implements IManagerProcedureForm.OpenModalBackgroundForm
        _backgroundWorker = New BackgroundWorker()
        AddHandler _backgroundWorker.DoWork, AddressOf RunBackgroundWork
        AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf CompleteBackgroundWork
        _backgroundWorker.RunWorkerAsync(args)
    End Sub

    ''' <summary>
    ''' BackgroundRequestState.DoWork may open dialogs, so it is marshalled to the UI
    ''' thread with Invoke; the worker thread only waits for it to finish. If it throws, the page
    ''' still gets a response whose Data is "error".
    ''' </summary>
    Private Sub RunBackgroundWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' The response copies the request's callback id, form name and operation, and starts with
        ' empty Data, so whatever the outcome the answer can be matched to the request.
        Dim original = CType(e.Argument, BwFormArgs)
        Dim response As New BwFormArgs(original.CallbackId, original.FormName, original.FormOperation, String.Empty)
        Dim lastRequestResult As String = String.Empty

        Try
            ' Invoke blocks this worker thread until the delegate has finished on the UI thread,
            ' so this method returns only after the dialog work is done.
            Invoke(Sub()
                       Dim request As New BackgroundRequestState With {.FormArgs = original, .ResultArgs = response, .WorkArgs = e, .Owner = Me}
                       request.DoWork()
                       response = request.ResultArgs
                       lastRequestResult = $"Результат запроса: {JsonConvert.SerializeObject(response)}."
                   End Sub)
        Catch ex As Exception
            response.Data = "error"
            e.Result = response
            Dim msg As String = $"Ошибка при выполнении запроса: {JsonConvert.SerializeObject(original)}, {JsonConvert.SerializeObject(response)}"

            _log.Error(msg, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Routes the response to the page that owns the form name and calls its externalObj.success
    ''' with the callback id and Data. Only OpenProcedureContinueHistoryForm calls fail when Data is
    ''' "error". A browser whose handle is not created gets no callback, and an unknown form name is
    ''' ignored.
    ''' </summary>
    Private Sub CompleteBackgroundWork(ByVal sender As System.Object, ByVal e As RunWorkerCompletedEventArgs)
        Try
            ' If the work left no Result, bwResponse is Nothing and reading FormName throws. The
            ' Catch below logs this, so no page callback is made.
            Dim bwResponse As BwFormArgs = CType(e.Result, BwFormArgs)

            Select Case bwResponse.FormName
                Case "OpenDebtorProps"
                    If wbMainInfo.IsHandleCreated Then
                        wbMainInfo.InvokeScript("window.externalObj.success", bwResponse.CallbackId, bwResponse.Data)
                    End If
                Case "OpenManagerProps"
                    If wbMainInfo.IsHandleCreated Then
                        wbMainInfo.InvokeScript("window.externalObj.success", bwResponse.CallbackId, bwResponse.Data)
                    End If
                Case "OpenManagerList"
                    If wbMainInfo.IsHandleCreated Then
                        wbMainInfo.InvokeScript("window.externalObj.success", bwResponse.CallbackId, bwResponse.Data)
                    End If
                Case "OpenNewsPaperLookup"
                    If wbPublishInfo.IsHandleCreated Then
                        wbPublishInfo.InvokeScript("window.externalObj.success", bwResponse.CallbackId, bwResponse.Data)
                    End If
                Case "OpenMassMediaForm"
                    If wbPublishInfo.IsHandleCreated Then
                        wbPublishInfo.InvokeScript("window.externalObj.success", bwResponse.CallbackId, bwResponse.Data)
                    End If
                Case "OpenCreditorRegistryHolderLookup"
                    If wbAdditionalInfo.IsHandleCreated Then
                        wbAdditionalInfo.InvokeScript("window.externalObj.success", bwResponse.CallbackId, bwResponse.Data)
                    End If
                Case "OpenInsuranceList"
                    If wbAdditionalInfo.IsHandleCreated Then
                        wbAdditionalInfo.InvokeScript("window.externalObj.success", bwResponse.CallbackId, bwResponse.Data)
                    End If
                Case "AddNewInsurance"
                    If wbAdditionalInfo.IsHandleCreated Then
                        wbAdditionalInfo.InvokeScript("window.externalObj.success", bwResponse.CallbackId, bwResponse.Data)
                    End If
                Case "OpenProcedureContinueHistoryForm"
                    If wbMainInfo.IsHandleCreated Then
                        If bwResponse.Data = "error" Then
                            wbMainInfo.InvokeScript("window.externalObj.fail", bwResponse.CallbackId, bwResponse.Data)
                        Else
                            wbMainInfo.InvokeScript("window.externalObj.success", bwResponse.CallbackId, bwResponse.Data)
                        End If
                    End If
                Case "OpenProcedureStatusForm"
                    If wbMainInfo.IsHandleCreated Then
                        wbMainInfo.InvokeScript("window.externalObj.success", bwResponse.CallbackId, bwResponse.Data)
                    End If
            End Select
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при завершении фоновой операции: {0}", ex)
        End Try

        ' Runs after routing whether or not it failed, so the handlers are detached and the
        ' finished worker is dropped each time.
        RemoveHandler _backgroundWorker.DoWork, AddressOf RunBackgroundWork
        RemoveHandler _backgroundWorker.RunWorkerCompleted, AddressOf CompleteBackgroundWork
        _backgroundWorker = Nothing
    End Sub
#End Region

#End Region

End Class
End Namespace
