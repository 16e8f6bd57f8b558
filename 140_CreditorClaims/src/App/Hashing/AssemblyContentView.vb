' Shows the assembly (meeting) pages in an embedded browser and implements the callback interfaces
' those pages rely on. LoadView picks the page and the AssemblyType from the current section.
' Nearly every interface member then logs a trace and forwards its string argument to the shared
' AssemblyController, returning that controller's JSON. The datamart members build authorization
' data, call the datamart client and wrap each outcome in a serialized response object. PDF
' notices take two steps: SaveNotificationAsPDF stores the participants and options in fields and
' loads a second, hidden browser, and GetContentData and the GenerateReport methods later read
' those fields back.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.AutomationEFRSB.Models
Imports GARTARO.EFRSB.DB.Datasets
Imports CreditorClaims
Imports Interop.Datamart
Imports Interop.Instruction
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports WinAPIWrapper = OBVEVO.Common.CS.WinAPIWrapper
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Declension
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Assembly
Imports MIRENOR.API.Interfaces.DigitalSignature
Imports MIRENOR.API.Service.DigitalSignature.Forms
Imports ElrolorMessageType = Interop.Elrolor.Model.MessageType

Namespace App.Hashing


    Public Class AssemblyContentView
        Inherits BrowserContentView
        Implements IAssemblyBase
        Implements IAssembly
        Implements IExternalDebtorInfo
        Implements IExternalManagerInfo
        Implements IExternalElrolorSub
        Implements IExternalProcedureInfo
        Implements IExternalDocuments
        Implements IUserPermissionChecker
        Implements IOptimizationLog
        Implements IPdfForm
        Implements IExternalMeetingNotification

        ''' <summary>
        ''' Shared logger taken from OptimizationLog. The delegating methods write their trace
        ''' warnings here, while the instance logger _log is used for errors and datamart debugging.
        ''' </summary>
        Private Shared Log As log4net.ILog = OptimizationLog.Log

        ''' <summary>
        ''' Hidden browser used only by the PDF notification flow. Worker_DoWork points it at the
        ''' notification page with this view as its ObjectForScripting, so that page can reach
        ''' GetContentData, GetLastMailOutNumber and the GenerateReport methods.
        ''' </summary>
        Private _notificationBrowser As New WebBrowser

        ''' <summary>
        ''' Assigns _log through the overridden property, which stores it in _logValue, so the
        ''' logger belongs to this type. IsShowInstruction is switched on for this view.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            _log = log4net.LogManager.GetLogger(GetType(AssemblyContentView))
            Me.IsShowInstruction = True

        End Sub

#Region "Variables"

        ''' <summary>
        ''' Backing store for the overridden _log property. The base type declares _log as
        ''' overridable, so the logger instance lives here.
        ''' </summary>
        Private _logValue As log4net.ILog
        ''' <summary>
        ''' These fields carry the state of one PDF notification run. SaveNotificationAsPDF fills
        ''' them, and GetContentData, GenerateReport and GenerateReportForIndividualDocuments read
        ''' them back, so they always hold what the latest run set.
        ''' </summary>
        Private _isWorkerAssembly As Boolean = False
        ''' <summary>
        ''' Participants built from the ids given to SaveNotificationAsPDF. GenerateReport saves one
        ''' notification per entry, so an empty list produces no files.
        ''' </summary>
        Private _participants As New List(Of ModelMeetingParticipantForMeetingNotification)
        Private _isGenerated As Boolean = False
        Private _notificationModel As New ModelForGenerateNotification
        ''' <summary>
        ''' Options for the PDF run. One instance is kept for the view's lifetime and is updated
        ''' field by field in SaveNotificationAsPDF rather than replaced.
        ''' </summary>
        Private _pdfModel As New ModelForGenerateNotificationInPDF
        ''' <summary>
        ''' Copy of добавитьПодписьАУ that is passed to GetContentData as a separate argument.
        ''' </summary>
        Private _addManagerSignature As Boolean = False

#End Region

#Region "Public override part"

        Protected Overrides Property _log As log4net.ILog
            Get
                Return _logValue
            End Get
            Set(value As log4net.ILog)
                _logValue = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the shared AssemblyControllerInstance, so the typed
        ''' AssemblyController property and every forwarding method act on that one controller. The
        ''' setter hands its value to the base type.
        ''' </summary>
        Public Overrides Property Controller As IController
            Get
                Return ManagerProcedureForms.AssemblyController.AssemblyControllerInstance
            End Get

            Set(value As IController)
                MyBase.Controller = value
            End Set
        End Property



        ''' <summary>
        ''' Typed view of Controller, used by nearly all members below. DirectCast throws
        ''' InvalidCastException if Controller yields any other controller type.
        ''' </summary>
        Private ReadOnly Property AssemblyController As ManagerProcedureForms.AssemblyController
            Get
                Return DirectCast(Me.Controller, ManagerProcedureForms.AssemblyController)
            End Get
        End Property

        ''' <summary>
        ''' Builds a new AssemblyAdapterProvider around this view on every read, so repeated reads
        ''' of this property never share an instance.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState As GridViewState
            Get
                Return New AssemblyAdapterProvider(Me)
            End Get
        End Property

        ''' <summary>
        ''' Returns the base State cast to AssemblyAdapterProvider. DirectCast throws if State holds
        ''' any other GridViewState type.
        ''' </summary>
        Public Overrides ReadOnly Property ContentViewState As GridViewState
            Get
                Return DirectCast(Me.State, AssemblyAdapterProvider)
            End Get
        End Property

        ''' <summary>
        ''' A page is loaded only when the debtor, manager-procedure and procedure ids are all set.
        ''' If any of them is Guid.Empty, the browser is blanked and hidden instead.
        ''' </summary>
        Public Overrides Sub LoadView(forceReload As Boolean)
            If ((Me.AMAState.DebtorID <> Guid.Empty) AndAlso (Me.AMAState.ManProcId <> Guid.Empty) AndAlso (Me.AMAState.ProcedureID <> Guid.Empty)) Then
                Me._browser.Visible = True
                Me._browser.ScriptErrorsSuppressed = False

                ' This is the default page. A section name that matches no Case keeps this path
                ' and leaves AssemblyType as it was before.
                Dim pagePath = PathHelper.AssemblyIndex

                Select Case Me.AMAState.CurrentSection
                    Case "AssemblyCreditorSection"
                        pagePath = PathHelper.AssemblyIndex
                        ' The creditor section picks BuilderCreditors for a builder debtor and
                        ' Creditors otherwise. Both IIf branches are constants, so evaluating
                        ' both has no side effects.
                        AssemblyController.AssemblyType = CType(IIf(Me.AMAState.IsBuilderDeptor, AssemblyType.BuilderCreditors, AssemblyType.Creditors), AssemblyType)
                    Case "AssemblyCommitteeCreditorSection"
                        pagePath = PathHelper.CommAssemblyIndex
                        AssemblyController.AssemblyType = AssemblyType.Committee
                    Case "AssemblyWorkerSection"
                        pagePath = PathHelper.AssmblyWorkerIndex
                        AssemblyController.AssemblyType = AssemblyType.Workers
                    Case "AssemblyDevelopers"
                        pagePath = PathHelper.AssemblyDevelopersIndex
                        AssemblyController.AssemblyType = AssemblyType.Builders

                End Select

                ' AssemblyType is assigned before Navigate, so any controller call made for the
                ' new page sees the chosen meeting kind. The context menu and toolbar are attached
                ' after navigation has started.
                Me._browser.Navigate(pagePath)

                MyBase.AttachContextMenuHandler()
                InitToolbar()


            Else
                ' Clearing DocumentText and hiding the browser leaves no stale assembly page
                ' visible while the selection is incomplete.
                Me._browser.DocumentText = String.Empty
                Me._browser.Visible = False
            End If

        End Sub

        ''' <summary>
        ''' Receives warnings raised by script and writes them to the shared optimization log,
        ''' adding the prefix "JS: ".
        ''' </summary>
        Public Sub OptWarn(value As String) Implements IOptimizationLog.OptWarn
            Log.WarnFormat("JS: {0}", value)
        End Sub

        Public Overrides Function GetViewName() As String
            Return "SAssembly"
        End Function

#End Region

