' Handles the manager procedure form's tabs, the browser pages embedded in them, and background
' requests raised by those pages. Tab selection and owner-drawn headers react to the tab control.
' ReadTabContents validates two tabs, then pulls JSON from each embedded page into typed tab
' fields. A page request arrives through the background worker as a BwFormArgs. DoBackgroundWork
' runs it on the UI thread, and OnBackgroundWorkCompleted sends the result back to the page that
' asked, then detaches and clears the worker so the next request needs a new one.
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

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements OBVEVO.WebForms.Interfaces.IManagerProcedureForm, OBVEVO.WebForms.Interfaces.IManagerProcedurePropsExternal


    ''' <summary>
    ''' Maps each MeasureInfo to a new DataMeasureInfo filled by FillData, keeping order one-to-one.
    ''' A Nothing list throws at measures.Count.
    ''' </summary>
    Public Shared Function ConvertMeasures(ByVal measures As List(Of MeasureInfo)) As List(Of DataMeasureInfo)
        Dim result As New List(Of DataMeasureInfo)

        ' With Count = 0, lastIndex is -1, so the loop never runs and an empty list is returned.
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
    Private Sub OnTabSelectedChanged(sender As Object, e As System.EventArgs)
        ' The checks are independent: the measures tab gets focus for loading, and the publish and
        ' other tabs are validated when they become selected.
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
    ''' <summary>
    ''' Builds the label caption from a fixed prefix plus a phrase chosen by the procedure type GUID
    ''' in _procedureId. An unmatched id leaves only the prefix, with no closing quote or colon.
    ''' </summary>
    Private Sub UpdateOtherInformationLabel()

        Dim str As String = "Сведения для отображения в отчете управляющего в разделе ""Иные сведения о "

        ' Old and new variants of the same procedure type share one Case, so they get the same
        ' phrase.
        Select Case _procedureId
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), _
                 DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), _
                 DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor), DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew) 'процедура конк. произ-ва

                str += "ходе конкурсного производства"":"

            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) 'процедура наблюдения

                str += "ходе процедуры наблюдения"":"


            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)


                str += "ходе внешнего управления"":"

            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)

                str += "ходе проведения процедуры реструктуризации долгов"":"

            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)

                str += "ходе проведения процедуры реализации имущества должника"":"

            ' Deceased-debtor procedures reuse the property-realization wording.
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)

                str += "ходе проведения процедуры реализации имущества должника"":"
        End Select

        lblOtherInformation.Text = str
    End Sub




    ''' <summary>
    ''' Formats declaration_date from the first ManagerProcedure row as dd.MM.yyyy into a local,
    ''' which stays empty when the column is null.
    ''' </summary>
    Private Sub ShowDeclarationDate()

        Dim declaration_date As String = String.Empty
        If Not _managerProcedureData.ManagerProcedure(0).Isdeclaration_dateNull() Then
            declaration_date = _managerProcedureData.ManagerProcedure(0).declaration_date.ToString("dd.MM.yyyy")
        End If

    End Sub


    ''' <summary>
    ''' Owner-draws a tab header. The selected tab is filled white and the others with the system
    ''' control colour, then the title is written in black 12pt Segoe UI, 4 pixels in from the left
    ''' of the bounds.
    ''' </summary>
    Private Sub DrawTab(sender As Object, e As System.Windows.Forms.DrawItemEventArgs)
        Dim gr As System.Drawing.Graphics = e.Graphics
        Dim br As Brush
        Dim tp As TabPage = tabProps.TabPages(e.Index)
        Dim text As String = tp.Text
        Dim LocY As Integer = 12
        ' Only this title is split over two lines, and the vertical offset drops from 12 to 2 so
        ' both lines fit in the header.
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

    ''' <summary>
    ''' ContextMenuHelper decides, per element under the mouse, whether the browser's own context
    ''' menu may show, and ReturnValue carries that decision. If sender is not an HtmlDocument, the
    ''' event is left unchanged.
    ''' </summary>
    Private Sub OnContextMenuShowing(ByVal sender As Object, ByVal e As HtmlElementEventArgs)
        Dim htmlDoc As HtmlDocument = TryCast(sender, HtmlDocument)
        If htmlDoc IsNot Nothing Then
            Dim element As HtmlElement = htmlDoc.GetElementFromPoint(e.ClientMousePosition)
            e.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(element)
        End If
    End Sub






    ''' <summary>
    ''' Each of the four pages must define window.getContentFromTab returning JSON matching its tab
    ''' type.
    ''' </summary>
    Private Sub ReadTabContents()
        Me.ValidatePublishTab()
        Me.ValidateAdditionalTab()
        ' Each page has its own Try, so a script or JSON failure on one tab is logged and leaves
        ' that field unchanged while the other tabs are still read.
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
    ''' DoWork handler. It prepares a result that copies the callback id, form name and operation
    ''' with empty Data. Invoke then blocks the worker thread until OnDoWork has run on the form's
    ''' UI thread.
    ''' </summary>
    Private Sub DoBackgroundWork(sender As Object, e As DoWorkEventArgs)
        Dim bwFormArgs = CType(e.Argument, Model.BwFormArgs)
        Dim bwFormResult As New Model.BwFormArgs(bwFormArgs.CallbackId, bwFormArgs.FormName, bwFormArgs.FormOperation,
                                                 String.Empty)
        Dim oresult As String = String.Empty
        Try
            Invoke(New CreditorClaims.ManagerSearchBridge.VoidCallback(
                   Sub()
                       ' The request holds bwFormResult and the DoWork args, so OnDoWork can write
                       ' its outcome into them.
                       Dim request As New BackgroundWorkArgs With {.FormArgs = bwFormArgs, .ResultArgs = bwFormResult, .WorkArgs = e, .Owner = Me}
                       request.OnDoWork()
                       oresult = request.ResultArgs.Data
                   End Sub))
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
    ''' Picks the browser that owns the form name and calls its window.externalObj.success with the
    ''' callback id and data, so the page can complete its pending call.
    ''' </summary>
    Private Sub OnBackgroundWorkCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            Dim bwFormResult = CType(e.Result, Model.BwFormArgs)
            Select Case bwFormResult.FormName
                Case "OpenDebtorProps"
                    ' IsHandleCreated keeps script from being invoked on a browser whose window
                    ' handle does not exist.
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
                Case "OpenProcedureContinueHistoryForm"
                    If wbMainInfo.IsHandleCreated Then
                        ' Only this form name treats Data equal to "error", as set in
                        ' DoBackgroundWork, as a failure and calls fail. The other names call
                        ' success whatever Data holds.
                        If bwFormResult.Data = "error" Then
                            BrowserExtension.InvokeScript(wbMainInfo, "window.externalObj.fail", bwFormResult.CallbackId, bwFormResult.Data)
                        Else
                            BrowserExtension.InvokeScript(wbMainInfo, "window.externalObj.success", bwFormResult.CallbackId, bwFormResult.Data)
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' A Nothing or wrongly typed Result throws inside the Try and is only logged, so no
            ' page callback fires.
            _log.ErrorFormat("Ошибка при завершении фоновой операции: {0}", ex)
        End Try
        ' Cleanup runs even if routing failed. The handlers are detached and the field cleared, so
        ' the next background request must create and wire a new worker.
        RemoveHandler _backgroundWorker.DoWork, AddressOf DoBackgroundWork
        RemoveHandler _backgroundWorker.RunWorkerCompleted, AddressOf OnBackgroundWorkCompleted
        _backgroundWorker = Nothing
    End Sub

End Class
End Namespace
