Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.Common
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports System.ComponentModel
Imports Newtonsoft.Json

Namespace CreditorClaims
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements OBVEVO.WebForms.Interfaces.IManagerProcedureForm, OBVEVO.WebForms.Interfaces.IManagerProcedurePropsExternal


    ''' <summary>
    ''' The output has the same length and order as the input, and an empty list gives an empty
    ''' list.
    ''' </summary>
    Public Shared Function ConvertMeasures(ByVal measures As List(Of MeasureInfo)) As List(Of DataMeasureInfo)
        Dim result As New List(Of DataMeasureInfo)

        Dim lastIndex As Integer = measures.Count - 1
        For i As Integer = 0 To lastIndex
            Dim measure As MeasureInfo = measures(i)
            Dim dataMeasure As New DataMeasureInfo
            dataMeasure.FillData(measure)
            result.Add(dataMeasure)
        Next

        Return result

    End Function

    ''' <summary>
    ''' Устанавливает фокус для формы при загрузке и сменах вкладок
    ''' </summary>
    Private Sub OnTabSelectedChanged(sender As Object, e As System.EventArgs) Handles tabProps.SelectedIndexChanged
        ' Switching to the publish or additional tab revalidates it against the tab before it, so
        ' edits made elsewhere are reflected when the tab is shown.
        If tabProps.SelectedTab Is tabMeasure Then
            _measureList.SetFocusForLoading()
        End If
        If tabProps.SelectedTab Is tabPublishInfo Then
            Call ValidatePublishTab()
        End If
        If tabProps.SelectedTab Is tabOther Then
            Call ValidateAdditionalTab()
        End If
    End Sub
    Private Sub UpdateOtherInformationLabel()

        ' If _procedureId matches none of the cases, the label keeps only this opening phrase with
        ' its quote left open. Each case closes the quote and adds a colon.
        Dim str As String = "Сведения для отображения в отчете управляющего в разделе ""Иные сведения о "

        Select Case _procedureId
            Case DBCommon.GetGuid(CType(2, DBCommon.ManagerProcedureType)), _
                 DBCommon.GetGuid(CType(6, DBCommon.ManagerProcedureType)), _
                 DBCommon.GetGuid(CType(4, DBCommon.ManagerProcedureType)), DBCommon.GetGuid(CType(8, DBCommon.ManagerProcedureType)) 'процедура конк. произ-ва

                str += "ходе конкурсного производства"":"

            Case DBCommon.GetGuid(CType(1, DBCommon.ManagerProcedureType)), DBCommon.GetGuid(CType(5, DBCommon.ManagerProcedureType)) 'процедура наблюдения

                str += "ходе процедуры наблюдения"":"


            Case DBCommon.GetGuid(CType(3, DBCommon.ManagerProcedureType)), DBCommon.GetGuid(CType(7, DBCommon.ManagerProcedureType))


                str += "ходе внешнего управления"":"

            Case DBCommon.GetGuid(CType(9, DBCommon.ManagerProcedureType))

                str += "ходе проведения процедуры реструктуризации долгов"":"

            Case DBCommon.GetGuid(CType(10, DBCommon.ManagerProcedureType))

                str += "ходе проведения процедуры реализации имущества должника"":"

            Case DBCommon.GetGuid(CType(11, DBCommon.ManagerProcedureType))

                str += "ходе проведения процедуры реализации имущества должника"":"
        End Select

        lblOtherInformation.Text = str
    End Sub

    ''' <summary>
    ''' This recreates actions for all procedures, not only the one open in this form.
    ''' </summary>
    Public Sub ReCreateActions() Implements OBVEVO.WebForms.Interfaces.IManagerProcedureForm.ReCreateActions
        BO.ManagerProcedureBO.RecreateActionForAllProcedures()
    End Sub

    ''' <summary>
    ''' Dialogs opened for the pages use this form as their owner.
    ''' </summary>
    Public Function GetFormAsOwner() As IWin32Window Implements OBVEVO.WebForms.Interfaces.IManagerProcedureForm.GetFormAsOwner
        Return Me
    End Function

    ''' <summary>
    ''' Only the subsidiary field is refreshed from the database, so other unsaved edits in
    ''' _managerProcedureData are kept. A null in the database is mirrored as null, and if no row is
    ''' found nothing changes.
    ''' </summary>
    Private Sub LoadSubsidiary()

        Dim manProcDs As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_manProcId)
        If manProcDs.ManagerProcedure.Count > 0 Then
            Dim manProcDb As ManagerProcedureDS.ManagerProcedureRow
            manProcDb = manProcDs.ManagerProcedure(0)
            If Not manProcDb.IssubsidiaryNull Then
                _managerProcedureData.ManagerProcedure(0).subsidiary = manProcDb.subsidiary
            Else
                _managerProcedureData.ManagerProcedure(0).SetsubsidiaryNull()
            End If
        End If

    End Sub

    Private Sub ShowDeclarationDate() Handles Me.Closed

        Dim declaration_date As String = String.Empty
        If Not _managerProcedureData.ManagerProcedure(0).Isdeclaration_dateNull() Then
            declaration_date = _managerProcedureData.ManagerProcedure(0).declaration_date.ToString("dd.MM.yyyy")
        End If

    End Sub

    Private Sub ChangeProjectGroup(sender As Object, e As EventArgs) Handles btnChangerProcedureProjectGroup.Click