#Region "IAssembly"
        ''' <summary>
        ''' Reads the assembly date before saving the JSON, then compares it with the date held in
        ''' the cache after SaveJsonToDB. Only when the two differ are the dependent dates pushed
        ''' through UpdateAssemblyDates. For example, a meeting moved to another day changes
        ''' AssemblyDate and both demand rows are re-dated, while an edit that keeps the date skips
        ''' that step.
        ''' </summary>
        Public Overrides Sub SaveToAMA(val As String)
            Dim assemblyDate = AssemblyController.CurrentState.AssemblySourceCache.AssemblyDate
            AssemblyController.SaveJsonToDB(val)

            If assemblyDate <> AssemblyController.CurrentState.AssemblySourceCache.AssemblyDate Then
                UpdateAssemblyDates(AssemblyController.CurrentState.AssemblySourceCache.AssemblyDate)
            End If
        End Sub

        Public Overrides Function GetViewContent() As String
            Log.WarnFormat("BaseBrowserContentView - начали IAssembly.GetViewContent")
            Return AssemblyController.GetJsonAssemblyCurrent()
        End Function

        ''' <summary>
        ''' From here on, the IAssembly members mostly log a trace warning and pass their argument
        ''' unchanged to the controller method of similar name, returning its string or Boolean as
        ''' is.
        ''' </summary>
        Public Function CreateNewAssembly(val As String) As String Implements IAssembly.CreateNewAssembly
            Log.WarnFormat("AssemblyContentView - начали IAssembly.CreateNewAssembly")
            Return AssemblyController.CreateNewAssembly(val)
        End Function

        Public Sub DeleteAssembly() Implements IAssembly.DeleteAssembly
            Log.Warn("AssemblyContentView - IAssembly.DeleteAssembly")
            AssemblyController.DeleteAssembly()
        End Sub

        Public Function GetAssembliesByManProc() As String Implements IAssemblyBase.GetAssembliesByManProc
            Log.WarnFormat("AssemblyContentView - Начали IAssembly.GetAssembliesByManProc")
            Return AssemblyController.GetAssembliesForManProc()
        End Function

        ''' <summary>
        ''' The Boolean comes straight from IsBeforeLastDoneAssembly for the given calendar group
        ''' title.
        ''' </summary>
        Public Function IsDoneMeeting(CalendGroupTitle As String) As Boolean Implements IAssembly.IsDoneMeeting
            Log.WarnFormat("AssemblyContentView - Начали IAssembly.IsDoneMeeting")
            Return AssemblyController.IsBeforeLastDoneAssembly(CalendGroupTitle)
        End Function

        Public Sub UpdateIsFirstAssembly() Implements IAssembly.UpdateIsFirstAssembly
            Log.WarnFormat("AssemblyContentView - Начали IAssembly.UpdateIsFirstAssembly")
            AssemblyController.ProcessFirstMeeting()
        End Sub

        Public Function GetAssemblyListByManProcByType() As String Implements IAssemblyBase.GetAssemblyListByManProcByType
            Log.WarnFormat("AssemblyContentView - начали IAssembly.GetAssemblyListByManProcByType")
            Return AssemblyController.GetAssemblyListByManProcByType()
        End Function

        Public Function GetCreditorInitiatorFromLookup() As String Implements IAssembly.GetCreditorInitiatorFromLookup
            Log.Warn("AssemblyContentView - начали IAssembly.GetCreditorInitiatorFromLookup")
            Return AssemblyController.SelectCreditors()
        End Function

        Public Function GetAssemblyJsonByIdAndSetAssemblyCacheInAMA(id As String) As String Implements IAssembly.GetAssemblyJsonByIdAndSetAssemblyCacheInAMA
            Log.Warn("AssemblyContentView - начали IAssembly.GetAssemblyJsonByIdAndSetAssemblyCacheInAMA")
            Return AssemblyController.GetAssemblyJsonAndSetCache(id)
        End Function

        Public Function EditContact(val As String) As String Implements IAssembly.EditContact
            Log.Warn("AssemblyContentView - начали IAssembly.EditContact")
            Return AssemblyController.EditNotificationMember(val)
        End Function

        Public Function ContactAllLookup() As String Implements IAssembly.ContactAllLookup
            Log.Warn("AssemblyContentView - начали IAssembly.ContactAllLookup")
            Return AssemblyController.SelectNotificationContacts()
        End Function

        Public Function ContactOneLookup() As String Implements IAssembly.ContactOneLookup
            Log.Warn("AssemblyContentView - начали IAssembly.ContactOneLookup")
            Return AssemblyController.SelectNotificationContact()
        End Function

        Public Function GetSRO() As String Implements IAssembly.GetSRO
            Log.Warn("AssemblyContentView - начали IAssembly.GetSRO")
            Return AssemblyController.GetSro()
        End Function

        Public Function GetDebtorHeir() As String Implements IAssembly.GetDebtorHeir
            Return AssemblyController.GetDebtorHeir()
        End Function

        ''' <summary>
        ''' Chooses the source by debtor kind. Physical debtors go to GetPhysicFioAndAddress, and
        ''' all other debtors go to GetDirectorFioAndAddress.
        ''' </summary>
        Public Function GetPhysicFIOAndAddress() As String Implements IAssembly.GetPhysicFIOAndAddress
            Log.Warn("AssemblyContentView - начали IAssembly.GetPhysicFIOAndAddress")
            If AMAState.IsPhysicalDeptor Then
                Log.Warn("AssemblyContentView - начали IAssembly.GetPhysicFIOAndAddress")
                Return AssemblyController.GetPhysicFioAndAddress()
            Else
                Log.Warn("AssemblyContentView - начали IAssembly.GetFIODirectorAndAddress")
                Return AssemblyController.GetDirectorFioAndAddress()
            End If
        End Function

        Public Function GetRosreestr() As String Implements IAssembly.GetRosreestr
            Log.WarnFormat("AssemblyContentView - начали IAssembly.GetRosreestr")
            Return AssemblyController.GetRosreestr()
        End Function

        Public Sub SaveRosreestr(val As String) Implements IAssembly.SaveRosreestr
            Log.Warn("AssemblyContentView - начали IAssembly.SaveRosreestr")
            AssemblyController.SaveRosreestr(val)
        End Sub

        ''' <summary>
        ''' The manager-procedure id comes from AMAState, not from the caller. Only textToDisplay is
        ''' supplied by the caller.
        ''' </summary>
        Public Function GetCommCreditors(textToDisplay As String) As String Implements IAssembly.GetCommCreditors
            Log.Warn("AssemblyContentView - начали IAssembly.GetCommCreditors")

            Return AssemblyController.GetCommCreditorMembersJson(AMAState.ManProcId, textToDisplay)

        End Function

        Public Function GetCreditorsForMembers(CalendGroupTitle As String) As String Implements IAssembly.GetCreditorsForMembers
            Log.Warn("AssemblyContentView - начали IAssembly.GetCreditorsForMembers")

            Return AssemblyController.GetVoteMembersJson(CalendGroupTitle)

        End Function

        Public Function GetGroupClaimsForMembers(CalendGroupTitle As String) As String Implements IAssembly.GetGroupClaimsForMembers
            Log.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsForMembers")

            Return AssemblyController.GetGroupVoteMembersJson(CalendGroupTitle)

        End Function

        ''' <summary>
        ''' An empty id maps to Guid.Empty. Any other value must be a GUID string, because New Guid
        ''' throws FormatException otherwise, and a null id throws on the Equals call before either
        ''' branch runs.
        ''' </summary>
        Public Function GetGroupClaimsBuildersCreditorsForMembers(CalendGroupTitle As String, id As String) As String Implements IAssembly.GetGroupClaimsBuildersCreditorsForMembers
            Log.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsBuildersCreditorsForMembers")
            Dim str As String
            If (id.Equals(String.Empty)) Then
                Log.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsBuildersCreditorsForMembers")
                str = AssemblyController.GetGroupClaimsBuildersCreditorsForMembers(CalendGroupTitle, Guid.Empty)

            Else
                Log.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsBuildersCreditorsForMembers")
                str = AssemblyController.GetGroupClaimsBuildersCreditorsForMembers(CalendGroupTitle, New Guid(id))
            End If
            Return str

        End Function

        Public Overridable Function GetCreditorsForNotification(CalendGroupTitle As String) As String Implements IAssembly.GetCreditorsForNotification
            Log.Warn("AssemblyContentView - начали IAssembly.GetCreditorsForNotification")

            Return AssemblyController.GetNotificationMembersJson(CalendGroupTitle)

        End Function

        Public Overridable Function GetWorkersForNotification(CalendGroupTitle As String) As String Implements IAssembly.GetWorkersForNotification
            Log.Warn("AssemblyContentView - начали IAssembly.GetWorkersForNotification")

            Return AssemblyController.GetWorkersForNotification(CalendGroupTitle)

        End Function

        Public Function GetWorkersForMembers(CalendGroupTitle As String) As String Implements IAssembly.GetWorkersForMembers
            Log.Warn("AssemblyContentView - начали IAssembly.GetWorkersForMembers")
            Return AssemblyController.GetWorkersForMembers(CalendGroupTitle)
        End Function

        Public Function GetRepresentatives() As String Implements IAssembly.GetRepresentatives
            Log.Warn("AssemblyContentView - начали IAssembly.GetRepresentatives")

            Return AssemblyController.GetRepresentatives()

        End Function

        ''' <summary>
        ''' Unlike the other forwarders, this method catches failures. Any exception is logged and
        ''' the method returns "[]", so an error reaches the caller as an empty JSON array rather
        ''' than as an exception.
        ''' </summary>
        Public Function GetRepresentativeListByMember(id As String) As String Implements IAssembly.GetRepresentativeListByMember
            Dim strResult As String = "[]"
            Try
                strResult = AssemblyController.GetRepresentatives(id)
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении списка представителей: {0}", ex)
            End Try
            Return strResult
        End Function

        '1813
        Public Sub SetDocumentsGenerationType(typeIsTemplate As Boolean) Implements IExternalDocuments.SetDocumentsGenerationType
            ' typeIsTemplate is handed to the controller, and GetDocumentsGenerationType returns
            ' the controller's current value.
            Log.Warn("AssemblyContentView - начали IAssembly.SetDocumentsGenerationType")
            AssemblyController.SetDocumentsGenerationType(typeIsTemplate)
        End Sub

        '1813
        Public Function GetDocumentsGenerationType() As Boolean Implements IExternalDocuments.GetDocumentsGenerationType
            Log.Warn("AssemblyContentView - начали IAssembly.GetDocumentsGenerationType")
            Return AssemblyController.GetDocumentsGenerationType()
        End Function


        ''' <summary>
        ''' Single-notice variant: it calls GenerateAssemblyDocuments with printPack set to False,
        ''' whereas GenerateNotifyPackage passes the caller's flag through.
        ''' </summary>
        Public Sub GenerateNotify(val As String) Implements IExternalDocuments.GenerateNotify
            Log.Warn("AssemblyContentView - начали IAssembly.GenerateNotify")

            AssemblyController.GenerateAssemblyDocuments(val, False)

        End Sub

        Public Sub GenerateNotifyPackage(val As String, printPack As Boolean) Implements IExternalDocuments.GenerateNotifyPackage
            Log.Warn("AssemblyContentView - начали IAssembly.GenerateNotifyPackage")
            AssemblyController.GenerateAssemblyDocuments(val, printPack)
        End Sub

        ''' <summary>
        ''' Picks the meeting kind for the message. Committee wording is the default, worker wording
        ''' applies if IsCWorkerAssembly is set, and developers wording applies if IsDevelopers is
        ''' set. Because the developers check runs last, it wins when both flags are True.
        ''' </summary>
        Public Sub CommandNotImplemented(IsCWorkerAssembly As Boolean, IsDevelopers As Boolean) Implements IExternalDocuments.CommandNotImplemented
            Log.Warn("AssemblyContentView - начали IExternalDocuments.CommandNotImplemented")
            Dim TypeAssembly = "комитета кредиторов"
            If IsCWorkerAssembly Then
                TypeAssembly = "собрания работников"
            End If
            If IsDevelopers Then
                TypeAssembly = "собрания дольщиков"
            End If
            'Просваиваем временное значение сообщения, далее в алерт не передаём владельца, т.к. на момент вызова IExternalDocuments.CommandNotImplemented форма уведомления уже закрыта.
            Alert.Info(Nothing, String.Format("Для {0} формирование Уведомления о собрании в формате PDF находится в процессе разработки", TypeAssembly))
        End Sub

        Public Sub PrintEnvelope(EnvelopeList As String) Implements IExternalDocuments.PrintEnvelope
            Log.Warn("AssemblyContentView - начали IAssembly.PrintEnvelope")
            AssemblyController.PrintEnvelopes(EnvelopeList)
        End Sub

        Public Function GetFoldersForNotificationDocs() As String Implements IExternalDocuments.GetFoldersForNotificationDocs
            Log.Warn("AssemblyContentView - начали IExternalDocuments.GetFoldersForNotificationDocs")
            Return AssemblyController.EnsureAttachedFilesPath()
        End Function

        ''' <summary>
        ''' Starts one PDF notification run. The JSON options are deserialized and copied into the
        ''' shared _pdfModel, participants are built from idParticipants, and the hidden
        ''' notification browser is loaded through a BackgroundWorker. The method returns only after
        ''' the worker finishes, and it keeps pumping Windows messages while it waits.
        ''' </summary>
        Public Sub SaveNotificationAsPDF(idParticipants As String,
                                         IsWorkerAssembly As Boolean,
                                         modelForGenerateNotification As String) Implements IExternalDocuments.SaveNotificationAsPDF
            Log.Warn("AssemblyContentView - начали IExternalDocuments.SaveNotificationAsPDF")

            Dim modelPDFNotification As ModelForGenerateNotificationInPDF = JsonConvert.DeserializeObject(Of ModelForGenerateNotificationInPDF)(modelForGenerateNotification)
            ' A fresh worker is created on every call, so the IsBusy check below always finds it
            ' idle and the run always starts.
            Dim worker As BackgroundWorker = New BackgroundWorker()
            worker.WorkerSupportsCancellation = True
            AddHandler worker.DoWork, AddressOf Worker_DoWork
            AddHandler worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted

            _pdfModel.путьДоФХ = modelPDFNotification.путьДоФХ
            _pdfModel.открытьПапкуПослеСохранения = modelPDFNotification.открытьПапкуПослеСохранения
            _pdfModel.добавитьПодписьАУ = modelPDFNotification.добавитьПодписьАУ
            _pdfModel.добавитьВДелопроизводство = modelPDFNotification.добавитьВДелопроизводство
            ' генерироватьПакетно comes from the IsWorkerAssembly argument, not from the JSON
            ' options. The other copied fields come from the JSON.
            _pdfModel.генерироватьПакетно = IsWorkerAssembly
            _pdfModel.сохранитьКакАрхив = modelPDFNotification.сохранитьКакАрхив
            _pdfModel.сертификат = modelPDFNotification.сертификат

            ' These fields are filled before the worker runs. Any callback from the notification
            ' page through GetContentData or the GenerateReport methods therefore sees this run's
            ' values.
            _participants = AssemblyController.BuildMeetingParticipants(idParticipants)
            _isWorkerAssembly = IsWorkerAssembly
            _isGenerated = False
            _addManagerSignature = _pdfModel.добавитьПодписьАУ

            ' In archive mode, a report statistic is sent before generation begins.
            If _pdfModel.сохранитьКакАрхив Then
                AssemblyController.SendReportStatistic()
            End If
            If Not worker.IsBusy Then
                ' Opens the progress indicator that GenerateReport later closes with
                ' Progress.CloseP.
                Progress.Start(Me, "Уведомление о собрании кредиторов в PDF", "Подготовка документа", True, False)
                worker.RunWorkerAsync()
            End If
            ' Blocks the caller until the worker completes, while Application.DoEvents keeps the
            ' message loop running. Worker_DoWork needs that loop, because its Invoke marshals
            ' onto this same UI thread and would otherwise wait forever.
            While (worker.IsBusy)
                Application.DoEvents()
            End While

        End Sub

        ''' <summary>
        ''' Shows the certificate selection form modally. OK sends a statistic and returns the
        ''' chosen certificate's serial number. Ignore sends another statistic and returns the fixed
        ''' text "Без сертификата". Any other result, or OK with no certificate selected, returns
        ''' Nothing through the null-conditional operator.
        ''' </summary>
        Public Function ShowDigitalSignatureDialog(Guid As String) As String Implements IExternalDocuments.ShowDigitalSignatureDialog
            ' Подготавливаем фоновый браузер для выполнения следующей команды
            MIRENOR.API.WebBrowserSettings.UserCacheFolder = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA\WebView2_Cache\")

            ' Создаём форму для работы с цифровыми подписями
            Dim formPath As String = System.IO.Path.Combine(PathHelper.FormsPath, "digitalSignature\index.html")
            Dim selectedCertificate As ICertificate = Nothing

            ' The form is disposed when the Using block ends, so only the certificate reference
            ' captured inside the block is read afterwards.
            Using signatureForm As DigitalServiceForm = New DigitalServiceForm(formPath, Guid, "")

                Dim dlgResult As DialogResult = signatureForm.ShowDialog()

                If dlgResult = DialogResult.OK Then
                    AssemblyController.SendSecondStatistic()
                    selectedCertificate = signatureForm.SelectedCertificate
                ElseIf dlgResult = DialogResult.Ignore Then
                    AssemblyController.SendThirdStatistic()
                    Return "Без сертификата"
                End If

            End Using

            Return selectedCertificate?.SerialNumber
        End Function

        Public Sub ShowAlert(message As String) Implements IAssembly.ShowAlert
            ' The alert is shown with no owner window.
            Alert.Info(Nothing, message)
        End Sub

        Public Sub CheckRosreestrInProcedure() Implements IAssembly.CheckRosreestrInProcedure
            AssemblyController.CheckRosreestrNotFilled()
        End Sub

#End Region

#Region "AssemblyContentView Interface IExternalElrolorSub implementation"

        ''' <summary>
        ''' Publishes the meeting through EditEfrsbMessage. If that returns Nothing, the method
        ''' returns Nothing and saves nothing. Otherwise the meeting JSON in val is deserialized,
        ''' stamped with the returned message number and date, re-serialized, saved, and returned.
        ''' </summary>
        Public Function ElrolorSendAboutAssembly(val As String) As String Implements IExternalElrolorSub.ElrolorSendAboutAssembly
            Log.Warn("AssemblyContentView - начали IAssembly.ElrolorSendAboutAssembly")
            Dim serializeObject As String = Nothing
            Dim sendAboutAssembliesResult As DataAboutMessageEfrsbModel = AssemblyController.EditEfrsbMessage()
            If sendAboutAssembliesResult IsNot Nothing Then
                Dim meetingController = JsonConvert _
                                .DeserializeObject(Of Meeting)(val)
                meetingController.NumberMessageEFRSB = sendAboutAssembliesResult.MessageNumber
                meetingController.PublicationDateEFRSB = sendAboutAssembliesResult.MessageDate

                serializeObject = JsonConvert _
                     .SerializeObject(meetingController)

                ' Saving through SaveToAMA rather than through the controller directly means that
                ' a changed assembly date in this JSON also re-dates the demand rows.
                SaveToAMA(serializeObject)
            End If
            Return serializeObject
        End Function

        Public Function GetLinkEfrsbMessageText() As String Implements IExternalElrolorSub.GetLinkEfrsbMessageText
            Return AssemblyController.GetEfrsbDataLinkText()
        End Function

        ''' <summary>
        ''' Same flow as ElrolorSendAboutAssembly, but it calls EditResultEfrsbMessage and fills
        ''' only the Results number and date. The announcement fields keep whatever val contained.
        ''' </summary>
        Public Function ElrolorSendAboutResults(val As String) As String Implements IExternalElrolorSub.ElrolorSendAboutResults
            Log.Warn("AssemblyContentView - начали IAssembly.ElrolorSendAboutResults")
            Dim serializeObject As String = Nothing
            Dim sendResults As DataAboutMessageEfrsbModel = AssemblyController.EditResultEfrsbMessage()
            If sendResults IsNot Nothing Then
                Dim meetingController = JsonConvert _
                                .DeserializeObject(Of Meeting)(val)
                meetingController.ResultsNumberMessageEFRSB = sendResults.MessageNumber
                meetingController.ResultsPublicationDateEFRSB = sendResults.MessageDate

                serializeObject = JsonConvert _
                     .SerializeObject(meetingController)

                SaveToAMA(serializeObject)
            End If
            Return serializeObject
        End Function

        Public Function GetLinkEfrsbMessageResultText() As String Implements IExternalElrolorSub.GetLinkEfrsbMessageResultText
            Return AssemblyController.GetEfrsbLinkText()
        End Function

        ''' <summary>
        ''' Re-dates the two demand rows, announcement first and then results, each on its own. A
        ''' missing row (Nothing) is skipped, and only rows that exist are saved. Each row's stored
        ''' message type is cast to the message type enum and passed along with the new date.
        ''' </summary>
        Public Sub UpdateAssemblyDates(newDate As DateTime)
            Dim efrsbDmove = AssemblyController.GetEfrsbDemandRow()
            If efrsbDmove IsNot Nothing Then
                EfrsbDemandController.SetDatesByAssembly(efrsbDmove, newDate,
                                                         CType(efrsbDmove.message_type, ElrolorMessageType))
                AssemblyController.SaveEfrsbDemands()
            End If
            efrsbDmove = AssemblyController.GetResultEfrsbDemandRow()
            If efrsbDmove IsNot Nothing Then
                EfrsbDemandController.SetDatesByAssembly(efrsbDmove, newDate,
                                                         CType(efrsbDmove.message_type, ElrolorMessageType))
                AssemblyController.SaveResultEfrsbDemands()
            End If

        End Sub

#End Region

#Region "AssemblyContentView Interface IExternalProcedureInfo implementation"

        Public Sub OpenRequestContractKommersant() Implements IExternalElrolorSub.OpenRequestContractKommersant
            Log.Warn("AssemblyContentView - начали IAssembly.OpenRequestContractKommersant")
            AssemblyController.OpenEfrsbDocument()
        End Sub

#End Region

#Region "AssemblyContentView Interface IExternalManagerInfo implementation"

        Public Sub AddRepresentative(val As String) Implements IAssembly.AddRepresentative
            Log.Warn("AssemblyContentView - начали IAssembly.AddRepresentative")
            AssemblyController.AddRepresentative(val)
        End Sub

        Public Sub EditRepresentative(val As String) Implements IAssembly.EditRepresentative
            Log.Warn("AssemblyContentView - начали IAssembly.EditRepresentative")
            AssemblyController.EditRepresentative(val)
        End Sub

        Public Function GetRepresentativeById(id As String) As String Implements IAssembly.GetRepresentativeById
            Log.Warn("AssemblyContentView - начали IAssembly.GetRepresentativeById")
            Return AssemblyController.GetRepresentativeById(id)

        End Function

#End Region

#Region "AssemblyContentView Interface IExternalBuilders implementation"

        Public Function GetListBuildersObjects() As String Implements IAssembly.GetListBuildersObjects
            Log.Warn("AssemblyContentView - начали IAssembly.GetListBuildersObjects")
            Return AssemblyController.GetBuildersObjects()
        End Function

        Public Function GetTemplatesByGroup() As String Implements IAssembly.GetTemplatesByGroup
            Log.Warn("AssemblyContentView - начали IAssembly.GetTemplatesByGroup")
            Return AssemblyController.GetTemplatesByGroup()
        End Function
#End Region

#Region "Implements IPdfForm"

        Public Function OpenFolderDialog(CalendGroupTitle As String) As String Implements IPdfForm.OpenFolderDialog
            Log.Warn("AssemblyContentView - начали IPdfForm.OpenFolderDialog")
            Return AssemblyController.SelectFolder(CalendGroupTitle)
        End Function

        Public Function ValidatePath(CalendGroupTitle As String) As Boolean Implements IPdfForm.ValidatePath
            Log.Warn("AssemblyContentView - начали IPdfForm.ValidatePath")
            Return AssemblyController.PathExistsOrEmpty(CalendGroupTitle)
        End Function

        Public Sub OpenFolder(CalendGroupTitle As String) Implements IPdfForm.OpenFolder
            Log.Warn("AssemblyContentView - начали IPdfForm.OpenFolder")
            AssemblyController.OpenPath(CalendGroupTitle)
        End Sub

        Public Function AskAndCreateDirectory(CalendGroupTitle As String) As String Implements IPdfForm.AskAndCreateDirectory
            Log.Warn("AssemblyContentView - начали IPdfForm.AskAndCreateDirectory")
            Return CStr(AssemblyController.CreateMissingFolder(CalendGroupTitle))
        End Function
#End Region

#Region "Строительство"

        ''' <summary>
        ''' An empty id returns the string "0" at once, without calling the controller. Otherwise id
        ''' must parse as a GUID, or New Guid throws FormatException.
        ''' </summary>
        Public Function GetCountBuildersCreditors(id As String, CalendGroupTitle As String) As String Implements IAssembly.GetCountBuildersCreditors
            Log.Warn("AssemblyContentView - начали IAssembly.GetCountBuildersCreditors")
            Dim strResult As String

            If id.Equals(String.Empty) Then
                strResult = "0"
            Else
                strResult = AssemblyController.GetBuilderCreditorsCount(New Guid(id), CalendGroupTitle)
            End If

            Return strResult
        End Function

        ''' <summary>
        ''' Here an empty id becomes Guid.Empty and the controller is still called.
        ''' GetCountBuildersCreditors instead returns "0" without a controller call.
        ''' </summary>
        Public Function GetBuildersCreditorsMembers(id As String, CalendGroupTitle As String) As String Implements IAssembly.GetBuildersCreditorsMembers
            Log.Warn("AssemblyContentView - начали IAssembly.GetBuildersCreditorsMembers")
            Dim strResult As String

            If id.Equals(String.Empty) Then
                strResult = AssemblyController.GetBuilderCreditorsForMembers(Guid.Empty, CalendGroupTitle)
            Else
                strResult = AssemblyController.GetBuilderCreditorsForMembers(New Guid(id), CalendGroupTitle)
            End If

            Return strResult
        End Function

        ''' <summary>
        ''' Same id handling as GetBuildersCreditorsMembers: an empty id maps to Guid.Empty, and
        ''' anything else goes through New Guid.
        ''' </summary>
        Public Function GetBuilderCreditorsForNotification(id As String, CalendGroupTitle As String) As String Implements IAssembly.GetBuilderCreditorsForNotification
            Log.Warn("AssemblyContentView - начали IAssembly.GetBuilderCreditorsForNotification")
            Dim strResult As String

            If id.Equals(String.Empty) Then
                strResult = AssemblyController.GetBuilderCreditorsForNotification(Guid.Empty, CalendGroupTitle)
            Else
                strResult = AssemblyController.GetBuilderCreditorsForNotification(New Guid(id), CalendGroupTitle)
            End If

            Return strResult
        End Function


#End Region

        Public Sub GenerateTemplateById(val As String, id As String) Implements IExternalDocuments.GenerateTemplateById
            Log.Warn("AssemblyContentView - начали IAssembly.GenerateTemplateById")
            AssemblyController.OpenAssemblyDocument(val, id)
        End Sub

        Public Function GetProcedureId() As String Implements IExternalProcedureInfo.GetProcedureId
            Log.Warn("AssemblyContentView - начали IAssembly.GetProcedureId")
            Return AssemblyController.GetProcedureId()
        End Function

        Public Function GetDebtorAddress() As String Implements IExternalDebtorInfo.GetDebtorAddress
            Log.Warn("AssemblyContentView - начали IAssembly.GetDebtorAddress")
            Return AssemblyController.GetDebtorAddress()
        End Function

        Public Function GetJudgeInfo() As String Implements IExternalProcedureInfo.GetJudgeInfo
            Log.Warn("AssemblyContentView - начали IAssembly.GetJudgeInfo")
            Return AssemblyController.GetJudgeInfo()
        End Function

        Public Function GetManagerWorkAddress() As String Implements IExternalManagerInfo.GetManagerWorkAddress
            Log.Warn("AssemblyContentView - начали IAssembly.GetManagerWorkAddress")
            Return AssemblyController.GetManagerWorkAddress()
        End Function

        Public Function GetDebtorName() As String Implements IExternalDebtorInfo.GetDebtorName
            Log.Warn("AssemblyContentView - начали IAssembly.GetDebtorName")
            Return AssemblyController.GetDebtorName()
        End Function


        Public Function GetActionId(id As String) As String Implements IAssembly.GetActionId
            Log.Warn("AssemblyContentView - начали IAssembly.GetActionId")
            Return AssemblyController.GetActionId(id)
        End Function

        Public Function GetCustomAddress(CalendGroupTitle As String, textToDisplay As Boolean) As String Implements IAssembly.GetCustomAddress
            Log.Warn("AssemblyContentView - начали IAssembly.GetCustomAddress")
            Return AssemblyController.GetDefaultAddresses(CalendGroupTitle, textToDisplay)
        End Function

        Public Sub GenerateBulletinPackage(val As String, textToDisplay As Boolean) Implements IExternalDocuments.GenerateBulletinPackage
            Log.Warn("AssemblyContentView - начали IAssembly.GenerateBulletinPackage")
            AssemblyController.PrintBulletins(val, textToDisplay)
        End Sub

        Public Function GetProceduresAgenda() As String Implements IAssembly.GetProceduresAgenda
            Log.WarnFormat("AssemblyContentView  - начали выполнение IAssembly.GetProceduresAgenda")
            Return AssemblyController.GetProceduresAgenda()
        End Function

        Public Function GetProcedureAgendaFull() As String Implements IAssembly.GetProcedureAgendaFull
            Log.WarnFormat("AssemblyContentView - начали выполнение IAssembly.GetProcedureAgendaFull")
            Return AssemblyController.GetProcedureAgendaFull()
        End Function

        Public Sub GenerateVoteList() Implements IExternalDocuments.GenerateVoteList
            Log.Warn("AssemblyContentView - начали IAssembly.GenerateVoteList")
            AssemblyController.ShowWebDocuments()
        End Sub

        Public Function GetDefaultReceptionTimeJson() As String Implements IAssembly.GetDefaultReceptionTimeJson
            Log.Warn("AssemblyContentView - начали IAssembly.GetDefaultReceptionTimeJson")
            Return AssemblyController.GetDefaultReceptionTimeJson()
        End Function

        Public Sub SetDefaultReceptionTime(val As String, id As String) Implements IAssembly.SetDefaultReceptionTime
            Log.Warn("AssemblyContentView - начали IAssembly.SetDefaultReceptionTime")
            AssemblyController.SetDefaultReceptionTime(val, id)
        End Sub

        ''' <summary>
        ''' Declines val to the accusative case locally, with no controller call; Padezh.Accusative
        ''' selects the case.
        ''' </summary>
        Public Function GetFIOCommCreditorVP(val As String) As String Implements IAssembly.GetFIOCommCreditorVP
            Log.Warn("AssemblyContentView - начали IAssembly.GetFIOCommCreditorVP")
            Return GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(val, Padezh.Accusative)
        End Function

        Public Function GetCountWorker() As String Implements IAssembly.GetCountWorker
            Log.Warn("AssemblyContentView - начали IAssembly.GetCountWorker")
            Return AssemblyController.GetCountWorker()
        End Function

        Public Sub OpenWorkerProps() Implements IAssembly.OpenWorkerProps
            Log.Warn("AssemblyContentView - начали IAssembly.OpenWorkerProps ")
            AssemblyController.ShowProcedureDialog()
        End Sub

        Public Function GetHolidaysByDate(val As Integer, month As Integer) As String Implements IAssembly.GetHolidaysByDate
            Log.Warn("AssemblyContentView - начали IAssembly.GetHolidaysByDate")
            Return AssemblyController.GetHolidaysByDate(val, month)
        End Function

        Public Sub UpdateMemberInfo(val As String) Implements IAssembly.UpdateMemberInfo
            Log.Warn("AssemblyContentView - начали IAssembly.UpdateMemberInfo")
            AssemblyController.UpdateMemberInfo(val)
        End Sub

        Public Function UpdateRepresentative(val As String) As Boolean Implements IAssembly.UpdateRepresentative
            Log.Warn("AssemblyContentView - начали IAssembly.UpdateMemberInfo")
            Return AssemblyController.UpdateCreditorRepresentative(val)
        End Function

        ''' <summary>
        ''' Forwards to CreateRepresentative2 and returns its string. Unlike most forwarders, it
        ''' logs no trace.
        ''' </summary>
        Public Function CreateNewRepresentative(val As String) As String Implements IAssembly.CreateNewRepresentative
            Return AssemblyController.CreateRepresentative2(val)
        End Function

        ''' <summary>
        ''' The argument is parsed as the representative's GUID despite its parameter name. Input
        ''' that is not a GUID returns False, and the controller is never called.
        ''' </summary>
        Public Function DeleteRepresentative(CalendGroupTitle As String) As Boolean Implements IAssembly.DeleteRepresentative

            Dim Id As Guid

            If Guid.TryParse(CalendGroupTitle, Id) Then
                Return AssemblyController.DeleteRepresentative(Id)
            Else
                Return False
            End If

        End Function

        Public Sub OnSaveAndGoToAgenda(SaveAndGoToMeetingNotification As Boolean) Implements IAssembly.OnSaveAndGoToAgenda
            ' The Boolean is passed unchanged to SendAssemblyStatistics. Nothing else happens
            ' here.
            AssemblyController.SendAssemblyStatistics(SaveAndGoToMeetingNotification)
        End Sub

#Region "Реализация дополнительных методов вынесенных в интерфейс IAssembly для работы с виитриной"

        ''' <summary>
        ''' Builds the auth argument for datamart URLs from the current license id and the default
        ''' contract number. Outside the Enterprise edition, it also attaches the current manager's
        ''' names, registration number and INN. Under Enterprise, the manager argument stays
        ''' Nothing.
        ''' </summary>
        Private Function GetAuthDataForDatamartURL_auth() As String
            Dim LicenseId As String = LicenseManager2.CurrentLicense.license_id
            Dim Code As String = LicenseManager2.DefaultContractNumber

            Dim Manager As gartaro.datamart.Client.Manager_for_auth = Nothing
            If Not WorkspaceState.ProductEdition = "Enterprise" Then
                'для лицензии версии Small и Large передаём информацию об арбитражном управляющем
                'В других случает, когда для организации оплачена лицензия версии Enterprise, но в конкретной программе выложены лицензии Small и Large 
                'автоматически собираем информацию о текущем арбитражном управляющем
                Dim CurMng = BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager(0)
                Manager = New gartaro.datamart.Client.Manager_for_auth() With
                    {.name = CurMng.firstname, .surname = CurMng.lastname, .patronymic = CurMng.middlename,
                    .efrsb_number = CurMng.elrolor_regnum, .inn = CurMng.inn}
            End If

            Return gartaro.datamart.Client.PrepareUrlArgument_auth(LicenseId, Code, Manager, Nothing)
        End Function

        ''' <summary>
        ''' Returns a JSON object with two keys, datamart_url and auth. For example, if DataMartLink
        ''' is "L", datamart_url becomes "L/committee.php" and auth is the string from
        ''' GetAuthDataForDatamartURL_auth.
        ''' </summary>
        Public Function GetAuthForDatamartUrl() As String Implements IAssembly.GetAuthForDatamartUrl
            _log.Debug("...ЭлектроКК - получение данных для авторизации")

            Dim frmDatamartUrl As String = String.Format("{0}/committee.php", Settings.Instance.DataMartLink)
            Dim auth As String = GetAuthDataForDatamartURL_auth()

            Dim pars = New Dictionary(Of String, Object)
            pars.Add("datamart_url", frmDatamartUrl)
            pars.Add("auth", auth)

            Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
            _log.DebugFormat("......ЭлектроКК - параметры: {0}", frmDatamartUrl)

            _log.DebugFormat("...ЭлектроКК - получили данные для авторизации")
            Return serializer.Serialize(pars)
        End Function

        Public Function GetBaseDatamartUrl() As String Implements IAssembly.GetBaseDatamartUrl
            Return Settings.Instance.DataMartLink
        End Function

        Public Function GetProductEdition() As String Implements IAssembly.GetProductEdition
            Return WorkspaceState.ProductEdition
        End Function

        Public Function GetManagerPhone() As String Implements IAssembly.GetManagerPhone
            ' Reads the phone from the first Manager row for CurrentManagerId, using the same
            ' row-0 access as the auth builder.
            Return BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager(0).phone
        End Function

        Public Sub OpenUrl(url As String) Implements IAssembly.OpenUrl
            AssemblyController.OpenInBrowser(url)
        End Sub

        Public Sub OpenDatamartUrl(url As String) Implements IAssembly.OpenDatamartUrl
            ' Joins DataMartLink, url, "&auth=" and the auth string. For auth to be read as a
            ' query parameter, DataMartLink plus url must already contain a "?".
            AssemblyController.OpenInBrowser(Settings.Instance.DataMartLink & url & "&auth=" & GetAuthDataForDatamartURL_auth())
        End Sub

        ''' <summary>
        ''' Tries token authorization against the API link and returns the Boolean result as text,
        ''' "True" or "False".
        ''' </summary>
        Public Function CheckDatamartConnection() As String Implements IAssembly.CheckDatamartConnection
            Dim LicenseId As String = LicenseManager2.CurrentLicense.license_id
            Dim Code As String = LicenseManager2.DefaultContractNumber

            Dim dc = New gartaro.datamart.Client(Settings.Instance.DatamartAPILink)
            Return CStr(New DatamartAuthHelper(DB.g_Connection).TryAuthByToken(dc, WorkspaceState.CurrentManagerId,
                    LicenseId, Code, Common.g_IsEnterprise))
        End Function

        ''' <summary>
        ''' Registers a new committee meeting on the datamart. After successful token authorization,
        ''' the meeting JSON in val is mapped onto MeetingInfo and sent with CreateAssembly, and the
        ''' serialized success response is returned at once. A failed authorization, a WebException
        ''' or any other exception instead leaves resp with ok False, an empty id and a timestamped
        ''' message, which is serialized at the end.
        ''' </summary>
        Public Function CreateNewAssemblyOnDatamart(val As String) As String Implements IAssembly.CreateNewAssemblyOnDatamart
            _log.DebugFormat("...ЭлектроКК - Назначение нового заседания комитета кредиторов и регистрация его на витрине")

            Dim resp = New gartaro.datamart.Client.CreateAssemblyResponse()

            Try
                Dim LicenseId As String = LicenseManager2.CurrentLicense.license_id
                Dim Code As String = LicenseManager2.DefaultContractNumber
                Dim dc = New gartaro.datamart.Client(Settings.Instance.DatamartAPILink)

                If New DatamartAuthHelper(DB.g_Connection).TryAuthByToken(dc, WorkspaceState.CurrentManagerId,
                        LicenseId, Code, Common.g_IsEnterprise) Then

                    DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(AMAState.ProcedureID, Nothing))

                    ' JavaScriptSerializer returns JSON objects as string-keyed dictionaries,
                    ' nested ones included, so the two-level lookups below work by late binding on
                    ' those inner dictionaries.
                    Dim DataCommitee As IDictionary(Of String, Object) = _
                        CType(New JavaScriptSerializer().DeserializeObject(val), IDictionary(Of String, Object))

                    Dim shortDebtorInfo = DeptorBO.GetShortDebtorInfo(AMAState.DebtorID)

                    Dim m = New gartaro.datamart.Client.MeetingInfo()

                    With m
                        ' debtor is cast to Debtor_id_info to set INN, OGRN and SNILS, while name
                        ' is set through the declared type.
                        DirectCast(.debtor, gartaro.datamart.Client.Debtor_id_info).inn = shortDebtorInfo.INN
                        DirectCast(.debtor, gartaro.datamart.Client.Debtor_id_info).ogrn = shortDebtorInfo.OGRN
                        DirectCast(.debtor, gartaro.datamart.Client.Debtor_id_info).snils = shortDebtorInfo.SNILS
                        .debtor.name = shortDebtorInfo.ShortName
                        ' Each date-time value is split on spaces. Part 0 is reformatted as
                        ' dd.MM.yyyy for dates and part 1 as H:mm for times, so "09:05" becomes
                        ' "9:05" and "14:30" stays "14:30". A value with no space has no part 1,
                        ' and the resulting exception falls to the generic catch.
                        .review.data.date = DateTime.Parse(Split(CStr(DataCommitee("началоОзнакомленияСМатериалами")), " ")(0)).ToString("dd.MM.yyyy")
                        .review.data.address = CStr(DataCommitee("адресОзнакомленияСМатериалами")("полныйАдрес"))
                        .review.data.time.start = DateTime.Parse(Split(CStr(DataCommitee("началоОзнакомленияСМатериалами")), " ")(1)).ToString("H:mm")
                        .review.data.time.end = DateTime.Parse(Split(CStr(DataCommitee("окончаниеОзнакомленияСМатериалами")), " ")(1)).ToString("H:mm")
                        .review.result.date = DateTime.Parse(Split(CStr(DataCommitee("ознакомлениеСРезультатами")("началоОзнакомленияСРезультатами")), " ")(0)).ToString("dd.MM.yyyy")
                        .review.result.address = CStr(DataCommitee("ознакомлениеСРезультатами")("адресОзнакомленияСРезультатами")("полныйАдрес"))
                        .review.result.time.start = DateTime.Parse(Split(CStr(DataCommitee("ознакомлениеСРезультатами")("началоОзнакомленияСРезультатами")), " ")(1)).ToString("H:mm")
                        .review.result.time.end = DateTime.Parse(Split(CStr(DataCommitee("ознакомлениеСРезультатами")("окончаниеОзнакомленияСРезультатами")), " ")(1)).ToString("H:mm")
                        .date = DateTime.Parse(Split(CStr(DataCommitee("датаСобрания")), " ")(0)).ToString("dd.MM.yyyy")
                        .time = DateTime.Parse(Split(CStr(DataCommitee("датаСобрания")), " ")(1)).ToString("H:mm")
                        .procedure_type = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(AMAState.ProcedureID, Nothing))
                        .debtor_address = DeptorBO.GetDeptorAddress(AMAState.DebtorID, Nothing, False)
                        .manager_phone = CStr(DataCommitee("телефонАУ"))
                    End With

                    Dim manPrs = BO.ManagerProcedureBO.GetById(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID)
                    ' The case number is filled only when exactly one manager-procedure row
                    ' matches. Zero or several rows leave it empty.
                    If manPrs.ManagerProcedure.Count = 1 Then
                        m.case_number = manPrs.ManagerProcedure(0).verdict_id
                    Else
                        m.case_number = String.Empty
                    End If

                    ' The id returned by CreateAssembly becomes id_Meeting in the success
                    ' response.
                    resp.id_Meeting = dc.CreateAssembly(m)
                    resp.ok = True
                    resp.message = String.Empty

                    Dim res = JsonConvert.SerializeObject(resp)
                    _log.DebugFormat("......ЭлектроКК - идентификатор собрания: {0}", res)
                    _log.DebugFormat("...ЭлектроКК - Назначили заседание комитета кредиторов")

                    ' After success, a statistic is sent through the main controller with the
                    ' debtor's INN, its OGRN, and its SNILS with the formatting cleared.
                    CType(AMABaseController.Instance, MainController).SendDatamartStatistic(shortDebtorInfo.INN, shortDebtorInfo.OGRN, StringUtils.ClearSnilsFormat(shortDebtorInfo.SNILS), DMStatisticSections.CreateDatamartCommitteeAssembly)

                    Return res
                Else
                    ' An authorization failure is recorded in resp rather than thrown, and control
                    ' then falls through to the final serialization.
                    resp.message = String.Format("{0} - Не удалось авторизоваться на Витрине данных", Date.Now.ToString("dd.MM.yyyy HH:mm:ss"))
                    resp.ok = False
                    resp.id_Meeting = String.Empty
                End If

            Catch ex As WebException
                ' Network errors are logged with their HTTP details by LogFileHttpException before
                ' the timestamped message is stored.
                LogFileHttpException(ex, "Ошибка при создании электронного комитета кредиторов на витрине данных")
                resp.message = String.Format("{0} - {1}", Date.Now.ToString("dd.MM.yyyy HH:mm:ss"), ex.Message)
                resp.ok = False
                resp.id_Meeting = String.Empty
            Catch ex As Exception
                _log.Error(ex.Message, ex)
                resp.message = String.Format("{0} - {1}", Date.Now.ToString("dd.MM.yyyy HH:mm:ss"), ex.Message)
                resp.ok = False
                resp.id_Meeting = String.Empty
            End Try

            Return JsonConvert.SerializeObject(resp)

        End Function

        ''' <summary>
        ''' Logs a WebException. When it carries an HttpWebResponse, the response address and the
        ''' status code are logged as number and name (for example 404 NotFound), and the response
        ''' is closed. Otherwise the message is logged with a generic connectivity cause.
        ''' </summary>
        Private Sub LogFileHttpException(ex As WebException, message As String)
            If ex.Response IsNot Nothing AndAlso TypeOf ex.Response Is HttpWebResponse Then
                Dim rsp = CType(ex.Response, HttpWebResponse)
                Dim uri As String = rsp.ResponseUri.ToString()
                Dim code As HttpStatusCode = rsp.StatusCode
                _log.ErrorFormat("{0}, Адрес: {1}, Код ответа: {2} {3}", message, uri, CInt(code), code)
                rsp.Close()
            Else
                Dim msg As StringBuilder = New StringBuilder()
                msg.Append(message)
                msg.Append(", Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.")
                _log.Error(msg.ToString())
            End If
        End Sub

        ''' <summary>
        ''' Deletes a meeting on the datamart. This client uses DataMartLink plus "/api.php" and
        ''' authorizes with TryAuthBySettings, whereas creation uses DatamartAPILink and token
        ''' authorization.
        ''' </summary>
        Public Function DeleteAssemblyOnDatamart(val As String) As String Implements IAssembly.DeleteAssemblyOnDatamart
            Dim resp = New gartaro.datamart.Client.DeleteAssemblyResponse()
            Try
                Dim LicenseId As String = LicenseManager2.CurrentLicense.license_id
                Dim Code As String = LicenseManager2.DefaultContractNumber
                Dim dc = New gartaro.datamart.Client(String.Format("{0}/api.php", Settings.Instance.DataMartLink))

                Dim datamartInteropObject As New DatamartAuthHelper(DB.g_Connection)
                datamartInteropObject.TryAuthBySettings(dc, WorkspaceState.CurrentManagerId, LicenseId, Code, Common.g_IsEnterprise)

                ' val holds a JSON string literal, so it is deserialized to a plain String before
                ' use. For example, the JSON text "abc" with its quotes yields abc.
                Dim meetingAcknowledment As String = JsonConvert.DeserializeObject(Of String)(val)
                dc.DeleteAssembly(meetingAcknowledment)

                ' id_Meeting_can_be_forgotten is set True only here on success. Every failure path
                ' either sets it False or takes the value from the datamart's response.
                resp.ok = True
                resp.id_Meeting_can_be_forgotten = True
                resp.message = String.Empty

            Catch ex As WebException
                LogFileHttpException(ex, "Ошибка при удалении электронного комитета кредиторов на витрине данных")
                resp.ok = False
                resp.message = ex.Message
                resp.id_Meeting_can_be_forgotten = False

            Catch ex As gartaro.datamart.Client.Failed_to_execute
                _log.Error(ex.Message, ex)
                ' A Failed_to_execute error carries the server's own response. That response
                ' replaces resp wholesale, keeping its message and forget flag, and only ok is
                ' forced to False.
                resp = DirectCast(ex.response, gartaro.datamart.Client.DeleteAssemblyResponse)
                resp.ok = False

            Catch ex As Exception
                _log.Error(ex.Message, ex)
                resp.ok = False
                resp.message = ex.Message
                resp.id_Meeting_can_be_forgotten = False

            End Try

            Return JsonConvert.SerializeObject(resp)

        End Function

        ''' <summary>
        ''' Values must be a GUID string. Anything else returns False without asking the controller.
        ''' </summary>
        Public Function GetShowInManagerReportValue(Values As String) As Boolean Implements IAssembly.GetShowInManagerReportValue
            Dim ProcId As Guid = Guid.Empty
            If Guid.TryParse(Values, ProcId) Then
                Return ManagerProcedureForms.AssemblyController.AssemblyControllerInstance.GetShowInManagerReport(ProcId)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Text that is not a valid GUID makes this method a no-op.
        ''' </summary>
        Public Sub SaveShowInManagerReportValue(ByVal Value As Boolean, ByVal Values As String) Implements IAssembly.SaveShowInManagerReportValue

            Dim ProcId As Guid = Guid.Empty
            If Guid.TryParse(Values, ProcId) Then
                ManagerProcedureForms.AssemblyController.AssemblyControllerInstance.SetShowInManagerReport(Value, ProcId)
            End If

        End Sub

        ''' <summary>
        ''' MeetingId is the value parsed as the GUID, while Values is passed through as text. An
        ''' unparsable MeetingId skips the call.
        ''' </summary>
        Public Sub SetTrueShowInManagerReportValueIfAddedQuestion(Values As String, MeetingId As String) Implements IAssembly.SetTrueShowInManagerReportValueIfAddedQuestion
            Dim ProcId As Guid = Guid.Empty
            If Guid.TryParse(MeetingId, ProcId) Then
                ManagerProcedureForms.AssemblyController.AssemblyControllerInstance.ShowReportWarning(Values, ProcId)
            End If
        End Sub

        ''' <summary>
        ''' Outside Enterprise every operation is allowed. Under Enterprise the check uses the
        ''' operation named by val for the current project group.
        ''' </summary>
        Public Function IsOperationAvailable(val As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
            If Not Common.g_IsEnterprise Then
                Return True
            End If

            Dim appCommand = val
            Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                WorkspaceState.CurrentUser, Me.AMAState.ProjectGroup, appCommand)
        End Function

        ''' <summary>
        ''' Проверить, есть ли у пользователя действующая поддержка
        ''' </summary>
        Public Function GetSupportIsActive() As Boolean Implements IAssembly.GetSupportIsActive
            ' Reloads the license data first so that MaxSupportDate is current. Comparing only the
            ' date parts makes support active through the whole of its last day and inactive from
            ' the next day on.
            WorkspaceState.InitializeLicense()

            Return WorkspaceState.MaxSupportDate.Date >= Date.Now.Date

        End Function

