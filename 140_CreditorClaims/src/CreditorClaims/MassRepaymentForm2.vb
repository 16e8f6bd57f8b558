' Hosts a local HTML page in a WebBrowser and serves the IMassPaymentExternal members that the
' page calls for mass repayment of creditor claims. The constructor stores the procedure,
' procedure-type and debtor ids and creates a MassPaymentBO over the shared connection. The Load
' handler then navigates to the page. Data goes to the page as JSON strings, such as the claims
' and the account model, and comes back as JSON for Excel export and for saving payments. Saving
' writes the payments, sends usage statistics, closes the form and asks the main controller to
' refresh.
Imports Interop.Datamart
Imports Interop.Instruction

Namespace CreditorClaims
    <System.Runtime.InteropServices.ComVisible(True)>
    Partial Public Class MassRepaymentForm2
        Inherits OBVEVO.WebForms.WebBrowserFormBase
        Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal

#Region " Поля "
        Public Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(MassRepaymentForm2)) 'Класс, с помощью которого ведётся лог
        Private _controller As MainController
        ''' <summary>
        ''' _procId keys every MassPaymentBO and account call, while _procedureId is used only to
        ''' resolve the procedure type.
        ''' </summary>
        Private ReadOnly _procId As Guid
        Private ReadOnly _procedureId As Guid
        Private ReadOnly _debtorId As Guid
        Private ReadOnly _massPaymentBO As GARTARO.Data.CS.MassPaymentBO
#End Region

#Region "Класс регистратор"
        ''' <summary>
        ''' Resolves the singleton controller on first use and caches it; later reads reuse the same
        ''' reference.
        ''' </summary>
        Private ReadOnly Property GetController() As MainController
            Get
                If _controller Is Nothing Then
                    _controller = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
                End If

                Return _controller
            End Get
        End Property
#End Region

#Region "Конструкторы"
        Public Sub New(ByVal procId As Guid,
                       ByVal ProcedureID As Guid,
                       ByVal debtorId As Guid)
            InitializeComponent()

            Me._procId = procId
            Me._procedureId = ProcedureID
            Me._debtorId = debtorId
            Me._massPaymentBO = New GARTARO.Data.CS.MassPaymentBO(OBVEVO.Data.DB.g_Connection, _procId)

            AddHandler Me.Load, AddressOf FormMassRepayment_Load
        End Sub

        ''' <summary>
        ''' Navigation, the context-menu setup for input elements and the analytics screen hit,
        ''' named by the form's Text, all happen each time the form loads.
        ''' </summary>
        Private Sub FormMassRepayment_Load(sender As Object, e As EventArgs)
            WebBrowser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.MassRepaymentHtmlPath)
            MyBase.SetContextMenuItemForInputElement()
            SendScreenToGoogleAnalitycs(Me.Text)
        End Sub
#End Region

