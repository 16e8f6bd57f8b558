' Hosts the meeting pages in an embedded browser and acts as the script object those pages call
' back into, for creditor, committee, worker and builder meetings. Most interface members write a
' trace line and forward to the shared AssemblyController instance, passing JSON strings through
' both ways. The PDF notification flow is the stateful part: SaveNotificationAsPDF fills the
' participant list, the individual flag, the signature flag and the generation model, then loads a
' notification page in a second browser. The IExternalMeetingNotification members read those same
' fields, so they only see values from the most recent SaveNotificationAsPDF call. The datamart
' region signs in with license data and creates or deletes a committee meeting remotely, always
' answering with a serialized response object.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization
Imports Accounting
Imports GARTARO.AutomationEFRSB.Models
Imports App.Analytics.History
Imports Interop.Datamart
Imports ManagerProcedureForms
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports WinAPIWrapper = OBVEVO.Common.CS.WinAPIWrapper
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Assembly

Namespace Assembly.Views
    ''' <summary>
    ''' The page script reaches this view through its ObjectForScripting, so every public member
    ''' implementing one of the listed interfaces is a callback whose name and signature the page
    ''' depends on.
    ''' </summary>
    Public Class AssemblyContentView
        Inherits BrowserContentView
        Implements IAssemblyBase, IAssembly, IExternalDebtorInfo, IExternalManagerInfo, IExternalElrolorSub, IExternalProcedureInfo,
                    IExternalDocuments, IUserPermissionChecker, IOptimizationLog, IPdfForm, IExternalMeetingNotification

        ''' <summary>
        ''' Shared trace log used for the "started" warnings on almost every callback, and for
        ''' messages sent from page script through OptWarn; error reporting goes to Logger instead.
        ''' </summary>
        Private Shared _log As log4net.ILog = OptimizationLog.Log

        ''' <summary>
        ''' Per-type logger used for errors and for the datamart debug trace, kept apart from the
        ''' shared trace log above.
        ''' </summary>
        Protected Overrides Property Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(AssemblyContentView))

        ''' <summary>
        ''' Second browser, separate from _browser, used only by the background PDF step to host the
        ''' notification page with this view as its script object.
        ''' </summary>
        Private Document As New WebBrowser
        ''' <summary>
        ''' Set from the Boolean argument of SaveNotificationAsPDF and read by GetContentData; the
        ''' parameters with the same name in CommandNotImplemented and GetCustomAddress shadow this
        ''' field and do not change it.
        ''' </summary>
        Private isFromIndividual As Boolean = False
        ''' <summary>
        ''' Replaced on each SaveNotificationAsPDF call from its JSON argument; GenerateReport loops
        ''' over it and GenerateReportForIndividualDocuments passes it on, so before the first PDF
        ''' call both see an empty list.
        ''' </summary>
        Private listMeetingParticipant As New List(Of ModelMeetingParticipantForMeetingNotification)
        ' Переменная работы фонового процесса
        Private IsBackgroundWorkStarted As Boolean = False
        Private modelForGenerate As New ModelForGenerateNotification
        ''' <summary>
        ''' A single instance reused across calls: SaveNotificationAsPDF overwrites its fields in
        ''' place, and GetContentData, GenerateReport and GenerateReportForIndividualDocuments all
        ''' read from it afterwards.
        ''' </summary>
        Private modelForGenerateInDatamart As New ModelForGenerateNotificationInPDF
        ''' <summary>
        ''' Copy of the model's manager-signature flag, passed to the controller by GetContentData.
        ''' </summary>
        Private addQuestionManagerSign As Boolean = False

        ''' <summary>
        ''' The getter returns the controller's shared instance no matter what was assigned; the
        ''' setter only stores the value in the base class.
        ''' </summary>
        Public Overrides Property Controller As IController
            Get
                ' The view does not own a controller of its own; every view shares this one
                ' instance and its CurrentState.
                Return (Global.ManagerProcedureForms.AssemblyController.AssemblyControllerInstance)
            End Get
            Set(value As IController)
                MyBase.Controller = value
            End Set
        End Property

        ''' <summary>
        ''' Typed shortcut over Controller used by nearly every callback below.
        ''' </summary>
        Private ReadOnly Property AssemblyController As ManagerProcedureForms.AssemblyController
            Get
                Return DirectCast(Controller, ManagerProcedureForms.AssemblyController)
            End Get
        End Property

        ''' <summary>
        ''' Builds a new provider wrapping this view on each read, so callers get a fresh object
        ''' rather than a cached one.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState As GridViewState
            Get
                Return New AssemblySourceProvider(Me)
            End Get
        End Property

        ''' <summary>
        ''' DirectCast raises InvalidCastException if the base State holds anything other than an
        ''' AssemblySourceProvider.
        ''' </summary>
        Public Overrides ReadOnly Property ContentViewState As GridViewState
            Get
                Return DirectCast(State, AssemblySourceProvider)
            End Get
        End Property


        Public Sub New()
            MyBase.New()

            ' Asks the base view to show its instruction panel for this section.
            IsShowInstruction = True
        End Sub


        ''' <summary>
        ''' The page is loaded only when the debtor, manager-procedure and procedure ids are all
        ''' set; if any of them is Guid.Empty the browser is cleared and hidden instead.
        ''' </summary>
        Public Overrides Sub LoadView(Word As Boolean)
            ' Webкомпонент не помещается в состояние View, т.к. он не сериализуем (Inherits MarshalByRefObject)
            ' После отображения View заселяем Webкомпонент
            If AMAState.DebtorID <> Guid.Empty AndAlso
                AMAState.ManProcId <> Guid.Empty AndAlso
                AMAState.ProcedureID <> Guid.Empty Then

                _browser.Visible = True

                ' Script errors from the page are left visible rather than suppressed.
                _browser.ScriptErrorsSuppressed = False

                ' Default page for a section name that matches no Case; in that case AssemblyType
                ' is left as it was.
                Dim index As String = PathHelper.AssemblyIndex
                ' The section name chooses both the page and the AssemblyType the controller works
                ' with; for example "AssemblyCommitteeCreditorSection" loads CommAssemblyIndex and
                ' sets Committee.
                Select Case AMAState.CurrentSection
                    Case "AssemblyCreditorSection"
                        index = PathHelper.AssemblyIndex
                        ' IIf returns Object, so the result has to be converted back with CType;
                        ' with IsBuilderDeptor True the creditor section works as
                        ' BuilderCreditors, otherwise as Creditors.
                        AssemblyController.AssemblyType = CType(IIf(AMAState.IsBuilderDeptor, AssemblyType.BuilderCreditors, AssemblyType.Creditors), AssemblyType)

                    Case "AssemblyCommitteeCreditorSection"
                        index = PathHelper.CommAssemblyIndex
                        AssemblyController.AssemblyType = AssemblyType.Committee

                    Case "AssemblyWorkerSection"
                        index = PathHelper.AssmblyWorkerIndex
                        AssemblyController.AssemblyType = AssemblyType.Workers

                    Case "AssemblyDevelopers"
                        index = PathHelper.AssemblyDevelopersIndex
                        AssemblyController.AssemblyType = AssemblyType.Builders
                End Select

                ' Navigation starts only after AssemblyType has been set, so the controller
                ' already has the right type by the time the page calls back.
                _browser.Navigate(index)
                MyBase.AttachContextMenuHandler()
                InitToolbar()
            Else
                ' Clearing the text as well as hiding the control keeps an earlier meeting page
                ' from staying loaded in the browser.
                _browser.DocumentText = String.Empty
                _browser.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Entry point that lets page script write into the shared log; the "JS:" prefix separates
        ''' these lines from messages written by the .NET code.
        ''' </summary>
        Public Sub OptWarn(json1 As String) Implements IOptimizationLog.OptWarn
            _log.WarnFormat("JS: {0}", json1)
        End Sub

        Public Overrides Function GetViewName() As String
            ' Fixed name the base view uses to identify this section.
            Return "SAssembly"
        End Function

        ''' <summary>
        ''' The meeting date is read from the controller's cache before and after the save, so
        ''' SaveJsonToDB has to refresh that cache for a change to be noticed.
        ''' </summary>
        Public Overrides Sub SaveToAMA(json As String)
            Dim before = AssemblyController.CurrentState.AssemblySourceCache.AssemblyDate
            AssemblyController.SaveJsonToDB(json)
            Dim after = AssemblyController.CurrentState.AssemblySourceCache.AssemblyDate
            ' The demand dates are resynced only when the save moved the meeting date; saving with
            ' an unchanged date does not touch the demand rows.
            If Not before = after Then
                SyncEfrsbDemandDates(AssemblyController.CurrentState.AssemblySourceCache.AssemblyDate)
            End If
        End Sub

        ''' <summary>
        ''' Returns the current meeting as JSON from the controller; the log text names the base
        ''' view, but the call is made here.
        ''' </summary>
        Public Overrides Function GetViewContent() As String
            _log.WarnFormat("BaseBrowserContentView - начали IAssembly.GetViewContent")
            Return AssemblyController.GetJsonAssemblyCurrent()
        End Function

        ''' <summary>
        ''' From here on, most members are thin page callbacks: they log that they started and
        ''' return the controller's result unchanged.
        ''' </summary>
        Function CreateNewAssembly(json As String) As String Implements IAssembly.CreateNewAssembly
            _log.WarnFormat("AssemblyContentView - начали IAssembly.CreateNewAssembly")
            Return AssemblyController.CreateNewAssembly(json)
        End Function

        Sub DeleteAssembly() Implements IAssembly.DeleteAssembly
            _log.Warn("AssemblyContentView - IAssembly.DeleteAssembly")
            AssemblyController.DeleteAssembly()
        End Sub

        Function GetAssembliesByManProc() As String Implements IAssemblyBase.GetAssembliesByManProc
            _log.WarnFormat("AssemblyContentView - Начали IAssembly.GetAssembliesByManProc")
            Return AssemblyController.GetAssembliesForManProc()
        End Function

        ''' <summary>
        ''' The result is the controller's IsBeforeAssemblyDate answer for the given procedure list.
        ''' </summary>
        Function IsDoneMeeting(jsonManagerProcedureList As String) As Boolean _
            Implements IAssembly.IsDoneMeeting
            _log.WarnFormat("AssemblyContentView - Начали IAssembly.IsDoneMeeting")
            Return AssemblyController.IsBeforeAssemblyDate(jsonManagerProcedureList)
        End Function

        Sub UpdateIsFirstAssembly() Implements IAssembly.UpdateIsFirstAssembly
            _log.WarnFormat("AssemblyContentView - Начали IAssembly.UpdateIsFirstAssembly")
            ' Besides updating the first-meeting flag, the controller call also sends statistics.
            AssemblyController.UpdateFirstMeetingAndSendStatistic()
        End Sub

        Function GetAssemblyListByManProcByType() As String Implements IAssemblyBase.GetAssemblyListByManProcByType
            _log.WarnFormat("AssemblyContentView - начали IAssembly.GetAssemblyListByManProcByType")
            Return AssemblyController.GetAssemblyListByType()
        End Function

        Function GetCreditorInitiatorFromLookup() As String Implements IAssembly.GetCreditorInitiatorFromLookup
            _log.Warn("AssemblyContentView - начали IAssembly.GetCreditorInitiatorFromLookup")
            Return AssemblyController.SelectInitiators()
        End Function

        Function GetAssemblyJsonByIdAndSetAssemblyCacheInAMA(json As String) As String Implements IAssembly.GetAssemblyJsonByIdAndSetAssemblyCacheInAMA
            _log.Warn("AssemblyContentView - начали IAssembly.GetAssemblyJsonByIdAndSetAssemblyCacheInAMA")
            Return AssemblyController.GetAssemblyJsonById(json)
        End Function

        Function EditContact(json As String) As String Implements IAssembly.EditContact
            _log.Warn("AssemblyContentView - начали IAssembly.EditContact")
            Return AssemblyController.BuildContactJson(json)
        End Function

        Function ContactAllLookup() As String Implements IAssembly.ContactAllLookup
            _log.Warn("AssemblyContentView - начали IAssembly.ContactAllLookup")
            Return AssemblyController.SelectNotificationContacts()
        End Function

        Function ContactOneLookup() As String Implements IAssembly.ContactOneLookup
            _log.Warn("AssemblyContentView - начали IAssembly.ContactOneLookup")
            Return AssemblyController.SelectNotificationContact()
        End Function

        Function GetSRO() As String Implements IAssembly.GetSRO
            _log.Warn("AssemblyContentView - начали IAssembly.GetSRO")
            Return AssemblyController.GetSroJson()
        End Function

        Function GetDebtorHeir() As String Implements IAssembly.GetDebtorHeir
            Return AssemblyController.GetDebtorHeirJson()
        End Function

        ''' <summary>
        ''' The branch picks the data source by debtor kind: a physical debtor returns its own name
        ''' and address, any other debtor returns the director's.
        ''' </summary>
        Function GetPhysicFIOAndAddress() As String Implements IAssembly.GetPhysicFIOAndAddress
            _log.Warn("AssemblyContentView - начали IAssembly.GetPhysicFIOAndAddress")

            If AMAState.IsPhysicalDeptor Then
                _log.Warn("AssemblyContentView - начали IAssembly.GetPhysicFIOAndAddress")
                Return AssemblyController.GetPhysicFioAndAddressJson()
            Else
                _log.Warn("AssemblyContentView - начали IAssembly.GetFIODirectorAndAddress")
                Return AssemblyController.GetDirectorFioAndAddressJson()
            End If
        End Function

        Function GetRosreestr() As String Implements IAssembly.GetRosreestr
            _log.WarnFormat("AssemblyContentView - начали IAssembly.GetRosreestr")
            Return AssemblyController.GetRosreestr()
        End Function

        Sub SaveRosreestr(json As String) Implements IAssembly.SaveRosreestr
            _log.Warn("AssemblyContentView - начали IAssembly.SaveRosreestr")
            AssemblyController.SaveRosreestr(json)
        End Sub

        ''' <summary>
        ''' The current manager-procedure id from AMAState is added to the page's JSON, so the page
        ''' does not have to send it.
        ''' </summary>
        Function GetCommCreditors(json As String) As String Implements IAssembly.GetCommCreditors
            _log.Warn("AssemblyContentView - начали IAssembly.GetCommCreditors")
            Return AssemblyController.GetCommCreditorsJson(AMAState.ManProcId, json)
        End Function

        Function GetCreditorsForMembers(jsonManagerProcedureList As String) As String _
            Implements IAssembly.GetCreditorsForMembers
            _log.Warn("AssemblyContentView - начали IAssembly.GetCreditorsForMembers")
            Return AssemblyController.GetVoteMembersJson(jsonManagerProcedureList)
        End Function

        Function GetGroupClaimsForMembers(jsonManagerProcedureList As String) As String _
            Implements IAssembly.GetGroupClaimsForMembers
            _log.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsForMembers")
            Return AssemblyController.GetGroupVoteMembersJson(jsonManagerProcedureList)
        End Function

        ''' <summary>
        ''' Here json is a bare Guid string rather than a JSON document: an empty string becomes
        ''' Guid.Empty, any other value must parse as a Guid or New Guid raises FormatException, and
        ''' Nothing raises NullReferenceException at Equals.
        ''' </summary>
        Function GetGroupClaimsBuildersCreditorsForMembers(jsonManagerProcedureList As String, json As String) As _
            String Implements IAssembly.GetGroupClaimsBuildersCreditorsForMembers
            _log.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsBuildersCreditorsForMembers")
            Dim s As String
            If json.Equals(String.Empty) Then
                _log.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsBuildersCreditorsForMembers")
                s = AssemblyController.GetBuilderGroupClaimsJson(jsonManagerProcedureList, Guid.Empty)
            Else
                _log.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsBuildersCreditorsForMembers")
                s = AssemblyController.GetBuilderGroupClaimsJson(jsonManagerProcedureList, New Guid(json))
            End If
            Return s
        End Function

        Public Overridable Function GetCreditorsForNotification(jsonManagerProcedureList As String) As String Implements IAssembly.GetCreditorsForNotification
            _log.Warn("AssemblyContentView - начали IAssembly.GetCreditorsForNotification")
            Return AssemblyController.GetNotificationMembersJson(jsonManagerProcedureList)
        End Function

        Public Overridable Function GetWorkersForNotification(jsonManagerProcedureList As String) As String Implements IAssembly.GetWorkersForNotification
            _log.Warn("AssemblyContentView - начали IAssembly.GetWorkersForNotification")
            Return AssemblyController.GetWorkersNotificationJson(jsonManagerProcedureList)
        End Function

        Function GetWorkersForMembers(jsonManagerProcedureList As String) As String _
            Implements IAssembly.GetWorkersForMembers
            _log.Warn("AssemblyContentView - начали IAssembly.GetWorkersForMembers")
            Return AssemblyController.WorkersForMembersJson(jsonManagerProcedureList)
        End Function

        Function GetRepresentatives() As String Implements IAssembly.GetRepresentatives
            _log.Warn("AssemblyContentView - начали IAssembly.GetRepresentatives")
            Return AssemblyController.RepresentativesJson()
        End Function

        ''' <summary>
        ''' Any controller failure is logged and the page gets the empty JSON array "[]", so the
        ''' script always receives an array.
        ''' </summary>
        Function GetRepresentativeListByMember(json As String) As String _
            Implements IAssembly.GetRepresentativeListByMember
            Dim result As String = "[]"
            Try
                result = AssemblyController.GetRepresentatives(json)
            Catch ex As Exception
                ' ErrorFormat with the exception as its argument writes the full exception text,
                ' stack trace included.
                Logger.ErrorFormat("Ошибка при получении списка представителей: {0}", ex)
            End Try
            Return result
        End Function

        Sub SetDocumentsGenerationType(isPackage As Boolean) Implements IExternalDocuments.SetDocumentsGenerationType
            _log.Warn("AssemblyContentView - начали IAssembly.SetDocumentsGenerationType")
            AssemblyController.SetDocumentsGenerationType(isPackage)
        End Sub

        Function GetDocumentsGenerationType() As Boolean Implements IExternalDocuments.GetDocumentsGenerationType
            _log.Warn("AssemblyContentView - начали IAssembly.GetDocumentsGenerationType")
            Return AssemblyController.GetDocumentsGenerationType()
        End Function

        Sub GenerateNotify(json As String) Implements IExternalDocuments.GenerateNotify
            _log.Warn("AssemblyContentView - начали IAssembly.GenerateNotify")
            AssemblyController.SendAssemblyDocument(json, False)
        End Sub

        Sub GenerateNotifyPackage(json As String, isPackage As Boolean) Implements IExternalDocuments.GenerateNotifyPackage
            _log.Warn("AssemblyContentView - начали IAssembly.GenerateNotifyPackage")
            AssemblyController.SendAssemblyDocument(json, isPackage)
        End Sub

        ''' <summary>
        ''' Builds the "not yet available" notice from two flags; isFromIndividual is checked last
        ''' and wins, so both flags True gives the third wording, and both False gives the committee
        ''' wording.
        ''' </summary>
        Sub CommandNotImplemented(isPackage As Boolean, isFromIndividual As Boolean) Implements IExternalDocuments.CommandNotImplemented
            _log.Warn("AssemblyContentView - начали IExternalDocuments.CommandNotImplemented")
            Dim section As String = "комитета кредиторов"
            If isPackage Then
                section = "собрания работников"
            End If

            If isFromIndividual Then
                section = "собрания дольщиков"
            End If

            ' Alert with no owner window; the method only informs the user and does not change any
            ' state.
            Alert.Info(Nothing, $"Для {section} формирование Уведомления о собрании в формате PDF находится в процессе разработки")
        End Sub

        Sub PrintEnvelope(json As String) Implements IExternalDocuments.PrintEnvelope
            _log.Warn("AssemblyContentView - начали IAssembly.PrintEnvelope")
            AssemblyController.PrintEnvelopes(json)
        End Sub

        Function GetFoldersForNotificationDocs() As String Implements IExternalDocuments.GetFoldersForNotificationDocs
            _log.Warn("AssemblyContentView - начали IExternalDocuments.GetFoldersForNotificationDocs")
            Return AssemblyController.CurrentFilesPath()
        End Function

        ''' <summary>
        ''' Starts the PDF notification flow. The debtor argument holds the PDF settings as JSON,
        ''' the Boolean becomes both the batch flag and isFromIndividual, and json is turned into
        ''' the participant list; after that a background worker loads the notification page, and
        ''' the method does not return until the worker has finished.
        ''' </summary>
        Sub SaveNotificationAsPDF(json As String, jsonManagerProcedureList As Boolean, debtor As String) Implements IExternalDocuments.SaveNotificationAsPDF
            _log.Warn("AssemblyContentView - начали IExternalDocuments.SaveNotificationAsPDF")
            ' If debtor holds JSON null the result is Nothing, and the first property read below
            ' raises NullReferenceException.
            Dim pdftimaster = JsonConvert.DeserializeObject(Of ModelForGenerateNotificationInPDF)(debtor)
            Dim backgroundWorker As New BackgroundWorker
            backgroundWorker.WorkerSupportsCancellation = True

            ' AddressOf chooses the private (sender, e) overload of the same name, because that is
            ' the only one whose signature matches the DoWork delegate.
            AddHandler backgroundWorker.DoWork, AddressOf SaveNotificationAsPDF
            AddHandler backgroundWorker.RunWorkerCompleted, AddressOf SaveNotificationAsPDF_RunWorkerCompleted

            ' Only these settings are copied into the shared model, so any other values it holds
            ' stay as an earlier call left them.
            modelForGenerateInDatamart.путьДоФХ = pdftimaster.путьДоФХ
            modelForGenerateInDatamart.открытьПапкуПослеСохранения = pdftimaster.открытьПапкуПослеСохранения
            modelForGenerateInDatamart.добавитьПодписьАУ = pdftimaster.добавитьПодписьАУ
            modelForGenerateInDatamart.добавитьВДелопроизводство = pdftimaster.добавитьВДелопроизводство
            modelForGenerateInDatamart.генерироватьПакетно = jsonManagerProcedureList

            modelForGenerateInDatamart.сохранитьКакАрхив = pdftimaster.сохранитьКакАрхив
            modelForGenerateInDatamart.сертификат = pdftimaster.сертификат

            ' The participant list is built before the worker starts, so the page's callbacks read
            ' this call's participants and not an earlier list.
            listMeetingParticipant = AssemblyController.BuildMeetingParticipants(json)
            isFromIndividual = jsonManagerProcedureList
            IsBackgroundWorkStarted = False
            addQuestionManagerSign = modelForGenerateInDatamart.добавитьПодписьАУ

            ' Statistics are sent only when the archive option is chosen, and this happens before
            ' any document is produced.
            If modelForGenerateInDatamart.сохранитьКакАрхив Then
                AssemblyController.SendStatisticsSection407()
            End If
            ' The worker was created a few lines above, so IsBusy is False here and the progress
            ' window and worker both start.
            If Not backgroundWorker.IsBusy Then
                ' The progress window stays open after this method returns; GenerateReport closes
                ' it with Progress.CloseP.
                Progress.Start(Me, "Уведомление о собрании кредиторов в PDF", "Подготовка документа", True, False)
                backgroundWorker.RunWorkerAsync()
            End If

            ' Pumping UI messages while waiting is needed because the DoWork handler marshals its
            ' work back to the UI thread with Invoke; blocking that thread without DoEvents would
            ' leave Invoke waiting for good.
            While backgroundWorker.IsBusy
                Application.DoEvents()
            End While
        End Sub

        ''' <summary>
        ''' Returns the chosen certificate's serial number on OK, a fixed marker string on Ignore,
        ''' and Nothing on any other dialog result or when no certificate was selected, because
        ''' certificate stays Nothing in those cases.
        ''' </summary>
        Function ShowDigitalSignatureDialog(jsonManagerProcedureList As String) As String Implements IExternalDocuments.ShowDigitalSignatureDialog
            ' The cache folder is set before the form is created, which places the dialog's
            ' browser cache under the user's roaming application data.
            MIRENOR.API.WebBrowserSettings.UserCacheFolder = IO.Path.Combine(Environment.GetFolderPath(
                                                                 Environment.SpecialFolder.ApplicationData),
                                                                 "EvvoTo\AMA\WebView2_Cache\")
            Dim filePath = Path.Combine(PathHelper.FormsPath, "digitalSignature\index.html")
            Dim certificate As MIRENOR.API.Interfaces.DigitalSignature.ICertificate = Nothing
            ' The Using block disposes the form on every path, including the early Return on
            ' Ignore.
            Using form As New MIRENOR.API.Service.DigitalSignature.Forms.DigitalServiceForm(
                filePath,
                    jsonManagerProcedureList,
                    ""
            )
                Dim result = form.ShowDialog()
                If result = DialogResult.OK Then
                    ' Each outcome reports its own statistics section: OK sends 408 and Ignore
                    ' sends 409; any other result sends none.
                    AssemblyController.SendStatisticsSection408()
                    certificate = form.SelectedCertificate
                ElseIf result = DialogResult.Ignore Then
                    AssemblyController.SendStatisticsSection409()
                    Return "Без сертификата"
                End If
            End Using
            Return certificate?.SerialNumber
        End Function

        Sub ShowAlert(json As String) Implements IAssembly.ShowAlert
            Alert.Info(Nothing, json)
        End Sub

        ''' <summary>
        ''' Asks the user for the published message data; on cancel (Nothing from the form) the
        ''' method returns Nothing and saves nothing. Otherwise the meeting JSON is deserialized,
        ''' stamped with the message number and date, re-serialized, saved, and the updated JSON is
        ''' returned to the page.
        ''' </summary>
        Function ElrolorSendAboutAssembly(json As String) As String Implements IExternalElrolorSub.ElrolorSendAboutAssembly
            _log.Warn("AssemblyContentView - начали IAssembly.ElrolorSendAboutAssembly")
            Dim res As String = Nothing ' результат - Json собраний

            Dim EfrsbModel As DataAboutMessageEfrsbModel = AssemblyController.ShowEfrsbMessageForm()
            If EfrsbModel IsNot Nothing Then
                Dim Assembly As Meeting = JsonConvert.DeserializeObject(Of Meeting)(json)
                Assembly.NumberMessageEFRSB = EfrsbModel.MessageNumber
                Assembly.PublicationDateEFRSB = EfrsbModel.MessageDate
                res = JsonConvert.SerializeObject(Assembly)
                ' Saving through SaveToAMA, and not straight to the controller, keeps the
                ' date-change check and the demand resync in effect.
                Me.SaveToAMA(res)
            End If

            Return res
        End Function

        Function GetLinkEfrsbMessageText() As String Implements IExternalElrolorSub.GetLinkEfrsbMessageText
            Return AssemblyController.GetEfrsbDataLinkText()
        End Function

        ''' <summary>
        ''' Same flow as ElrolorSendAboutAssembly, except that the message data goes into the
        ''' results fields of the meeting.
        ''' </summary>
        Function ElrolorSendAboutResults(json As String) As String Implements IExternalElrolorSub.ElrolorSendAboutResults
            _log.Warn("AssemblyContentView - начали IAssembly.ElrolorSendAboutResults")
            Dim res As String = Nothing ' Результат - Json собраний
            Dim EfrsbModel As DataAboutMessageEfrsbModel = AssemblyController.ShowResultEfrsbMessageForm()
            If EfrsbModel IsNot Nothing Then
                Dim Assembly As Meeting = JsonConvert.DeserializeObject(Of Meeting)(json)
                Assembly.ResultsNumberMessageEFRSB = EfrsbModel.MessageNumber
                Assembly.ResultsPublicationDateEFRSB = EfrsbModel.MessageDate
                res = JsonConvert.SerializeObject(Assembly)
                SaveToAMA(res)
            End If
            Return res
        End Function

        Function GetLinkEfrsbMessageResultText() As String Implements IExternalElrolorSub.GetLinkEfrsbMessageResultText
            Return AssemblyController.GetEfrsbLinkText()
        End Function

        ''' <summary>
        ''' Устанавливает даты заявок в ЕФРСБ по дате собрания, если заявки имеются.
        ''' </summary>
        ''' <param name="DateAssembly">Дата собрания.</param>
        Public Sub SyncEfrsbDemandDates(DateAssembly As DateTime)
            ' The announcement demand and the results demand are handled separately; each one is
            ' updated and saved only when its row exists, so a missing row is skipped without
            ' error.
            Dim EfrsbDemand = AssemblyController.GetEfrsbDemandRow()
            If EfrsbDemand IsNot Nothing Then
                ' Устанавливаем значения через контроллер
                GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.SetDatesByAssembly(EfrsbDemand,
                                                                                      DateAssembly,
                                                                                      CType(CInt(EfrsbDemand.message_type), Global.Interop.Elrolor.Model.MessageType))
                ' The save follows the date update so the new dates are written in the same pass.
                AssemblyController.SaveEfrsbDemands()
            End If

            Dim EfrsbResultDemand = AssemblyController.GetResultEfrsbDemandRow()
            If EfrsbResultDemand IsNot Nothing Then
                ' Устанавливаем значения через контроллер
                GARTARO.AutomationEFRSB.Controllers.EfrsbDemandController.SetDatesByAssembly(EfrsbResultDemand,
                                                                                         DateAssembly,
                                                                                         CType(CInt(EfrsbResultDemand.message_type), Global.Interop.Elrolor.Model.MessageType))
                AssemblyController.SaveResultEfrsbDemands()
            End If
        End Sub

        Sub OpenRequestContractKommersant() Implements IExternalElrolorSub.OpenRequestContractKommersant
            _log.Warn("AssemblyContentView - начали IAssembly.OpenRequestContractKommersant")
            AssemblyController.OpenEfrsbDocument()
        End Sub

        'Добавление представителя
        Sub AddRepresentative(json As String) Implements IAssembly.AddRepresentative
            _log.Warn("AssemblyContentView - начали IAssembly.AddRepresentative")
            AssemblyController.AddRepresentative(json)
        End Sub

        Sub EditRepresentative(json As String) Implements IAssembly.EditRepresentative
            _log.Warn("AssemblyContentView - начали IAssembly.EditRepresentative")
            AssemblyController.EditRepresentative(json)
        End Sub

        Function GetRepresentativeById(json As String) As String _
            Implements IAssembly.GetRepresentativeById
            _log.Warn("AssemblyContentView - начали IAssembly.GetRepresentativeById")
            Return AssemblyController.GetRepresentativeById(json)
        End Function

        Function GetListBuildersObjects() As String Implements IAssembly.GetListBuildersObjects
            _log.Warn("AssemblyContentView - начали IAssembly.GetListBuildersObjects")
            Return AssemblyController.GetBuildersList()
        End Function

        'Запрос на получение списка шаблонов Уведомления
        Function GetTemplatesByGroup() As String Implements IAssembly.GetTemplatesByGroup
            _log.Warn("AssemblyContentView - начали IAssembly.GetTemplatesByGroup")
            Return AssemblyController.GetTemplatesByGroup()
        End Function

        ''' <summary>
        ''' Helpers behind the PDF settings form: pick a folder, check a path, open a folder and
        ''' create a folder after the user confirms.
        ''' </summary>
        Function OpenFolderDialog(json As String) As String Implements IPdfForm.OpenFolderDialog
            _log.Warn("AssemblyContentView - начали IPdfForm.OpenFolderDialog")
            Return AssemblyController.BrowseForFolder(json)
        End Function

        Function ValidatePath(json As String) As Boolean Implements IPdfForm.ValidatePath
            _log.Warn("AssemblyContentView - начали IPdfForm.ValidatePath")
            Return AssemblyController.IsEmptyOrExistingFolder(json)
        End Function

        Sub OpenFolder(json As String) Implements IPdfForm.OpenFolder
            _log.Warn("AssemblyContentView - начали IPdfForm.OpenFolder")
            AssemblyController.OpenFolder(json)
        End Sub

        Function AskAndCreateDirectory(json As String) As String Implements IPdfForm.AskAndCreateDirectory
            _log.Warn("AssemblyContentView - начали IPdfForm.AskAndCreateDirectory")
            ' CStr turns the controller's result into text for the page, e.g. "True" or "False" if
            ' the controller returns a Boolean.
            Return CStr(AssemblyController.CreateFolderIfConfirmed(json))
        End Function

        'Количество кредиторов у строителя
        Function GetCountBuildersCreditors(json As String, jsonManagerProcedureList As String) As String _
            Implements IAssembly.GetCountBuildersCreditors
            _log.Warn("AssemblyContentView - начали IAssembly.GetCountBuildersCreditors")
            If json.Equals(String.Empty) Then
                Return "0"
            Else
                Return AssemblyController.GetBuildersCreditorCount(New Guid(json), jsonManagerProcedureList)
            End If
        End Function

        'Участники собрания кредиторов по объекту
        Function GetBuildersCreditorsMembers(json As String, jsonManagerProcedureList As String) As String _
            Implements IAssembly.GetBuildersCreditorsMembers
            _log.Warn("AssemblyContentView - начали IAssembly.GetBuildersCreditorsMembers")

            If json.Equals(String.Empty) Then
                Return AssemblyController.BuilderCreditorsForMembersJson(Guid.Empty, jsonManagerProcedureList)
            Else
                Return AssemblyController.BuilderCreditorsForMembersJson(New Guid(json), jsonManagerProcedureList)
            End If
        End Function

        'Получение кредиторов по объекту без дублирования с кредиторами участниками собрания кредиторов
        Function GetBuilderCreditorsForNotification(json As String, jsonManagerProcedureList As String) As String _
            Implements IAssembly.GetBuilderCreditorsForNotification
            _log.Warn("AssemblyContentView - начали IAssembly.GetBuilderCreditorsForNotification")

            If json.Equals(String.Empty) Then
                Return AssemblyController.BuilderCreditorsForNotificationJson(Guid.Empty, jsonManagerProcedureList)
            Else
                Return AssemblyController.BuilderCreditorsForNotificationJson(New Guid(json), jsonManagerProcedureList)
            End If
        End Function

        ''' <summary>
        ''' Opens a document from the template selected by the page for the given meeting JSON.
        ''' </summary>
        Sub GenerateTemplateById(json As String, Assembly As String) Implements IExternalDocuments.GenerateTemplateById
            _log.Warn("AssemblyContentView - начали IAssembly.GenerateTemplateById")
            AssemblyController.OpenAssemblyDocument(json, Assembly)
        End Sub

        Function GetProcedureId() As String Implements IExternalProcedureInfo.GetProcedureId
            _log.Warn("AssemblyContentView - начали IAssembly.GetProcedureId")
            Return AssemblyController.GetProcedureId()
        End Function

        Function GetDebtorAddress() As String Implements IExternalDebtorInfo.GetDebtorAddress
            _log.Warn("AssemblyContentView - начали IAssembly.GetDebtorAddress")
            Return AssemblyController.GetDebtorAddress()
        End Function

        Function GetJudgeInfo() As String Implements IExternalProcedureInfo.GetJudgeInfo
            _log.Warn("AssemblyContentView - начали IAssembly.GetJudgeInfo")
            Return AssemblyController.GetJudgeInfo()
        End Function

        Function GetManagerWorkAddress() As String Implements IExternalManagerInfo.GetManagerWorkAddress
            _log.Warn("AssemblyContentView - начали IAssembly.GetManagerWorkAddress")
            Return AssemblyController.GetManagerWorkAddress()
        End Function

        Function GetDebtorName() As String Implements IExternalDebtorInfo.GetDebtorName
            _log.Warn("AssemblyContentView - начали IAssembly.GetDebtorName")
            Return AssemblyController.GetDebtorName()
        End Function

        Function GetActionId(assemblyId As String) As String Implements IAssembly.GetActionId
            _log.Warn("AssemblyContentView - начали IAssembly.GetActionId")
            Return AssemblyController.GetActionId(assemblyId)
        End Function

        ''' <summary>
        ''' The isFromIndividual parameter shadows the field of the same name and is passed straight
        ''' to the controller.
        ''' </summary>
        Function GetCustomAddress(strJsonProcedureList As String, isFromIndividual As Boolean) As String Implements IAssembly.GetCustomAddress
            _log.Warn("AssemblyContentView - начали IAssembly.GetCustomAddress")
            Return AssemblyController.GetDefaultAddressesForAssembly(strJsonProcedureList, isFromIndividual)
        End Function

        ''' <summary>
        ''' Prints ballots for one participant or as a package, depending on isPackage.
        ''' </summary>
        Sub GenerateBulletinPackage(json As String, isPackage As Boolean) Implements IExternalDocuments.GenerateBulletinPackage
            _log.Warn("AssemblyContentView - начали IAssembly.GenerateBulletinPackage")
            AssemblyController.PrintBallotPackage(json, isPackage)
        End Sub

        Function GetProceduresAgenda() As String Implements IAssembly.GetProceduresAgenda
            _log.WarnFormat("AssemblyContentView  - начали выполнение IAssembly.GetProceduresAgenda")
            Return AssemblyController.GetAgenda()
        End Function

        Function GetProcedureAgendaFull() As String Implements IAssembly.GetProcedureAgendaFull
            _log.WarnFormat("AssemblyContentView - начали выполнение IAssembly.GetProcedureAgendaFull")
            Return AssemblyController.GetFullAgenda()
        End Function

        Sub GenerateVoteList() Implements IExternalDocuments.GenerateVoteList
            _log.Warn("AssemblyContentView - начали IAssembly.GenerateVoteList")
            AssemblyController.ShowDocumentsBrowser()
        End Sub

        Function GetDefaultReceptionTimeJson() As String Implements IAssembly.GetDefaultReceptionTimeJson
            _log.Warn("AssemblyContentView - начали IAssembly.GetDefaultReceptionTimeJson")
            Return AssemblyController.GetDefaultReceptionTime()
        End Function

        Sub SetDefaultReceptionTime(json As String, datetimeReceptionJson As String) Implements IAssembly.SetDefaultReceptionTime
            _log.Warn("AssemblyContentView - начали IAssembly.SetDefaultReceptionTime")
            AssemblyController.SetDefaultReceptionTime(json, datetimeReceptionJson)
        End Sub

        Function GetFIOCommCreditorVP(json As String) As String Implements IAssembly.GetFIOCommCreditorVP
            _log.Warn("AssemblyContentView - начали IAssembly.GetFIOCommCreditorVP")
            ' The argument is plain text, not JSON: it is returned declined into the ablative
            ' case.
            Return GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(json, OBVEVO.Domain.Declension.Padezh.Ablative)
        End Function

        Function GetCountWorker() As String Implements IAssembly.GetCountWorker
            _log.Warn("AssemblyContentView - начали IAssembly.GetCountWorker")
            Return AssemblyController.GetWorkerCount()
        End Function

        Sub OpenWorkerProps() Implements IAssembly.OpenWorkerProps
            _log.Warn("AssemblyContentView - начали IAssembly.OpenWorkerProps ")
            AssemblyController.ShowCreditorsForm()
        End Sub

        Function GetHolidaysByDate(year As Integer, month As Integer) As String Implements IAssembly.GetHolidaysByDate
            _log.Warn("AssemblyContentView - начали IAssembly.GetHolidaysByDate")
            Return AssemblyController.GetHolidaysByDate(year, month)
        End Function

        Sub UpdateMemberInfo(json As String) Implements IAssembly.UpdateMemberInfo
            _log.Warn("AssemblyContentView - начали IAssembly.UpdateMemberInfo")
            AssemblyController.UpdateMemberInfo(json)
        End Sub

        ''' <summary>
        ''' Returns the controller's Boolean save result, so the page can tell whether the save went
        ''' through.
        ''' </summary>
        Function UpdateRepresentative(json As String) As Boolean Implements IAssembly.UpdateRepresentative
            _log.Warn("AssemblyContentView - начали IAssembly.UpdateMemberInfo")
            Return AssemblyController.SaveRepresentative(json)
        End Function

        Function CreateNewRepresentative(json As String) As String Implements IAssembly.CreateNewRepresentative
            Return AssemblyController.CreateRepresentative2(json)
        End Function

        ''' <summary>
        ''' An id that does not parse as a Guid returns False without calling the controller.
        ''' </summary>
        Function DeleteRepresentative(json As String) As Boolean Implements IAssembly.DeleteRepresentative
            Dim result As Boolean
            Dim id As Guid
            If Guid.TryParse(json, id) Then
                result = AssemblyController.DeleteRepresentative(id)
            Else
                result = False
            End If
            Return result
        End Function

        Sub OnSaveAndGoToAgenda(preist As Boolean) Implements IAssembly.OnSaveAndGoToAgenda
            ' Only sends meeting statistics; the flag is passed through unchanged.
            AssemblyController.SendAssemblyStatistics(preist)
        End Sub