#End Region

#Region "IExternalMeetingNotification members"
        Public Function GetIsLite() As Boolean Implements IAssembly.GetIsLite
            ' Refreshes the license before reading g_IsLite, as GetSupportIsActive does.
            WorkspaceState.InitializeLicense()
            Return Common.g_IsLite
        End Function

        ''' <summary>
        ''' Opens url and reports the outcome as JSON. When StartSite returns, the result is a
        ''' ResultHolder holding True. When StartSite throws, the result is a ResultOrError with
        ''' False and the exception message.
        ''' </summary>
        Public Function OpenSite(url As String) As String Implements IAssembly.OpenSite
            Dim serializer As New JavaScriptSerializer()
            Dim errorText As String = String.Empty
            Try
                StartSite(url)
            Catch ex As Exception
                errorText = ex.Message
            End Try
            If String.IsNullOrEmpty(errorText) Then
                Return serializer.Serialize(New App.Interop.ResultHolder(Of Boolean)(True))
            Else
                Return serializer.Serialize(New App.Messaging.ResultOrError(Of Boolean, String)(False, errorText))
            End If
        End Function

        ''' <summary>
        ''' articleId must parse as an integer; otherwise only an error is logged. The JSON result
        ''' from OpenSite is discarded, and any other exception is logged rather than rethrown.
        ''' </summary>
        Public Sub OpenSupportLink(articleId As String) Implements IAssembly.OpenSupportLink
            Try
                Dim id As Integer = 0
                If Integer.TryParse(articleId, id) Then
                    Dim url As String = InstructionUrlHelper.GetUrl(id)
                    OpenSite(url)
                Else
                    _log.ErrorFormat("Неправильно указан идентификатор статьи, пытаются открыть: {0}", articleId)
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при переходе на статью из базы знаний: {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Tries ShellExecute first and returns on success. If that throws, the error is logged and
        ''' Internet Explorer is launched with the url. Only an exception from this fallback reaches
        ''' the catch in OpenSite.
        ''' </summary>
        Private Sub StartSite(url As String)
            Try
                WinAPIWrapper.ShellExecute(url)
                Return
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при открытии сайта dordador.ru. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            End Try
            Process.Start("iexplore.exe", url)
        End Sub

        Public Sub MailToSupport() Implements IAssembly.MailToSupport
            ' Opens the default mail handler with a mailto: address built from the support email
            ' setting.
            Process.Start("mailto:" & Settings.Instance.SupportEmail)
        End Sub

        Public Sub ShowActivateSupport() Implements IAssembly.ShowActivateSupport
            CreditorClaims.LicenseManager.OpenDordadorSite()
        End Sub

        Public Function GetIsLocalDB() As Boolean Implements IAssembly.GetIsLocalDB
            Return Settings.Instance.IsLocalDB
        End Function

        ''' <summary>
        ''' Reads the state stored by SaveNotificationAsPDF. If called before any run, it passes the
        ''' empty participant list and the default flags.
        ''' </summary>
        Public Function GetContentData() As String Implements IExternalMeetingNotification.GetContentData
            Log.WarnFormat("AssemblyContentView - начали  IExternalMeetingNotification.GetContentData")
            Return AssemblyController.GetContentData(_participants, _isWorkerAssembly, _addManagerSignature, _pdfModel.добавитьВДелопроизводство)
        End Function

        ''' <summary>
        ''' Returns a JSON array of three longs: the last used number, the total mail count and this
        ''' year's count. The last number is derived from the next free one, so a next number of 42
        ''' gives [41, total, yearly].
        ''' </summary>
        Public Function GetLastMailOutNumber() As String Implements IExternalMeetingNotification.GetLastMailOutNumber
            Log.WarnFormat("AssemblyContentView - начали IExternalMeetingNotification.GetLastMailOutNumber")
            Dim manProcId As Guid = AMAState.ManProcId
            Dim timeProvider As ITimeProvider = New SimpleTimeProvider()
            Dim lastNumber As Long = MailOutBO.GetNextMailNumberSimply(manProcId) - 1L
            Dim countMail As Long = MailOutBO.GetCountMail(manProcId)
            Dim countMailInYear As Long = MailOutBO.GetCountMailInYear(manProcId, timeProvider)
            Return JsonConvert.SerializeObject(New Long() {lastNumber, countMail, countMailInYear})
        End Function

        ''' <summary>
        ''' Saves one notification file per stored participant into reportFolder under reportName.
        ''' It then closes the progress indicator opened in SaveNotificationAsPDF, opens the folder
        ''' if requested, and sends a statistic.
        ''' </summary>
        Public Sub GenerateReport(reportFolder As String, reportName As String, reportFormat As String) Implements IExternalMeetingNotification.GenerateReport
            Log.WarnFormat("AssemblyContentView - начали  IExternalMeetingNotification.GenerateReport")
            Progress.ShowMessage("Сохраняем документы одним файлом")
            For Each participant As ModelMeetingParticipantForMeetingNotification In _participants
                AssemblyController.SaveNotificationFile(reportName, reportFolder, _pdfModel, participant, Nothing, True)
            Next
            Progress.CloseP()
            ' The folder opened is путьДоФХ from the options, not reportFolder.
            If _pdfModel.открытьПапкуПослеСохранения Then
                Process.Start(_pdfModel.путьДоФХ)
            End If
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.GenerateCreditorMeetingsNotificationInPDF, Nothing)
        End Sub

        ''' <summary>
        ''' Individual-documents variant. The whole participant list and _pdfModel go to
        ''' ExportNotificationLetters in one call, and unlike GenerateReport it neither shows nor
        ''' closes a progress message itself.
        ''' </summary>
        Public Sub GenerateReportForIndividualDocuments(reportFolder As String, reportName As String, reportFormat As String) Implements IExternalMeetingNotification.GenerateReportForIndividualDocuments
            Log.WarnFormat("AssemblyContentView - начали  IExternalMeetingNotification.GenerateReportForIndividualDocuments")
            AssemblyController.ExportNotificationLetters(reportFolder, reportName, _pdfModel, _participants)
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.GenerateCreditorMeetingsNotificationInPDF, Nothing)
        End Sub
#End Region

        ''' <summary>
        ''' Re-enables the view that Worker_DoWork disabled. The worker raises this event when
        ''' DoWork finishes, including after an error that was caught there.
        ''' </summary>
        Private Sub Worker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Me.Enabled = True
        End Sub

        ''' <summary>
        ''' Runs on the worker thread but marshals straight to the UI thread with Invoke, because
        ''' the form and the browser control are touched inside. The worker thread only waits until
        ''' navigation has been started. Errors are shown through Progress.ShowError instead of
        ''' propagating to RunWorkerCompleted.
        ''' </summary>
        Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs)
            Invoke(New MethodInvoker(
                Sub()
                    Try
                        Me.Enabled = False
                        ' ObjectForScripting is set before Navigate, so the notification page can
                        ' reach this view's methods from its first script.
                        _notificationBrowser.ObjectForScripting = Me
                        _notificationBrowser.Navigate(PathHelper.CreditorMeetingNotification)
                    Catch ex As Exception
                        Progress.ShowError(Me, ex.Message, ex)
                    End Try
                End Sub))
        End Sub

    End Class

End Namespace