#If Not DEBUG Then
        Try
#End If
        ' The leader-access check applies only in the enterprise edition.
        If Common.g_IsEnterprise Then
            If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonLeader.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughLeaderAccessLevel())
                Exit Sub
            End If
        End If
#If Not DEBUG Then
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
#End If

        Dim level As Integer = 5
        Dim controller As New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)
        Dim rrgp As List(Of GARTARO.Domain.ProjectGroup) = CType(controller.GetAvailableProjectGroup(WorkspaceState.CurrentUser, level), List(Of GARTARO.Domain.ProjectGroup))
        Dim procedureInfo As String = String.Format("{0}, {1}", _managerProcedureData.ManagerProcedure(0).d_name, _managerProcedureData.ManagerProcedure(0).p_shortname)
        Using fcmpg As GARTARO.Data.CS.UserPermission.Forms.FormChangeManagerProcedureProjectGroup = New GARTARO.Data.CS.UserPermission.Forms.FormChangeManagerProcedureProjectGroup(WorkspaceState.CurrentUser, rrgp, _projectGroup.Title, procedureInfo)
            If fcmpg.ShowDialog() = DialogResult.OK Then
                Dim newProjectGroup As GARTARO.Domain.ProjectGroup = fcmpg.NewProjectGroup
                ' The label and the in-memory project_group_id change only after
                ' SetProjectGroupForManProcId returns. If it throws, the form keeps showing the
                ' old group.
                Try
                    controller.SetProjectGroupForManProcId(_managerProcedureData.ManagerProcedure(0).manproc_id, newProjectGroup)
                    lblProjectGroupTitle.Text = newProjectGroup.Title
                    _managerProcedureData.ManagerProcedure(0).project_group_id = newProjectGroup.Id
                    CType(OBVEVO.UIBase.AMABaseController.Instance, StatisticsController).DoSendStatisticToDatamart(CType(58, Interop.Datamart.DMStatisticSections), Nothing)
                Catch ex As Exception
                    MessageBox.Show(String.Format("Не удалось перенести процедуру в рабочую группу ""{0}""", newProjectGroup.Title))
                End Try
            End If

        End Using
    End Sub

    Private Sub DrawTab(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles tabProps.DrawItem
        Dim gr As System.Drawing.Graphics = e.Graphics
        Dim br As Brush
        Dim tp As TabPage = tabProps.TabPages(e.Index)
        Dim text As String = tp.Text
        Dim LocY As Integer = 12
        ' This tab title is matched by its exact text and drawn on two lines, starting at Y offset
        ' 2 instead of 12 so both lines fit in the tab. Renaming the tab brings back single-line
        ' drawing.
        If text = "Привлеченные специалисты" Then
            text = String.Format("Привлеченные{0}специалисты", ControlChars.NewLine)
            LocY = 2
        End If

        Dim r As Rectangle = tabProps.GetTabRect(e.Index)
        br = New SolidBrush(Color.Black)
        'if actual tab page is equal to selected then different color of background is used
        If e.State = DrawItemState.Selected Then
            gr.FillRectangle(New SolidBrush(Color.White), e.Bounds)
        Else
            'here is used control color for other pages (not selected)
            e.Graphics.FillRectangle(New SolidBrush(SystemColors.Control), e.Bounds)
        End If
        Dim font As New Font("Segoe UI", 12, FontStyle.Regular, GraphicsUnit.Point)
        Dim format As New StringFormat
        format.Alignment = StringAlignment.Near
        format.LineAlignment = StringAlignment.Center
        gr.DrawString(text, font, br, New Point(e.Bounds.X + 4, e.Bounds.Y + LocY))
        'draw title of tabpage to position xtextPos and ytextPos and with brush (black in our case)

    End Sub

    Private Sub InitializeBrowsers()

        ProcedureBO.GetById(_managerProcedureRow.procedure_id, Nothing)
        Dim manDS As ManagerDS = ManagerBO.GetById(_managerId)
        Dim deptorDS As DeptorDS = DeptorBO.GetById(_deptorId)

        ' This assumes the procedure, manager and debtor lookups each return at least one row.
        ' Otherwise indexing (0) throws.
        Dim manProcDB As ManagerProcedureDS.ManagerProcedureRow = _managerProcedureData.ManagerProcedure(0)
        Dim managerDB As ManagerDS.ManagerRow = manDS.Manager(0)
        Me._deptorRow = deptorDS.Deptor(0)

        ' ObjectForScripting is set before Navigate so the page can reach its external object
        ' while loading. All five browsers load the same page, and the external object decides
        ' which tab it shows.
        wbMainInfo.ObjectForScripting = New MainTabExternal(Me, manProcDB, Me._deptorRow, managerDB)
        Me.NavigateMainInfo()

        wbPublishInfo.ObjectForScripting = New PublishInfoTabExternal(Me, manProcDB, Me._deptorRow, managerDB)
        Me.NavigatePublishInfo()

        wbAdditionalInfo.ObjectForScripting = New AdditionalTab(Me, manProcDB, Me._deptorRow, managerDB)
        Me.NavigateAdditionalInfo()

        wbManProcTeam.ObjectForScripting = New ManProcTeamTabPage(Me, manProcDB, Me._deptorRow, managerDB)
        Me.NavigateTeamTab()


        wbAttacedFiles.ObjectForScripting = New AttachedFilesTab(Me, manProcDB, Me._deptorRow, managerDB)
        Me.NavigateAttachedFiles()


        ' Removing the handlers before adding them keeps repeated calls from attaching the handler
        ' twice to the same document.
        RemoveHandler wbMainInfo.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
        RemoveHandler wbPublishInfo.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
        RemoveHandler wbAdditionalInfo.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
        RemoveHandler wbManProcTeam.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
        RemoveHandler wbAttacedFiles.Document.ContextMenuShowing, AddressOf OnContextMenuShowing

        AddHandler wbMainInfo.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
        AddHandler wbPublishInfo.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
        AddHandler wbAdditionalInfo.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
        AddHandler wbManProcTeam.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
        AddHandler wbAttacedFiles.Document.ContextMenuShowing, AddressOf OnContextMenuShowing
    End Sub
    Private Sub OnContextMenuShowing(ByVal sender As Object, ByVal e As HtmlElementEventArgs)
        Dim htmlDoc As HtmlDocument = TryCast(sender, HtmlDocument)
        If htmlDoc IsNot Nothing Then
            Dim element As HtmlElement = htmlDoc.GetElementFromPoint(e.ClientMousePosition)
            ' ReturnValue = False suppresses the browser's own context menu, and the decision is
            ' made for the element under the cursor.
            e.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(element)
        End If
    End Sub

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
    ''' Cross-tab validation runs first, then each tab is read in its own Try. A failing tab keeps
    ''' its previous field value (Nothing at first) and does not stop the others from being read.
    ''' Attached files are not read here.
    ''' </summary>
    Private Sub ReadTabContents()
        Me.ValidatePublishTab()
        Me.ValidateAdditionalTab()
        Try
            Dim jsonString As String = BrowserExtension.InvokeScript(wbMainInfo, "return window.getContentFromTab();")
            _generalTab = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(jsonString)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация': {0}", ex)
        End Try

        Try
            Dim jsonString As String = BrowserExtension.InvokeScript(wbPublishInfo, "return window.getContentFromTab();")
            _publishInfoTab2 = JsonConvert.DeserializeObject(Of ManProcPublishInfoTab)(jsonString)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Публикация о введении': {0}", ex)
        End Try

        Try
            Dim jsonString As String = BrowserExtension.InvokeScript(wbAdditionalInfo, "return window.getContentFromTab();")
            _additionalTab = JsonConvert.DeserializeObject(Of ManProcAdditionalTab)(jsonString)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Дополнительно': {0}", ex)
        End Try

        Try
            Dim jsonString As String = BrowserExtension.InvokeScript(wbManProcTeam, "return window.getContentFromTab();")
            _teamTab2 = JsonConvert.DeserializeObject(Of ManProcTeamTab)(jsonString)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Привлеченные специалисты': {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A browser whose handle is not created counts as invalid, so this returns False. And does not
    ''' short-circuit, so all three validate scripts run, letting each page show its own errors. The
    ''' team and attached-files tabs are not part of this check.
    ''' </summary>
    Private Function ValidateAllTabs() As Boolean
        Dim validMainInfo As Boolean = False
        If wbMainInfo.IsHandleCreated Then
            validMainInfo = CType(BrowserExtension.InvokeScript(wbMainInfo, "return window.validate();"), Boolean)
        End If
        Dim validPublishInfo As Boolean = False
        If wbPublishInfo.IsHandleCreated Then
            validPublishInfo = CType(BrowserExtension.InvokeScript(wbPublishInfo, "return window.validate();"), Boolean)
        End If
        Dim validAdditionalInfo As Boolean = False
        If wbAdditionalInfo.IsHandleCreated Then
            validAdditionalInfo = CType(BrowserExtension.InvokeScript(wbAdditionalInfo, "return window.validate();"), Boolean)
        End If

        Return validMainInfo And validPublishInfo And validAdditionalInfo
    End Function

    ''' <summary>
    ''' This passes the current general tab content into the publish page's validateTab, so the
    ''' publish tab is checked against the general data as it is now. Nothing is sent until
    ''' _isAllTabsReady, and script or JSON errors are only logged.
    ''' </summary>
    Private Sub ValidatePublishTab()
        Try
            If _isAllTabsReady Then
                Dim jsonString As String = BrowserExtension.InvokeScript(wbMainInfo, "return window.getContentFromTab();")
                Dim data As ManProcGeneralTab = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(jsonString)
                BrowserExtension.InvokeVoidScript(wbPublishInfo, "window.validateTab", JsonConvert.SerializeObject(data))
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при валидации вкладки 'Сведения о публикации': {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' In the same way, the additional tab is checked against the current publish tab content.
    ''' </summary>
    Private Sub ValidateAdditionalTab()
        Try
            If _isAllTabsReady Then
                Dim jsonString As String = BrowserExtension.InvokeScript(wbPublishInfo, "return window.getContentFromTab();")
                Dim data As ManProcPublishInfoTab = JsonConvert.DeserializeObject(Of ManProcPublishInfoTab)(jsonString)
                BrowserExtension.InvokeVoidScript(wbAdditionalInfo, "window.validateTab", JsonConvert.SerializeObject(data))
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при валидации вкладки 'Дополнительно': {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unknown tab names are ignored. The flag names do not match the tab names: "publish" sets
    ''' _isSubsidiaryLoaded and "manProcTeam" sets _additionalTabReady2.
    ''' </summary>
    Public Sub SetTabReady(tabName As String) Implements IManagerProcedurePropsExternal.SetTabReady, OBVEVO.WebForms.Interfaces.IManagerProcedureForm.SetTabReady
        Select Case tabName
            Case "main"
                _generalTabReady = True
                Exit Select
            Case "additional"
                _additionalTabReady = True
                Exit Select
            Case "publish"
                _isSubsidiaryLoaded = True
                Exit Select
            Case "manProcTeam"
                _additionalTabReady2 = True
                Exit Select
        End Select
    End Sub


    ''' <summary>
    ''' The page calls this and continues. The answer arrives later through
    ''' window.externalObj.success or fail, using the same CallbackId.
    ''' </summary>
    Private Sub OpenModalBackgroundForm(formArgs As Model.BwFormArgs) Implements IManagerProcedureForm.OpenModalBackgroundForm

        _backgroundWorker = New BackgroundWorker()
        AddHandler _backgroundWorker.DoWork, AddressOf DoBackgroundWork
        AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf OnBackgroundWorkCompleted

        _backgroundWorker.RunWorkerAsync(formArgs)

    End Sub

    ''' <summary>
    ''' This runs on a worker thread, but the dialog is opened through Invoke so it is created and
    ''' shown on the form's UI thread. The worker stays blocked until the dialog closes, while the
    ''' page's original call has already returned.
    ''' </summary>
    Private Sub DoBackgroundWork(sender As Object, e As DoWorkEventArgs)
        Dim bwFormArgs = CType(e.Argument, Model.BwFormArgs)
        Dim bwFormResult As New Model.BwFormArgs(bwFormArgs.CallbackId, bwFormArgs.FormName, bwFormArgs.FormOperation,
                                                 String.Empty)
        Dim oresult As String = String.Empty
        Try
            Invoke(New Addresses.VoidCallback(Sub() oresult = OpenModalProcedureForm(bwFormArgs.FormName, bwFormArgs.FormOperation)))
        Catch ex As Exception
            bwFormResult.Data = "error"
            e.Result = bwFormResult
            Dim data As String = String.Format("Ошибка при выполнении запроса: {0}, {1}",
                                               JsonConvert.SerializeObject(bwFormArgs),
                                               JsonConvert.SerializeObject(bwFormResult))
            _log.Error(data, ex)
        End Try
    End Sub

    ''' <summary>
    ''' RunWorkerCompleted is raised on the thread that started the worker, which is the UI thread
    ''' here, so scripts can be invoked directly. Each FormName is answered in the browser whose
    ''' page sent the request.
    ''' </summary>
    Private Sub OnBackgroundWorkCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            Dim bwFormResult = CType(e.Result, Model.BwFormArgs)
            Select Case bwFormResult.FormName
                Case "OpenDebtorProps"
                    ' The IsHandleCreated checks skip the reply if that browser's handle is not
                    ' created, for example while the form is closing.
                    If wbMainInfo.IsHandleCreated Then
                        BrowserExtension.InvokeScript(wbMainInfo, "window.externalObj.success", bwFormResult.CallbackId, bwFormResult.Data)
                    End If
                Case "OpenManagerProps"
                    If wbMainInfo.IsHandleCreated Then
                        BrowserExtension.InvokeScript(wbMainInfo, "window.externalObj.success", bwFormResult.CallbackId, bwFormResult.Data)
                    End If
                Case "OpenManagerList"
                    If wbMainInfo.IsHandleCreated Then
                        BrowserExtension.InvokeScript(wbMainInfo, "window.externalObj.success", bwFormResult.CallbackId, bwFormResult.Data)
                    End If
                Case "OpenNewsPaperLookup"
                    If wbPublishInfo.IsHandleCreated Then
                        BrowserExtension.InvokeScript(wbPublishInfo, "window.externalObj.success", bwFormResult.CallbackId, bwFormResult.Data)
                    End If
                Case "OpenMassMediaForm"
                    If wbPublishInfo.IsHandleCreated Then
                        BrowserExtension.InvokeScript(wbPublishInfo, "window.externalObj.success", bwFormResult.CallbackId, bwFormResult.Data)
                    End If
                Case "OpenCreditorRegistryHolderLookup"
                    If wbAdditionalInfo.IsHandleCreated Then
                        BrowserExtension.InvokeScript(wbAdditionalInfo, "window.externalObj.success", bwFormResult.CallbackId, bwFormResult.Data)
                    End If
                Case "OpenInsuranceList"
                    If wbAdditionalInfo.IsHandleCreated Then
                        BrowserExtension.InvokeScript(wbAdditionalInfo, "window.externalObj.success", bwFormResult.CallbackId, bwFormResult.Data)
                    End If
                Case "AddNewInsurance"
                    If wbAdditionalInfo.IsHandleCreated Then
                        BrowserExtension.InvokeScript(wbAdditionalInfo, "window.externalObj.success", bwFormResult.CallbackId, bwFormResult.Data)
                    End If
                ' Only this request turns Data = "error" into a fail callback. Every other request
                ' passes whatever Data holds to success, and an unlisted FormName gets no reply.
                Case "OpenProcedureContinueHistoryForm"
                    If wbMainInfo.IsHandleCreated Then
                        If bwFormResult.Data = "error" Then
                            BrowserExtension.InvokeScript(wbMainInfo, "window.externalObj.fail", bwFormResult.CallbackId, bwFormResult.Data)
                        Else
                            BrowserExtension.InvokeScript(wbMainInfo, "window.externalObj.success", bwFormResult.CallbackId, bwFormResult.Data)
                        End If
                    End If
            End Select
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при завершении фоновой операции: {0}", ex)
        End Try
        ' The handlers are detached and the field cleared after every completion, including a
        ' failed one, so the next request starts with a fresh worker.
        RemoveHandler _backgroundWorker.DoWork, AddressOf DoBackgroundWork
        RemoveHandler _backgroundWorker.RunWorkerCompleted, AddressOf OnBackgroundWorkCompleted
        _backgroundWorker = Nothing
    End Sub

End Class
End Namespace