#Region "ElectronicCreditorsCommittee"

        ''' <summary>
        ''' Builds the auth argument for datamart URLs from the license id and contract number.
        ''' Outside ProPlus the current manager's first row adds name, registration number and INN;
        ''' in ProPlus the manager is Nothing. Manager(0) raises an exception if the manager has no
        ''' row.
        ''' </summary>
        Private Function GetAuth() As String
            Dim licenseId = LicenseManager2.CurrentLicense.license_id
            Dim licenseKey = LicenseManager2.DefaultContractNumber
            Dim manager As gartaro.datamart.Client.Manager_for_auth = Nothing
            If Not Common.g_IsProPlus Then
                Dim managerRow = ManagerBO.GetById(Global.CreditorClaims.WorkspaceState.CurrentManagerId).Manager(0)
                manager = New gartaro.datamart.Client.Manager_for_auth()
                manager.name = managerRow.firstname
                manager.surname = managerRow.lastname
                manager.patronymic = managerRow.middlename
                manager.efrsb_number = managerRow.elrolor_regnum
                manager.inn = managerRow.inn
            End If

            Return gartaro.datamart.Client.PrepareUrlArgument_auth(licenseId, licenseKey, manager, Nothing)
        End Function

        ''' <summary>
        ''' Returns a JSON object with two keys, e.g.
        ''' {"datamart_url":"&lt;link&gt;/committee.php","auth":"&lt;argument&gt;"}, so the page can
        ''' open the committee page already signed in.
        ''' </summary>
        Public Function GetAuthForDatamartUrl() As String Implements IAssembly.GetAuthForDatamartUrl
            Logger.Debug("...ЭлектроКК - получение данных для авторизации")
            Dim url = $"{Settings.Instance.DataMartLink}/committee.php"
            Dim auth = GetAuth()
            Dim resDictionary = New Dictionary(Of String, Object) From {
                {"datamart_url", url},
                {"auth", auth}
            }
            ' The whole dictionary, the auth argument included, is written to the debug log.
            Logger.DebugFormat("......ЭлектроКК - параметры: {0}", New JavaScriptSerializer().Serialize(resDictionary))
            Logger.DebugFormat("...ЭлектроКК - получили данные для авторизации")
            Return (New JavaScriptSerializer().Serialize(resDictionary))
        End Function

        Public Function GetBaseDatamartUrl() As String Implements IAssembly.GetBaseDatamartUrl
            Return Settings.Instance.DataMartLink
        End Function

        Public Function GetProductEdition() As String Implements IAssembly.GetProductEdition
            Return Global.CreditorClaims.WorkspaceState.ProductEdition
        End Function

        Public Function GetManagerPhone() As String Implements IAssembly.GetManagerPhone
            ' Reads the phone of the current manager's first row; no row raises an exception.
            Return ManagerBO.GetById(Global.CreditorClaims.WorkspaceState.CurrentManagerId).Manager(0).phone
        End Function

        ''' <summary>
        ''' Opens the given link through the controller.
        ''' </summary>
        Public Sub OpenUrl(link As String) Implements IAssembly.OpenUrl
            AssemblyController.OpenInInternetExplorer(link)
        End Sub

        Public Sub OpenDatamartUrl(url As String) Implements IAssembly.OpenDatamartUrl
            ' The auth argument is appended with "&", so url is expected to carry a query string
            ' already: "/page.php?id=1" becomes "<link>/page.php?id=1&auth=<argument>".
            AssemblyController.OpenInInternetExplorer($"{Settings.Instance.DataMartLink}{url}&auth={GetAuth()}")
        End Sub


        ''' <summary>
        ''' Forces a fresh token sign-in every time it is called, then returns the Boolean outcome
        ''' as text, "True" or "False".
        ''' </summary>
        Public Function CheckDatamartConnection() As String Implements IAssembly.CheckDatamartConnection
            '----> Насильно пробуем авторизоваться - т.к. мы могли за время сидения в открытом собрании потерять авторизацю
            Dim licenseId = LicenseManager2.CurrentLicense.license_id
            Dim LicenseKey = LicenseManager2.DefaultContractNumber
            Dim datamart As New gartaro.datamart.Client(Settings.Instance.DatamartAPILink)
            Return CStr(New DatamartAuthHelper(DB.g_Connection).TryAuthByToken(datamart, Global.CreditorClaims.WorkspaceState.CurrentManagerId, licenseId,
                                                                             LicenseKey,
                                                                             Common.g_IsProPlus))
        End Function

        ''' <summary>
        ''' Registers a committee meeting on the datamart and always returns a serialized
        ''' CreateAssemblyResponse. Success carries ok True and the meeting id; a failed sign-in, a
        ''' network error or any other exception gives ok False, an empty id and a time-stamped
        ''' message.
        ''' </summary>
        Public Function CreateNewAssemblyOnDatamart(json As String) As String Implements IAssembly.CreateNewAssemblyOnDatamart
            Logger.DebugFormat("...ЭлектроКК - Назначение нового заседания комитета кредиторов и регистрация его на витрине")
            Dim res As New gartaro.datamart.Client.CreateAssemblyResponse
            Try
                Dim licenseId = LicenseManager2.CurrentLicense.license_id
                Dim LicenseKey = LicenseManager2.DefaultContractNumber

                '--- Насильно пробуем авторизоваться - т.к. мы могли за время сидения в назначении собрания потерять авторизацю
                Dim datamart As New gartaro.datamart.Client(Settings.Instance.DatamartAPILink)
                Dim isAuth = New DatamartAuthHelper(DB.g_Connection).TryAuthByToken(datamart, Global.CreditorClaims.WorkspaceState.CurrentManagerId, licenseId,
                                                                                    LicenseKey,
                                                                                    Common.g_IsProPlus)

                ' All remote work depends on the sign-in; if it fails, control drops past this
                ' block to the failure response below.
                If isAuth Then
                    Dim proecduretype = DBCommon.GetShortCurrentProcedureName(
                        DBCommon.GetProcedureType(AMAState.ProcedureID, Nothing))
                    ' The page JSON is read as nested dictionaries; the chained lookups below
                    ' index nested Object values late-bound, so a missing key raises an exception
                    ' that ends in the generic Catch.
                    Dim requestData As IDictionary(Of String, Object) = DirectCast(
                        New JavaScriptSerializer().DeserializeObject(json), IDictionary(Of String, Object))
                    Dim debtorInfo = DeptorBO.GetShortDebtorInfo(AMAState.DebtorID)
                    Dim meetingInfo = New gartaro.datamart.Client.MeetingInfo

                    With meetingInfo
                        'Информация о должнике
                        .debtor.inn = debtorInfo.INN
                        .debtor.ogrn = debtorInfo.OGRN
                        .debtor.snils = debtorInfo.SNILS
                        .debtor.name = debtorInfo.ShortName

                        'Дата и время ознакомления с материалами
                        .review.data.date =
                            Date.Parse(Split(CStr(requestData.Item("началоОзнакомленияСМатериалами")), " ")(0)).
                            ToString("dd.MM.yyyy")
                        .review.data.address = requestData.Item("адресОзнакомленияСМатериалами")("полныйАдрес")
                        ' Date.Parse uses the current culture, so the text the page sends must
                        ' match the machine's date and time format.
                        .review.data.time.start =
                            Date.Parse(Split(CStr(requestData.Item("началоОзнакомленияСМатериалами")), " ")(1)).
                            ToString("H:mm")
                        .review.data.time.end =
                            Date.Parse(Split(CStr(requestData.Item("окончаниеОзнакомленияСМатериалами")), " ")(1)).
                            ToString("H:mm")

                        'Дата и время ознакомления с результатами
                        .review.result.date =
                            Date.Parse(
                                Split(CStr(requestData.Item("ознакомлениеСРезультатами")("началоОзнакомленияСРезультатами")),
                                    " ")(0)).ToString("dd.MM.yyyy")
                        .review.result.address =
                            requestData.Item("ознакомлениеСРезультатами")("адресОзнакомленияСРезультатами")(
                                "полныйАдрес")
                        .review.result.time.start =
                            Date.Parse(
                                Split(CStr(requestData.Item("ознакомлениеСРезультатами")("началоОзнакомленияСРезультатами")),
                                    " ")(1)).ToString("H:mm")
                        .review.result.time.end =
                            Date.Parse(
                                Split(CStr(requestData.Item("ознакомлениеСРезультатами")("окончаниеОзнакомленияСРезультатами")),
                                    " ")(1)).ToString("H:mm")

                        'Дата и время проведения собрания
                        .date = Date.Parse(Split(CStr(requestData.Item("датаСобрания")), " ")(0)).ToString("dd.MM.yyyy")
                        .time = Date.Parse(Split(CStr(requestData.Item("датаСобрания")), " ")(1)).ToString("H:mm")
                        .procedure_type = DBCommon.GetShortCurrentProcedureName(
                            DBCommon.GetProcedureType(AMAState.ProcedureID, Nothing))
                        .debtor_address = DeptorBO.GetDeptorAddress(AMAState.DebtorID, Nothing, False)
                        .manager_phone = requestData.Item("телефонАУ")
                    End With

                    '--- запись в Поле Номер дела (verdict_id)
                    Dim man_proc = ManagerProcedureBO.GetById(Global.CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID,
                                                              AMAState.DebtorID)
                    If man_proc.ManagerProcedure.Count = 1 Then
                        meetingInfo.case_number = man_proc.ManagerProcedure(0).verdict_id
                    Else
                        meetingInfo.case_number = String.Empty
                    End If
                    ' The id returned by the datamart is passed back to the page so it can later
                    ' be deleted with DeleteAssemblyOnDatamart.
                    res.id_Meeting = datamart.CreateAssembly(meetingInfo)
                    res.ok = True
                    res.message = String.Empty

                    Dim resJson = JsonConvert.SerializeObject(res)
                    Logger.DebugFormat("......ЭлектроКК - идентификатор собрания: {0}", resJson)

                    Logger.DebugFormat("...ЭлектроКК - Назначили заседание комитета кредиторов")

                    ' Statistics are sent only after a successful create, with the SNILS stripped
                    ' of its formatting first.
                    DirectCast(AMABaseController.Instance, MainController).SendDatamartStatistic(debtorInfo.INN,
                                                                                                  debtorInfo.OGRN,
                                                                                                  StringUtils.ClearSnilsFormat(
                                                                                                      debtorInfo.SNILS),
                                                                                                  DMStatisticSections.
                                                                                                      CreateDatamartCommitteeAssembly)

                    Return resJson
                End If

                res.message = $"{Now.ToString("dd.MM.yyyy HH:mm:ss")} - Не удалось авторизоваться на Витрине данных"
                res.ok = False
                res.id_Meeting = String.Empty
            Catch ex As WebException
                ' Network errors are logged with their HTTP details through WebException_Manage;
                ' the page gets only the time-stamped message.
                WebException_Manage(ex, "Ошибка при создании электронного комитета кредиторов на витрине данных")
                res.message = $"{Now.ToString("dd.MM.yyyy HH:mm:ss")} - {ex.Message}"
                res.ok = False
                res.id_Meeting = String.Empty
            Catch ex As Exception
                Logger.Error(ex.Message, ex)
                res.message = $"{Now.ToString("dd.MM.yyyy HH:mm:ss")} - {ex.Message}"
                res.ok = False
                res.id_Meeting = String.Empty
            End Try

            Return JsonConvert.SerializeObject(res)
        End Function

        ''' <summary>
        ''' With an HTTP response, logs the URI and the status both as a number and as a name (e.g.
        ''' "404 NotFound") and closes the response; with none, for example when the connection
        ''' failed, logs a fixed connectivity reason.
        ''' </summary>
        Private Sub WebException_Manage(e As WebException, Message As String)
            If e.Response IsNot Nothing AndAlso TypeOf e.Response Is HttpWebResponse Then
                Dim w = DirectCast(e.Response, HttpWebResponse)
                Dim uristring = w.ResponseUri.ToString
                Dim statusCode = w.StatusCode
                Logger.ErrorFormat("{0}, Адрес: {1}, Код ответа: {2} {3}", Message, uristring, CInt(statusCode), statusCode)
                w.Close()
            Else
                Dim err = New StringBuilder
                err.Append(Message)
                err.Append(
                    ", Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.")
                Logger.[Error](err.ToString)
            End If
        End Sub

        ''' <summary>
        ''' Deletes a meeting on the datamart and returns a serialized DeleteAssemblyResponse. The
        ''' client here is built from DataMartLink plus "/api.php" and signs in by settings, unlike
        ''' the create path, which uses DatamartAPILink and a token.
        ''' </summary>
        Public Function DeleteAssemblyOnDatamart(json As String) As String Implements IAssembly.DeleteAssemblyOnDatamart
            Dim res As New gartaro.datamart.Client.DeleteAssemblyResponse
            Try
                Dim licenseId = LicenseManager2.CurrentLicense.license_id
                Dim LicenseKey = LicenseManager2.DefaultContractNumber

                '--- Пробуем авторизоваться - т.к. мы могли за время сидения в назначилки собрания потерять авторизацю
                Dim datamart As New gartaro.datamart.Client($"{Settings.Instance.DataMartLink}/api.php")
                Dim isAuth = New DatamartAuthHelper(DB.g_Connection).TryAuthBySettings(datamart,
                                                                                       Global.CreditorClaims.WorkspaceState.CurrentManagerId,
                                                                                       licenseId, LicenseKey,
                                                                                       Common.g_IsProPlus)

                ' The argument is a JSON string literal, so "\"abc\"" is unwrapped to abc before
                ' it is passed as the meeting id.
                datamart.DeleteAssembly(JsonConvert.DeserializeObject(Of String)(json))
                res.ok = True
                ' id_Meeting_can_be_forgotten tells the page whether it may drop the stored
                ' meeting id: True on success, False on network or generic errors.
                res.id_Meeting_can_be_forgotten = True
                res.message = String.Empty
            Catch ex As WebException
                WebException_Manage(ex, "Ошибка при удалении электронного комитета кредиторов на витрине данных")
                res.ok = False
                res.message = ex.Message
                res.id_Meeting_can_be_forgotten = False
            Catch ex As gartaro.datamart.Client.Failed_to_execute
                Logger.[Error](ex.Message, ex)
                ' On an execution failure the server's own response object is returned, keeping
                ' its message and forget flag, with ok forced to False.
                res = ex.response
                res.ok = False
            Catch ex As Exception
                Logger.[Error](ex.Message, ex)
                res.ok = False
                res.message = ex.Message
                res.id_Meeting_can_be_forgotten = False
            End Try

            Return JsonConvert.SerializeObject(res)
        End Function

        ''' <summary>
        ''' An id that does not parse as a Guid gives False without asking the controller.
        ''' </summary>
        Public Function GetShowInManagerReportValue(Id As String) As Boolean Implements IAssembly.GetShowInManagerReportValue
            Dim showInManagerReportValue As Boolean
            Dim assemblyId = Guid.Empty
            If Guid.TryParse(Id, assemblyId) Then
                showInManagerReportValue = AssemblyController.AssemblyControllerInstance.GetShowInManagerReport(assemblyId)
            Else
                showInManagerReportValue = False
            End If
            Return showInManagerReportValue
        End Function

        ''' <summary>
        ''' An id that does not parse is ignored and nothing is saved.
        ''' </summary>
        Public Sub SaveShowInManagerReportValue(showInManagerReportValue As Boolean, Id As String) Implements IAssembly.SaveShowInManagerReportValue
            Dim assemblyId = Guid.Empty
            If Guid.TryParse(Id, assemblyId) Then
                AssemblyController.AssemblyControllerInstance.SetShowInManagerReport(showInManagerReportValue, assemblyId)
            End If
        End Sub

        ''' <summary>
        ''' The warning check runs only for a valid Guid; otherwise the call does nothing.
        ''' </summary>
        Public Sub SetTrueShowInManagerReportValueIfAddedQuestion(json As String, Id As String) Implements IAssembly.SetTrueShowInManagerReportValueIfAddedQuestion
            Dim assemblyId = Guid.Empty
            If Guid.TryParse(Id, assemblyId) Then
                AssemblyController.AssemblyControllerInstance.ShowReportWarning(json, assemblyId)
            End If
        End Sub

        ''' <summary>
        ''' The Json argument is not read. Outside ProPlus every operation is allowed; in ProPlus
        ''' the employer-create command is checked for the current user and project group.
        ''' </summary>
        Function IsOperationAvailable(Json As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
            If Not Common.g_IsProPlus Then
                Return True
            End If

            Dim EmployerCommand = GARTARO.Common.CS.AppCommands.CommonEmployer.Create
            Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, EmployerCommand)
        End Function

        ''' <summary>
        ''' Reloads the license on every call, then compares dates only, so support still counts as
        ''' active for the whole of its last day.
        ''' </summary>
        Public Function GetSupportIsActive() As Boolean Implements IAssembly.GetSupportIsActive
            Global.CreditorClaims.WorkspaceState.InitializeLicense()
            Return Global.CreditorClaims.WorkspaceState.MaxSupportDate.Date >= Date.Now.Date
        End Function

        Public Function GetIsLite() As Boolean Implements IAssembly.GetIsLite
            ' The license is reloaded first so g_IsLite reflects the current license.
            Global.CreditorClaims.WorkspaceState.InitializeLicense()
            Return Common.g_IsLite
        End Function

        ''' <summary>
        ''' Returns JSON for the page: a True result holder on success, or a False result carrying
        ''' the error text.
        ''' </summary>
        Public Function OpenSite(url As String) As String Implements IAssembly.OpenSite
            Dim jsonSerializer = New JavaScriptSerializer()
            Dim ex As String = String.Empty
            Try
                ' OpenSiteForAssembly handles its own first failure, so an error reaches this
                ' Catch only if the fallback launch throws.
                OpenSiteForAssembly(url)
            Catch err As Exception
                ex = err.Message
            End Try

            If String.IsNullOrEmpty(ex) Then
                Return jsonSerializer.Serialize(New App.Interop.ResultHolder(Of Boolean)(True))
            Else
                Return jsonSerializer.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, ex))
            End If
        End Function

        ''' <summary>
        ''' The argument is an integer article code, not a meeting id; a value that does not parse
        ''' is logged and nothing opens.
        ''' </summary>
        Public Sub OpenSupportLink(assemblyId As String) Implements IAssembly.OpenSupportLink
            Try
                Dim messageCode As Integer = 0
                If Integer.TryParse(assemblyId, messageCode) Then
                    Dim url = Interop.Instruction.InstructionUrlHelper.GetUrl(messageCode)
                    ' The JSON result of OpenSite is discarded here; failures show up only in the
                    ' log.
                    OpenSite(url)
                Else
                    Logger.ErrorFormat("Неправильно указан идентификатор статьи, пытаются открыть: {0}", assemblyId)
                End If
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при переходе на статью из базы знаний: {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Tries the shell first; if that throws, the error is logged and the URL is opened with
        ''' iexplore.exe instead.
        ''' </summary>
        Private Sub OpenSiteForAssembly(url As String)
            Try
                WinAPIWrapper.ShellExecute(url)
                Return
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при открытии сайта dordador.ru. URL: {0}, Сообщение об ошибке: {1}", url,
                                   ex.Message)
            End Try

            Process.Start("iexplore.exe", url)
        End Sub

        Public Sub MailToSupport() Implements IAssembly.MailToSupport
            ' Starts the mail client through a mailto: link built from the configured support
            ' address.
            System.Diagnostics.Process.Start("mailto:" & Settings.Instance.SupportEmail)
        End Sub

        Public Sub ShowActivateSupport() Implements IAssembly.ShowActivateSupport
            LicenseManager3.OpenDordadorBuyPage()
        End Sub

        Public Function GetIsLocalDB() As Boolean Implements IAssembly.GetIsLocalDB
            Return Settings.Instance.IsLocalDB
        End Function
#End Region

        ''' <summary>
        ''' Обработка значений на фронтенде
        ''' </summary>
        ''' <returns></returns>
        Public Function GetContentData() As String Implements IExternalMeetingNotification.GetContentData
            _log.WarnFormat("AssemblyContentView - начали  IExternalMeetingNotification.GetContentData")
            Dim applicationFromDatamart As String = AssemblyController.GetContentData(listMeetingParticipant,
                                                                         isFromIndividual, addQuestionManagerSign,
                                                                         modelForGenerateInDatamart.
                                                                             добавитьВДелопроизводство)
            Return applicationFromDatamart
        End Function

        Public Function GetLastMailOutNumber() As String Implements IExternalMeetingNotification.GetLastMailOutNumber
            _log.WarnFormat("AssemblyContentView - начали IExternalMeetingNotification.GetLastMailOutNumber")
            Dim managerProcedureId As Guid = AMAState.ManProcId
            Dim timeProvider As ITimeProvider = New SimpleTimeProvider()
            ' The next mail number minus one gives the last number already used: if the next free
            ' number is 12, the first element is 11.
            Dim fromMailCoutNumber As Long = MailOutBO.GetNextMailNumberSimply(managerProcedureId) - 1
            Dim countMail As Long = MailOutBO.GetCountMail(managerProcedureId)
            ' The year count uses the current time from SimpleTimeProvider.
            Dim countMailInYear As Long = MailOutBO.GetCountMailInYear(managerProcedureId, timeProvider)
            ' The page receives a three-element array, e.g. [11, 40, 5]: last used number, total
            ' count, count this year.
            Return Newtonsoft.Json.JsonConvert.SerializeObject(New Long() {fromMailCoutNumber, countMail,
                                                                           countMailInYear})
        End Function

        ''' <summary>
        ''' Генерация на фронте
        ''' </summary>
        ''' <param name="jsonManagerProcedureList"></param>
        ''' <param name="debtor"></param>
        ''' <param name="model"></param>
        Public Sub GenerateReport(jsonManagerProcedureList As String, debtor As String, model As String) Implements IExternalMeetingNotification.GenerateReport
            _log.WarnFormat("AssemblyContentView - начали  IExternalMeetingNotification.GenerateReport")
            Progress.ShowMessage("Сохраняем документы одним файлом")
            ' One file is saved per participant with the shared model; an empty list saves
            ' nothing, but the folder still opens and statistics are still sent.
            For Each participant In listMeetingParticipant
                AssemblyController.SaveNotificationFile(debtor, jsonManagerProcedureList, modelForGenerateInDatamart,
                                                         participant, Nothing, True)
            Next
            ' Closes the progress window opened by SaveNotificationAsPDF.
            Progress.CloseP()
            If modelForGenerateInDatamart.открытьПапкуПослеСохранения Then
                ' Opens the target folder path through the shell so the user sees the saved files.
                Process.Start(modelForGenerateInDatamart.путьДоФХ)
            End If
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.GenerateCreditorMeetingsNotificationInPDF, Nothing)
        End Sub

        Public Sub GenerateReportForIndividualDocuments(debtor As String, model As String,
                                                        jsonManagerProcedureList As String) _
            Implements IExternalMeetingNotification.GenerateReportForIndividualDocuments
            _log.WarnFormat("AssemblyContentView - начали  IExternalMeetingNotification.GenerateReportForIndividualDocuments")
            ' Unlike GenerateReport, the letters are exported in a single controller call that
            ' takes the whole participant list.
            AssemblyController.ExportNotificationLetters(debtor, model, modelForGenerateInDatamart,
                                                       listMeetingParticipant)
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.GenerateCreditorMeetingsNotificationInPDF, Nothing)
        End Sub

        Private Sub SaveNotificationAsPDF_RunWorkerCompleted(sender As Object,
                                                             e As System.ComponentModel.RunWorkerCompletedEventArgs)

            ' Re-enables the view that the DoWork handler disabled.
            Enabled = True
        End Sub

        Private Sub SaveNotificationAsPDF(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
            ' DoWork runs on a pool thread, but the browser and Enabled must be used on the UI
            ' thread, so the work is marshalled there with Invoke. Invoke returns once navigation
            ' has started, not when the page has loaded, so the worker completes almost at once.
            Invoke(New MethodInvoker(
                Sub()
                    Try
                        Enabled = False
                        ' Making this view the page's script object is what lets the notification
                        ' page call GetContentData and GenerateReport.
                        Document.ObjectForScripting = Me
                        Document.Navigate(PathHelper.CreditorMeetingNotification)
                    Catch ex As Exception
                        ' Errors are shown in the progress window; the completed handler still
                        ' runs and re-enables the view.
                        Progress.ShowError(Me, ex.Message, ex)
                    End Try
                End Sub))
        End Sub

        Sub CheckRosreestrInProcedure() Implements IAssembly.CheckRosreestrInProcedure
            ' Asks the controller to check the Rosreestr field for the current procedure.
            AssemblyController.CheckRosreestrField()
        End Sub
    End Class

End Namespace
