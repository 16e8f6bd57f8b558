' The form shows the creditor claims registry report in a hosted web page and passes the report
' data back and forth as JSON. The constructor stores the saved report JSON and the procedure type
' code, and HandleLoad opens the page and caches the included and refused claim counts in _data.
' GetContent builds the page's data from the saved JSON, those counts and figures for each
' procedure type. OkButton either accepts unchanged default content without saving or stores the
' page's JSON through ManagerProcedureBO, and closes with OK; CloseButton closes with Cancel.
' GetContent reads the cached counts, so they are only filled once HandleLoad has run.
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports log4net

Namespace ManagerProcedureForms
    ''' <summary>
    ''' Форма формирования реестра требований кредиторов
    ''' </summary>
    <Runtime.InteropServices.ComVisible(True)> Public Class RegistryReportForm
        Inherits WebBrowserFormBase
        Implements IRegistryReportData
        Private Shared Log As ILog = LogManager.GetLogger(GetType(RegistryReportForm))

        ''' <summary>
        ''' Procedure key passed to every business-object query in this form.
        ''' </summary>
        Private _procedureLegalCaseId As Guid = Guid.Empty
        ''' <summary>
        ''' An empty value means no report has been saved yet; GetContent uses this to prefill
        ''' defaults, and OkButton uses it to skip the database write when nothing changed.
        ''' </summary>
        Public ReportContent As String = String.Empty ' Содержимое поля docx_cre_register
        ''' <summary>
        ''' Procedure type code; GetContent matches it against the abbreviations in its Select Case
        ''' and copies it into ProcedureType.
        ''' </summary>
        Private _managerProcedureListDataTable As String = String.Empty
        Private _managerProcedureId As Guid = Guid.Empty
        Private _row As ManagerProcedureDS.ManagerProcedureRow


        ''' <summary>
        ''' Action type ids for GetActionStatusText: RegTypeId for "РИ", RedTypeId for "РД",
        ''' NdrTypeId for "УД" and RdTypeId for "Н".
        ''' </summary>
        Private RegTypeId As Guid = New Guid("{0000048A-0000-0000-0000-000000000000}")
        Private RedTypeId As Guid = New Guid("{0000047A-0000-0000-0000-000000000000}")
        Private NdrTypeId As Guid = New Guid("{0000053E-0000-0000-0000-000000000000}")
        Private RdTypeId As Guid = New Guid("{000003F3-0000-0000-0000-000000000000}")


        ''' <param name="procedureLegalCaseId">ИД процедуры</param>
        ''' <param name="registryReportContent">Содержимое поля docx_cre_register шапки</param>
        Sub New(procedureLegalCaseId As Guid, registryReportContent As String, _
                managerProcedureListDataTable As String, _
                row As ManagerProcedureDS.ManagerProcedureRow)

            ' Этот вызов является обязательным для конструктора.
            ConfigureLayout()

            ' Добавьте все инициализирующие действия после вызова ConfigureLayout().
            _procedureLegalCaseId = procedureLegalCaseId
            ' Set before the Load and Shown handlers run, so GetContent and OkButton see the
            ' values passed in.
            ReportContent = registryReportContent
            _managerProcedureListDataTable = managerProcedureListDataTable
            _row = row

            Me.Text = "Формирование реестра требований кредиторов"
            AddHandler Load, AddressOf HandleLoad
            AddHandler Shown, AddressOf HandleShown
        End Sub
        ''' <summary>
        ''' Only AutomaticCalculation is used; HandleLoad fills it once and GetContent copies it
        ''' into every result.
        ''' </summary>
        Private _data As New RegistryReportData

        Public Sub ConfigureLayout()
            Me.SuspendLayout()
            Me.ClientSize = New Size(660, 488)
            ' The client size is set first; if the screen's working area is under 720 pixels tall,
            ' the window is clamped to that height and widened by 20 pixels.
            If Screen.FromControl(Me).WorkingArea.Height < 720 Then
                Me.Height = Screen.FromControl(Me).WorkingArea.Height
                Me.Width = Me.Width + 20
            End If
            Me.AutoScaleMode = AutoScaleMode.Dpi
            Me.AutoScaleDimensions = New SizeF(96.0!, 96.0!)
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.Location = New Point(0, 0)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormFormationRegisterOfCreditorsClaims"
            Me.Text = "Формирование реестра требований кредиторов"
            Me.ResumeLayout(False)
        End Sub

        Private Shared Sub FillAutomaticCalculation(reportData As RegistryReportData, procedureLegalCaseId As Guid)
            ' The counts are kept as Int64 here, and GetContent turns them into the string fields
            ' sent to the page.
            reportData.AutomaticCalculation.DecisionsWereMadeToInclude = CreditorClaimBO.GetIncludeClaimsCount(procedureLegalCaseId)
            reportData.AutomaticCalculation.DecisionToRefuse = CreditorClaimBO.GetRefuseClaimsCount(procedureLegalCaseId)
        End Sub

        Public Sub HandleLoad(sender As Object, e As System.EventArgs)
            ' The automatic counts are filled in the same handler, right after navigation starts.
            WebBrowser.Navigate(PathHelper.FormationRegisterCreditorsClaimsHtmlPath)
            FillAutomaticCalculation(_data, _procedureLegalCaseId)
        End Sub

        Public Sub HandleShown(sender As Object, e As System.EventArgs)
            ' Runs on every show; CType fails with InvalidCastException if the controller instance
            ' is not a MainController.
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.OpenFormFormationRegisterOfCreditorsClaims, Nothing)
        End Sub

        ''' <summary>
        ''' Уведомить фронтенд о закрытии формы с положительным результатом
        ''' </summary>
        Public Sub AcceptAndClose()
            ' Closes with OK but, unlike OkButton, neither changes ReportContent nor saves
            ' anything.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        ''' <summary>
        ''' Уведомить фронтенд о закрытии формы c сохранением содержимого для последующего сохранения
        ''' </summary>
        Public Sub OkButton(reportContentJson As String) Implements IRegistryReportData.OkButton
            ' The round trip through RegistryReportData writes the page's JSON in the same field
            ' set and order as GetContent's output, so the string comparison below can match;
            ' fields the class lacks are dropped, and invalid JSON throws.
            reportContentJson = JsonConvert.SerializeObject(JsonConvert.DeserializeObject(Of RegistryReportData)(reportContentJson))
            ' For a report never saved, GetContent recomputes the defaults; if the user accepted
            ' them unchanged, the text is kept in ReportContent without a database write.
            If String.IsNullOrEmpty(ReportContent) Then
                Dim content = GetContent()
                If reportContentJson = content Then
                    ReportContent = reportContentJson
                    DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                    Return
                End If
            End If
            ' In every other case the normalized JSON replaces ReportContent and is saved for the
            ' procedure; both paths end with OK.
            ReportContent = reportContentJson
            ManagerProcedureBO.UpdateRegistryReportInfo(_procedureLegalCaseId, ReportContent, Nothing)
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        ''' <summary>
        ''' Уведомить фронтенд о закрытии формы без сохранения данных
        ''' </summary>
        Public Sub CloseButton() Implements IRegistryReportData.CloseButton
            ' ReportContent is left as it was, so a caller that checks the Cancel result keeps the
            ' previous content.
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        ''' <summary>
        ''' Возражения кредиторов
        ''' </summary>
        Public Function GetCountReviewText() As String Implements IRegistryReportData.GetCountReviewText
            Dim countReview As Integer = 0
            Dim reviewText As String = String.Empty
            Dim creditorClaimRows As CreditorRegistryDS.CreditorClaimDataTable = _
                CreditorClaimBO.GetAllByManProcId(_procedureLegalCaseId, False, Nothing).CreditorClaim
            ' Counts claims whose review_sent is set and equal to 2; the null check comes first
            ' because typed row accessors throw on DBNull.
            countReview = creditorClaimRows.Where(Function(claim) Not claim.Isreview_sentNull() _
                                                              AndAlso claim.review_sent = 2).Count()

            ' With no such claims the result is an empty string; otherwise GetNumEnding picks one
            ' of three word forms by count and the count is formatted into it.
            If countReview > 0 Then
                reviewText = String.Format(StringUtils.GetNumEnding(countReview, _
                                                                    New String() {"(По данным раздела Реестр кредиторов АУ направил {0} возражение)",
                                                                                  "(По данным раздела Реестр кредиторов АУ направил {0} возражения)",
                                                                                  "(По данным раздела Реестр кредиторов АУ направил {0} возражений)"}), _
                                           countReview)
            End If
            Return reviewText
        End Function
        ''' <summary>
        ''' Получение содержимого формы
        ''' </summary>
        Public Function GetContent() As String Implements IRegistryReportData.GetContent
            ' The saved JSON is the starting point, so values the user entered earlier stay in the
            ' output.
            Dim data As RegistryReportData = New RegistryReportData
            If Not String.IsNullOrEmpty(ReportContent) Then
                data = New JavaScriptSerializer().Deserialize(Of RegistryReportData)(ReportContent)
            End If

            ' The procedure type is always overwritten from the constructor value.
            data.ProcedureType = Me._managerProcedureListDataTable

            ' Only for a new report: the totals are seeded from the cached counts, e.g. 5 included
            ' and 2 refused give TotalReviewedClaim 7, stored as text.
            If String.IsNullOrEmpty(ReportContent) Then
                data.DecisionsWereMadeToInclude = Me._data.AutomaticCalculation.DecisionsWereMadeToInclude
                data.DecisionToRefuse = Me._data.AutomaticCalculation.DecisionToRefuse
                data.TotalReviewedClaim = Me._data.AutomaticCalculation.DecisionsWereMadeToInclude + _
                    Me._data.AutomaticCalculation.DecisionToRefuse
            End If

            ' Refreshed even for a saved report, so the page always gets the current counts next
            ' to the saved values.
            data.AutomaticCalculation.DecisionsWereMadeToInclude = Me._data.AutomaticCalculation.DecisionsWereMadeToInclude
            data.AutomaticCalculation.DecisionToRefuse = Me._data.AutomaticCalculation.DecisionToRefuse

            ' Each branch fills the fields for its procedure type; an unknown code leaves only the
            ' fields set above.
            Select Case Me._managerProcedureListDataTable
                Case "РИ"
                    ' Notification text is prefilled only for a new report that has no text yet,
                    ' so saved text is never replaced.
                    If String.IsNullOrEmpty(data.NotificationCreditorsText) AndAlso _
                        String.IsNullOrEmpty(ReportContent) Then
                        data.NotificationCreditorsText = GetActionStatusText(RegTypeId)
                    End If

                    ' Included creditors are counted as of the current moment.
                    data.CountCreditorsInclude = CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureLegalCaseId, DateTime.Now)
                Case "УД"
                    If String.IsNullOrEmpty(data.NotificationCreditorsText) AndAlso _
                        String.IsNullOrEmpty(ReportContent) Then
                        data.NotificationCreditorsText = GetActionStatusText(NdrTypeId)
                    End If

                    data.CountCreditorsInclude = CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureLegalCaseId, DateTime.Now)
                Case "РД"

                    If String.IsNullOrEmpty(data.NotificationCreditorsText) AndAlso _
                        String.IsNullOrEmpty(ReportContent) Then
                        data.NotificationCreditorsText = GetActionStatusText(RedTypeId)
                    End If

                    ' Both figures use the date of the first done or incomplete creditors'
                    ' assembly; without an assembly they stay 0, giving "0" and 0.
                    Dim claimCount As Long = 0L
                    Dim claimSumm As Double = 0
                    Dim assemblies = AssemblyBO.GetFirstDoneOrIncompleteAssembly(_procedureLegalCaseId, AssemblyType.Creditors, Nothing)

                    If (assemblies.Assembly.Count > 0) Then
                        Dim assembly = assemblies.Assembly(0)
                        claimCount = CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureLegalCaseId, _
                                                                                       assembly.assembly_date)
                        claimSumm = Convert.ToDouble(CreditorRegistryBO.GetClaimSummByDateForReportNandRD(_procedureLegalCaseId, _
                                                                                            assembly.assembly_date))
                    End If

                    data.CountCreditorsInclude = claimCount.ToString()
                    data.TotalSum = claimSumm

                Case "Н"
                    ' Computed up front so that, when the action status has no date or body, the
                    ' count of creditors included by the assembly date can stand in as the
                    ' notification text.
                    Dim notificationText As String = GetActionStatusText(RdTypeId)

                    Dim claimCount As Long = 0L
                    Dim claimSumm As Double = 0
                    Dim assemblies = AssemblyBO.GetFirstDoneOrIncompleteAssembly(_procedureLegalCaseId, AssemblyType.Creditors, Nothing)

                    If (assemblies.Assembly.Count > 0) Then
                        Dim assembly = assemblies.Assembly(0)
                        claimCount = CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureLegalCaseId, _
                                                                                     assembly.assembly_date)
                        claimSumm = Convert.ToDouble(CreditorRegistryBO.GetClaimSummByDateForReportNandRD(_procedureLegalCaseId, _
                                                                                       assembly.assembly_date))
                    End If
                    ' Holds only when GetActionStatusText returned its initial empty value
                    ' unchanged.
                    If (notificationText Is String.Empty) Then
                        notificationText = String.Format( _
                        StringUtils.GetNumEnding(claimCount, New String() {"Уведомлен {0} кредитор", _
                                                                        "Уведомлены {0} кредитора", _
                                                                        "Уведомлены {0} кредиторов"}), _
                    claimCount)
                    End If

                    If String.IsNullOrEmpty(data.NotificationCreditorsText) AndAlso _
                        String.IsNullOrEmpty(ReportContent) Then
                        data.NotificationCreditorsText = notificationText
                    End If

                    data.CountCreditorsInclude = claimCount.ToString()
                    data.TotalSum = claimSumm

                ' "КП" and "ОД" only need the current creditor count; "ВУ" also takes the claim
                ' sum as of now.
                Case "КП"
                    data.CountCreditorsInclude = CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureLegalCaseId, _
                                                                                                 DateTime.Now)
                Case "ОД"
                    data.CountCreditorsInclude = CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureLegalCaseId, _
                                                                                                 DateTime.Now)
                Case "ВУ"
                    data.CountCreditorsInclude = CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureLegalCaseId, _
                                                                                                 DateTime.Now)
                    data.TotalSum = CreditorRegistryBO.GetClaimSummByDateForReportNandRD(_procedureLegalCaseId, _
                                                                                       DateTime.Now)
            End Select

            ' Serialized with Json.NET, so the JsonProperty names apply, and AutomaticCalculation
            ' goes out under its field name.
            Return JsonConvert.SerializeObject(data)
        End Function

        ''' <summary>
        ''' Takes the first status row for the procedure and action type and joins its done date
        ''' (short date in the current culture) and document body, with a space only when both are
        ''' present; with no row or neither value the result is empty.
        ''' </summary>
        Public Function GetActionStatusText(actionTypeId As Guid) As String
            Dim resultText As String = String.Empty

            Dim actionStatusRow As ActionStatusDS.ActionStatusRow = Nothing
            Dim assemblyStatuses As ActionStatusDS = _
                ActionStatusBO.GetByID(_procedureLegalCaseId, actionTypeId, Nothing)

            If assemblyStatuses.ActionStatus.Any Then
                actionStatusRow = assemblyStatuses.ActionStatus(0)
            End If

            If actionStatusRow IsNot Nothing Then
                If Not actionStatusRow.Isdone_dateNull Then
                    resultText = actionStatusRow.done_date.ToShortDateString
                End If
                ' A body without a date is returned alone, with no leading space.
                If Not String.IsNullOrEmpty(actionStatusRow.document_body) Then
                    If Not String.IsNullOrEmpty(resultText) Then
                        resultText += " "
                    End If
                    resultText += actionStatusRow.document_body
                End If
            End If

            Return resultText
        End Function
    End Class
End Namespace
