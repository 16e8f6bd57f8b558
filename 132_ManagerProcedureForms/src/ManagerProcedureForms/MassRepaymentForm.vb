' Hosts the mass repayment page in a WebBrowser and serves the page's IMassPaymentExternal calls.
' On Load the form navigates to the local HTML file. The page then fetches claims and the account
' model as JSON, asks for confirmations, opens Excel or instruction links, and finally posts the
' chosen payments back as JSON. Saving goes through a MassPaymentBO bound to the document id given
' at construction. It then sends datamart and Google Analytics events through the main controller,
' closes the form and refreshes the workspace.
Imports System.Web.Script.Serialization
Imports log4net
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Domain.MassPayment
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.Reports.CS.ReportLib
Imports GARTARO.Data.CS
Imports Common = OBVEVO.Common
Imports GARTARO.Data.CS.CustomMessageBox.Forms
Imports GARTARO.Data.CS.CustomMessageBox.Controller
Imports Interop.Instruction
Imports Interop.Datamart

Namespace ManagerProcedureForms
    ''' <summary>
    ''' COM visibility lets COM callers, such as script in a hosted WebBrowser page, reach the
    ''' public members below.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class MassRepaymentForm
        Implements IMassPaymentExternal

        Private ReadOnly _sonDoc As Guid
        Private ReadOnly _ManProcID As Guid
        Private ReadOnly _debtorID As Guid
        Private ReadOnly _massPaymentBO As MassPaymentBO
        Private _controller As MainController
        ''' <summary>
        ''' Shared by every instance of the form.
        ''' </summary>
        Public Shared Logger As ILog = LogManager.GetLogger(GetType(MassRepaymentForm))

        ''' <summary> Ссылка на контроллер </summary>
        Private ReadOnly Property GetController As MainController
            Get
                ' Looked up on first use and kept for the form's lifetime.
                If _controller Is Nothing Then
                    _controller = CType(AMABaseController.Instance, MainController)
                End If
                Return _controller
            End Get
        End Property

#Region "Constructors"
        Public Sub New(ByVal sonDoc As Guid, ByVal ManProcID As Guid, ByVal debtorID As Guid)
            InitializeComponent()
            Me._sonDoc = sonDoc
            Me._ManProcID = ManProcID
            Me._debtorID = debtorID
            ' The business object is bound to the document id once; later calls still pass _sonDoc
            ' to it explicitly.
            Me._massPaymentBO = New MassPaymentBO(DB.g_Connection, Me._sonDoc)
            ' Navigation waits for Load, so the page cannot call back before the ids and business
            ' object are set.
            AddHandler Me.Load, AddressOf MassRepaymentForm_Load
        End Sub

#End Region

        Private Sub MassRepaymentForm_Load(ByVal sender As Object, ByVal e As System.EventArgs)

            WebBrowser.Navigate(PathHelper.MassRepaymentHtmlPath)
            SetContextMenuItemForInputElement()
            'Google Analytics
            SendScreenToGoogleAnalitycs(Me.Text)
        End Sub

#Region " IMassPaymentExternal "
        Public Function GetClaims() As String Implements IMassPaymentExternal.GetClaims
            Dim source As String
            Try
                ' On failure the error is shown, the form closes, and the page gets Nothing
                ' instead of JSON.
                source = Newtonsoft.Json.JsonConvert.SerializeObject(_massPaymentBO.GetClaimsByCreditors(_sonDoc))
            Catch ex As Exception
                Common.Alert.Error("Ошибка при получении требований реестра", ex, Nothing)
                Me.Close()
                source = Nothing
            End Try
            Return source
        End Function

        Public Sub OpenInstruction() Implements IMassPaymentExternal.OpenInstruction
            Dim url = InstructionUrlHelper.GetUrl(InstructionUrlIds.FP_DP_OperationListAndExcel)
            OpenUrl(url)
            ' The statistic is sent after the link opens. If both ShellExecute and the Internet
            ' Explorer fallback fail, the exception skips it.
            GetController.DoSendStatisticToDatamart(DMStatisticSections.OpenMassRepaymentInstruction, Nothing)
        End Sub

        Private Sub OpenUrl(ByVal url As String)
            Try
                Common.WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при открытии сайта URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                Process.Start("iexplore.exe", url)
            End Try
        End Sub

        Public Sub OpenExcel(creditor As String) Implements IMassPaymentExternal.OpenExcel

            ' The period dialog gets the workspace's current procedure id, not the id passed to
            ' this form's constructor.
            Dim procedureID = CType(AMABaseController.Instance, MainController).AMAState.ManProcId

            Using frm = New FormPeriodSelection(procedureID, PeriodSelectionController.GetSettingsForMassRepayment())
                ' Any result other than OK ends here, without building the workbook or sending
                ' analytics.
                If frm.ShowDialog(Me) <> DialogResult.OK Then
                    Return
                End If

                ' The workbook is built from the dialog's checkbox states and the page's creditor
                ' argument, then opened, before the analytics event.
                Dim xl As New MSExcelMassRepayment(frm.GetCheckBoxStates)

                xl.SetDataInExcel(creditor)
                xl.OpenExcel()

                SendGoogleAnalitics("Открыть список в Excel")

            End Using

        End Sub

        Public Function AlertYesNo(text As String) As Boolean Implements IMassPaymentExternal.AlertYesNo
            Return Common.Alert.YesNo(Me, text)
        End Function

        Private Sub SendGoogleAnalitics(action As String)
            ' The action text is sent both as the event action and as its label.
            Analytics.GoogleAnalytics.Instance().SendAction("Массовое погашение требований", action, action)
        End Sub

        Public Sub SaveClaimPayments(data As String) Implements IMassPaymentExternal.SaveClaimPayments
            Dim jss = New JavaScriptSerializer()
            Dim model As MassRepaymentInfo = Nothing

            ' Deserialization sits outside the Try, so malformed JSON throws back to the page
            ' instead of raising an alert.
            model = Newtonsoft.Json.JsonConvert.DeserializeObject(Of MassRepaymentInfo)(data)
            Try
                _massPaymentBO.AddClaimPayments(model, _sonDoc)
                'Отправка статистики
                GetController.DoSendStatisticToDatamart(DMStatisticSections.CreateMassPayment, Nothing)

                ' Only calendar dates are compared: a repayment dated today at any time sends no
                ' change-date event, and any other day does.
                If DateTime.Compare(model.RepaymentDate.Date, DateTime.Now.Date) <> 0 Then
                    GetController.DoSendStatisticToDatamart(DMStatisticSections.MassRepaymentChangeDate, Nothing)
                End If
                If model.CreatingOutcomeType = MassPaymentCreatingOutcomeType.Confirmed Then
                    GetController.DoSendStatisticToDatamart(DMStatisticSections.SaveMassRepaymentWithConfirmedOutcomes, Nothing)
                End If
                SendGoogleAnalitics("Принять решение о погашении")
                ' The form closes and the workspace refreshes only after a successful save; after
                ' either caught error the form stays open.
                Close()
                AMABaseController.Instance.DoCommand("Refresh")
            Catch ex As InvalidOperationException
                Common.Alert.Warning(Me, ex.Message)
            Catch ex As Exception
                Common.Alert.Error(ex.Message, ex, Nothing)
            End Try

        End Sub


        Public Sub DoSendStatisticToDatamart(ByVal paymentType As Integer) Implements IMassPaymentExternal.DoSendStatisticToDatamart
            ' Only the two codes below map to datamart sections; any other value is ignored.
            Select Case paymentType
                Case 417
                    GetController.DoSendStatisticToDatamart(DMStatisticSections.MassRepaymentClaimsAccountSelected, Nothing)
                Case 418
                    GetController.DoSendStatisticToDatamart(DMStatisticSections.MassRepaymentClaimsNotTakeIntoAccountInDistributionFunds, Nothing)
            End Select
        End Sub

        Public Function GetProcedureTypeString() As String Implements IMassPaymentExternal.GetProcedureTypeString
            Dim procedureType As ManagerProcedureType = GetProcedureType(_ManProcID, Nothing)
            Dim strProcedureType As String = String.Empty
            ' Old and New variants of a procedure type share one abbreviation. A type not listed
            ' returns an empty string.
            Select Case procedureType
                Case ManagerProcedureType.CompetitiveProceedingsNew, ManagerProcedureType.CompetitiveProceedings
                    strProcedureType = "КП"
                Case ManagerProcedureType.ObservationNew, ManagerProcedureType.Observation
                    strProcedureType = "Н"
                Case ManagerProcedureType.AbsentDebtorNew, ManagerProcedureType.AbsentDebtor
                    strProcedureType = "ОД"
                Case ManagerProcedureType.ExternalManagementNew, ManagerProcedureType.ExternalManagement
                    strProcedureType = "ВУ"
                Case ManagerProcedureType.DebtRestructuring
                    strProcedureType = "РД"
                Case ManagerProcedureType.PropertyRealization
                    strProcedureType = "РИ"
                Case ManagerProcedureType.DeceasedDebtor
                    strProcedureType = "УД"
            End Select
            Return strProcedureType
        End Function

        Public Function IsBuilder() As Boolean Implements IMassPaymentExternal.IsBuilder
            Return _massPaymentBO.IsBuilder(_sonDoc)
        End Function

        Public Function GetAccountModel() As String Implements IMassPaymentExternal.GetAccountModel
            ' Serializes the account model for this document and debtor to JSON for the page.
            Return Newtonsoft.Json.JsonConvert.SerializeObject(DebtorWorkerImport.MassPaymentAccountLoader.BuildAccountModel(_sonDoc, _debtorID))
        End Function

        Public Function OpenAddingAccountForm(isAddingBuildersAccount As Boolean) As String Implements IMassPaymentExternal.OpenAddingAccountForm
            ' Returns the string the account dialog produces for this document and debtor, passed
            ' straight back to the page.
            Return DebtorWorkerImport.MassPaymentAccountLoader.ShowAccountDialog(Me._sonDoc, Me._debtorID, isAddingBuildersAccount)

        End Function

#End Region
    End Class
End Namespace