#Region "Region1"
        ''' <summary>
        ''' On failure the error is shown, the form closes, and Nothing goes back to the page
        ''' instead of JSON.
        ''' </summary>
        Public Function GetClaims() As String Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal.GetClaims
            Try
                Dim claims = _massPaymentBO.GetClaimsByCreditors(_procId)

                Dim json = Newtonsoft.Json.JsonConvert.SerializeObject(claims)
                Return json
            Catch ex As Exception
                OBVEVO.Common.Alert.Error("Ошибка при получении требований реестра", ex)
                Me.Close()
                Return Nothing
            End Try
        End Function

        Public Sub OpenInstruction() Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal.OpenInstruction
            ' Opens the mass repayment instruction page and then records in the data-mart
            ' statistics that it was opened.
            Dim url = InstructionUrlHelper.GetUrl(InstructionUrlIds.MassRepayment)
            ExecuteUrlShell(url)
            GetController.DoSendStatisticToDatamart(DMStatisticSections.OpenMassRepaymentInstruction, Nothing)
        End Sub

        ''' <summary>
        ''' If ShellExecute throws, the error is logged and the url is passed to iexplore.exe; an
        ''' exception from that fallback goes to the caller.
        ''' </summary>
        Private Sub ExecuteUrlShell(ByVal url As String)

            Try
                'Открываем сайт в операционной системе
                Call OBVEVO.Common.WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при открытии сайта URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                'Открываем сайт в Internet Explorer
                System.Diagnostics.Process.Start("iexplore.exe", url)
                Exit Sub
            End Try

        End Sub

        ''' <summary>
        ''' The user first picks the period settings, and closing that dialog with anything but OK
        ''' exports nothing. The chosen check-box states configure the report, the page's json fills
        ''' the workbook, and Excel is then opened with it.
        ''' </summary>
        Public Sub OpenExcel(ByVal json As String) Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal.OpenExcel
            Dim manProcId As Guid = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId
            Using formPeriod As New GARTARO.Data.CS.CustomMessageBox.Forms.FormPeriodSelection(manProcId, GARTARO.Data.CS.CustomMessageBox.Controller.PeriodSelectionController.GetSettingsForMassRepayment())
                If formPeriod.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If

                Dim MSExcelMassRepayment As OBVEVO.Reports.CS.ReportLib.MSExcelMassRepayment
                MSExcelMassRepayment = New OBVEVO.Reports.CS.ReportLib.MSExcelMassRepayment(
                    formPeriod.GetCheckBoxStates)

                MSExcelMassRepayment.SetDataInExcel(json)
                MSExcelMassRepayment.OpenExcel()

                SendToGoogleAnalitycs("Открыть список в Excel")
            End Using

        End Sub

        Public Function AlertYesNo(ByVal message As String) As Boolean Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal.AlertYesNo
            Return OBVEVO.Common.Alert.YesNo(Me, message)
        End Function

        ''' <summary>
        ''' The action text is sent both as the action and as its label under a fixed category.
        ''' </summary>
        Private Sub SendToGoogleAnalitycs(ByVal action As String)
            Dim labelString = action

            OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Массовое погашение требований", action, labelString)

        End Sub

        Public Sub SaveClaimPayments(ByVal json As String) Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal.SaveClaimPayments
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()

            ' The page's json is turned into a MassRepaymentInfo that carries the payments, the
            ' repayment date and the outcome creation type used below.
            Dim MassRepaymentInfo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.MassPayment.MassRepaymentInfo)(json)

            Try
                _massPaymentBO.AddClaimPayments(MassRepaymentInfo, _procId)

                ' CreateMassPayment is always recorded. MassRepaymentChangeDate is added when the
                ' repayment date differs from today's date, and
                ' SaveMassRepaymentWithConfirmedOutcomes when outcomes were created as confirmed.
                Me.GetController.DoSendStatisticToDatamart(DMStatisticSections.CreateMassPayment, Nothing)
                If MassRepaymentInfo.RepaymentDate.Date <> Date.Now.Date Then
                    Me.GetController.DoSendStatisticToDatamart(DMStatisticSections.MassRepaymentChangeDate, Nothing)

                End If
                If MassRepaymentInfo.CreatingOutcomeType = OBVEVO.Domain.MassPayment.MassPaymentCreatingOutcomeType.Confirmed Then
                    Me.GetController.DoSendStatisticToDatamart(DMStatisticSections.SaveMassRepaymentWithConfirmedOutcomes, Nothing)
                End If

                SendToGoogleAnalitycs("Принять решение о погашении")
                ' Closing and the Refresh command run only after the payments were added and the
                ' statistics sent without an exception.
                Me.Close()
                OBVEVO.UIBase.AMABaseController.Instance.DoCommand("Refresh")
            Catch InvExp As InvalidOperationException
                OBVEVO.Common.Alert.Warning(Me, InvExp.Message)
            Catch ex As Exception
                OBVEVO.Common.Alert.Error(ex.Message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Only the two mass-repayment claim codes are forwarded to the controller; any other code
        ''' from the page is ignored.
        ''' </summary>
        Public Sub DoSendStatisticToDatamart(ByVal statisticSectionCode As Integer) Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal.DoSendStatisticToDatamart

            Select Case statisticSectionCode
                Case DMStatisticSections.MassRepaymentClaimsAccountSelected
                    Me.GetController.DoSendStatisticToDatamart(DMStatisticSections.MassRepaymentClaimsAccountSelected, Nothing)
                Case DMStatisticSections.MassRepaymentClaimsNotTakeIntoAccountInDistributionFunds
                    Me.GetController.DoSendStatisticToDatamart(DMStatisticSections.MassRepaymentClaimsNotTakeIntoAccountInDistributionFunds, Nothing)
            End Select
        End Sub

#End Region

        ''' <summary>
        ''' The older and the New variant of a procedure type map to the same abbreviation. A type
        ''' without a case returns an empty string.
        ''' </summary>
        Public Function GetProcedureTypeString() As String Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal.GetProcedureTypeString
            Dim ManProcType = OBVEVO.Data.DBCommon.GetProcedureType(Me._procedureId, Nothing)
            Dim textInfo As String = String.Empty
            Select Case ManProcType
                Case OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedings
                    textInfo = "КП"
                Case OBVEVO.Data.DBCommon.ManagerProcedureType.ObservationNew,
                     OBVEVO.Data.DBCommon.ManagerProcedureType.Observation
                    textInfo = "Н"
                Case OBVEVO.Data.DBCommon.ManagerProcedureType.AbsentDebtorNew, OBVEVO.Data.DBCommon.ManagerProcedureType.AbsentDebtor
                    textInfo = "ОД"
                Case OBVEVO.Data.DBCommon.ManagerProcedureType.ExternalManagementNew, OBVEVO.Data.DBCommon.ManagerProcedureType.ExternalManagement
                    textInfo = "ВУ"
                Case OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring
                    textInfo = "РД"
                Case OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization
                    textInfo = "РИ"
                Case OBVEVO.Data.DBCommon.ManagerProcedureType.DeceasedDebtor
                    textInfo = "УД"
            End Select
            Return textInfo
        End Function

        Public Function IsBuilder() As Boolean Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal.IsBuilder
            Return _massPaymentBO.IsBuilder(_procId)
        End Function

        ''' <summary>
        ''' The account model and the adding-account dialog are keyed by _procId and the debtor id.
        ''' The dialog's result string goes back to the page unchanged.
        ''' </summary>
        Public Function GetAccountModel() As String Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal.GetAccountModel
            Return Newtonsoft.Json.JsonConvert.SerializeObject(Addresses.MassPaymentAccounts.BuildAccountModel(_procId, Me._debtorId))
        End Function
        Public Function OpenAddingAccountForm(isAddingBuilderInfo As Boolean) As String Implements OBVEVO.WebForms.Interfaces.IMassPaymentExternal.OpenAddingAccountForm
            Return Addresses.MassPaymentAccounts.ShowDebtorAccountDialog(_procId, Me._debtorId, isAddingBuilderInfo)
        End Function


    End Class
End Namespace
