' Serves as the script-facing host for the manager task list page shown in an embedded browser.
' The page calls these public members to fetch task and procedure JSON, to log, to open or close
' panels and to open external message links. Each call is forwarded to the main form's task
' controller through the shared AMAState. OpenTaskProps can also build a prefilled notice text
' from procedure, manager and debtor records, chosen by the task's secondary type.
' CloseTaskListPanel replaces the browser with a freshly configured one at the same position in
' its parent.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Web.Script.Serialization
Imports log4net
Imports GARTARO.Data.CS.CreditorMeeting
Imports GARTARO.NameDeclension.Core
Imports GARTARO.Robot
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Declension
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces

Namespace ManagerProcedureForms
    <ComVisible(True)> _
    Partial Public Class ManagerTaskListControl
        Implements IManagerTaskListExternal

        Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(ManagerTaskListControl))

        Public Sub New()
            MyBase.New()
            InitializeComponent()

            ' These four browser settings are repeated in CloseTaskListPanel for the replacement
            ' browser, so the two places must be kept in step.
            Me.wbTasksList.ObjectForScripting = Me
            Me.wbTasksList.AllowWebBrowserDrop = False
            Me.wbTasksList.ScriptErrorsSuppressed = False
            Me.wbTasksList.IsWebBrowserContextMenuEnabled = False
        End Sub

        Protected ReadOnly Property AMAState() As CreditorClaims.WorkspaceState
            Get
                ' Casts the shared controller to MainController; any other controller type raises
                ' InvalidCastException here.
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        Public Sub LogError(ByVal message As String) Implements IManagerTaskListExternal.LogError
            ' Passing the message as an argument to a "{0}" format keeps braces in script-supplied
            ' text from being read as placeholders.
            _log.ErrorFormat("{0}", message)
        End Sub

        Public Sub LogDebug(ByVal message As String) Implements IManagerTaskListExternal.LogDebug
            _log.DebugFormat("{0}", message)
        End Sub

        Public Function GetManagerTasks() As String Implements IManagerTaskListExternal.GetManagerTasks
            Return AMAState.MainForm.ManagerTaskController.GetTaskFrontJson()
        End Function

        Public Function GetProceduresList() As String Implements IManagerTaskListExternal.GetProceduresList
            Return AMAState.MainForm.ManagerTaskController.GetProceduresJson()
        End Function

        Public Sub CloseTaskPropsPanel() Implements IManagerTaskListExternal.CloseTaskPropsPanel
            ' Stores -1 as the "no task properties open" index before the panel is closed.
            Settings.Instance.AManagerTaskPropsIndex = -1
            AMAState.MainForm.CloseTaskPropsPanel()
        End Sub

        Public Function OpenTaskProps(ByVal taskJson As String, ByVal procedureId As String, ByVal fillMessage As Boolean) As Boolean Implements IManagerTaskListExternal.OpenTaskProps
            Try
                ' A malformed procedureId throws here, and the outer Catch turns it into a logged
                ' error, an alert and a False result.
                Dim managerProcedureId As Guid = New Guid(procedureId)

                Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
                Dim jsonDict As Object = serializer.DeserializeObject(taskJson)

                ' The task is looked up by the "ЗадачаID" key of the deserialized JSON object; if
                ' the key is missing, the failure goes to the outer Catch.
                Dim tasks As IЗадача = AMAState.MainForm.ManagerTaskController.FindTaskById(jsonDict("ЗадачаID"))
                Dim message As String = String.Empty
                If Boolean.Parse(fillMessage) = True Then
                    ' Each lookup takes row (0), so a missing procedure, manager or debtor record
                    ' throws and the panel is not opened.
                    Dim mpRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(managerProcedureId).ManagerProcedure(0)
                    Dim managerRow As ManagerDS.ManagerRow = ManagerBO.GetById(mpRow.manager_id).Manager(0)
                    Dim deptorRow As DeptorDS.DeptorRow = DeptorBO.GetById(mpRow.deptor_id).Deptor(0)
                    Dim fioInfo As DeclensionFIOInfo = DebtorDeclension.GetNameDeclension(deptorRow, Nothing, Nothing)
                    Try
                        ' The notice text is picked by the task's secondary type name; any type
                        ' not listed leaves message empty.
                        Select Case tasks.Тип.Второстепенный.ToString

                            Case "О_введении_процедуры"

                                message = ManagerProcedureBO.GetProcedureMessageForElrolor(mpRow)

                            Case "О_получении_требования_кредитора"
                                message = ""

                            Case "О_собрании_кредиторов"
                                Dim isPhysical As Boolean = DeptorBO.IsPhysical(deptorRow)
                                ' Loads the current meeting, using builder creditors when the
                                ' debtor is a builder and ordinary creditors otherwise.
                                Dim currentAssembly As AssemblyDS = AssemblyBO.GetCurrentAssemblyDS(New Guid(procedureId), CType(IIf(DeptorBO.IsBuilder(mpRow.deptor_id, Nothing), AssemblyType.BuilderCreditors, AssemblyType.Creditors), AssemblyType))
                                Dim adapter As New AssemblyAdapter(currentAssembly)
                                ' Only a physical-person debtor with an absentee meeting gets the
                                ' absentee agenda; every other combination uses the regular
                                ' agenda.
                                If isPhysical AndAlso adapter.IsAbsentee Then
                                    message = adapter.GetMessageAgendaForAbsent(mpRow, managerRow, deptorRow, adapter.IsRepeatedMeeting)
                                Else
                                    message = adapter.GetMessageAgenda(mpRow, managerRow, deptorRow, adapter.IsRepeatedMeeting)
                                End If

                            Case "О_результатах_собрания_кредиторов"
                                Dim resultAssembly As AssemblyDS = AssemblyBO.GetCurrentAssemblyDS(New Guid(procedureId), CType(IIf(DeptorBO.IsBuilder(mpRow.deptor_id, Nothing), AssemblyType.BuilderCreditors, AssemblyType.Creditors), AssemblyType))
                                message = New AssemblyAdapter(resultAssembly).GetMessageCredClaimResult(mpRow, managerRow, deptorRow)

                            Case "Об_инвентаризации"
                                message = ""

                            Case "Об_оценке"

                                Dim sb As New StringBuilder
                                ' Notices built here start with the foundation header from
                                ' CreateFoundation, followed by a blank line and then the body
                                ' text.
                                sb.Append(OBVEVO.Interop.Elrolor.CreateFoundation(managerRow, mpRow, deptorRow, DeptorBO.IsPhysical(deptorRow), DBCommon.GetProcedureType(mpRow.procedure_id, Nothing)))
                                sb.Append(vbNewLine).Append(vbNewLine)
                                sb.AppendFormat("Настоящим сообщаю о проведении оценки имущества {0}. Отчет об оценке имущества должника содержится в прикрепленном файле.", deptorRow.name)
                                message = sb.ToString()

                            Case "О_признаках_фиктивного_предумышленного_банкротства"

                                Dim sb As New StringBuilder
                                sb.Append(OBVEVO.Interop.Elrolor.CreateFoundation(managerRow, mpRow, deptorRow, DeptorBO.IsPhysical(deptorRow), DBCommon.GetProcedureType(mpRow.procedure_id, Nothing)))
                                sb.Append(vbNewLine).Append(vbNewLine)
                                Dim d_debtor As String = DeclensionUtils.GetFullName(fioInfo, Padezh.Nominative)
                                sb.AppendFormat("Настоящим сообщаю, что на основании проведенной проверки наличия признаков фиктивного и преднамеренного банкротства должника – {0} были сделаны следующие выводы:", d_debtor)
                                sb.Append(vbNewLine).AppendFormat("- об отсутствии признаков преднамеренного банкротства {0};", d_debtor)
                                ' When both declarant fields are null, the text states there are
                                ' no signs of fictitious bankruptcy; otherwise it states there are
                                ' no grounds to check for them.
                                If mpRow.Isdeclarant_idNull AndAlso mpRow.Isdeclarant_nameNull Then
                                    sb.Append(vbNewLine).AppendFormat("- об отсутствии признаков фиктивного банкротства  {0}.", d_debtor)
                                Else
                                    sb.Append(vbNewLine).AppendFormat("- основания для проведения проверки признаков фиктивного банкротства {0} отсутствуют.", d_debtor)

                                End If
                                message = sb.ToString()

                        End Select

                    Catch ex As Exception
                        ' A failure while building the text is swallowed, so the panel still
                        ' opens, with whatever text was set or an empty string.
                        If String.IsNullOrEmpty(message) Then message = ""
                    End Try
                End If
                AMAState.MainForm.OpenTaskProps(taskJson, message, managerProcedureId)
                Return True
            Catch ex As Exception
                _log.Error("Ошибка при открытии окна с информацией по задаче " + ex.Message)
                Alert.Error("Ошибка открытия окна с информацией по задач", ex, Nothing)
                Return False
            End Try

        End Function

        Public Sub CloseTaskListPanel() Implements IManagerTaskListExternal.CloseTaskListPanel
            Try
                AMAState.MainForm.HideManagerTaskPanel()
                Settings.Instance.AShowManagerTaskPanel = False

                Dim oldBrowser As System.Windows.Forms.WebBrowser = Me.wbTasksList
                Dim host As System.Windows.Forms.Control = oldBrowser.Parent
                ' The child index is captured so the new browser takes the same z-order and
                ' docking position as the one it replaces.
                Dim childIndex As Integer = host.Controls.GetChildIndex(oldBrowser)
                Me.wbTasksList = New System.Windows.Forms.WebBrowser
                Me.wbTasksList.Bounds = oldBrowser.Bounds
                Me.wbTasksList.Anchor = oldBrowser.Anchor
                Me.wbTasksList.Dock = oldBrowser.Dock
                Me.wbTasksList.ObjectForScripting = Me
                Me.wbTasksList.AllowWebBrowserDrop = False
                Me.wbTasksList.ScriptErrorsSuppressed = False
                Me.wbTasksList.IsWebBrowserContextMenuEnabled = False
                host.Controls.Remove(oldBrowser)
                host.Controls.Add(Me.wbTasksList)
                host.Controls.SetChildIndex(Me.wbTasksList, childIndex)
                ' The old browser is still running the calling script, so it is disposed afterwards.
                Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf oldBrowser.Dispose))
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при закрытии списка задач: {0}", ex)
                Alert.Error("Ошибка при закрытии окна", ex, Nothing)
            End Try
        End Sub

        Public Sub ShowFullTaskListPanel() Implements IManagerTaskListExternal.ShowFullTaskListPanel
            AMAState.MainForm.ExpandTasksListPanel()
        End Sub

        Public Sub OpenFedresursMessageLink(ByVal messageId As String) Implements IManagerTaskListExternal.OpenFedresursMessageLink
            ' The message id is URI-escaped, with Nothing treated as empty; for example "a b"
            ' becomes "ID=a%20b". The result is opened by the system's default handler.
            Process.Start(String.Format("{0}/MessageWindow.aspx?ID={1}", Settings.Instance.FedresursLink, Uri.EscapeDataString(If(messageId, String.Empty))))
        End Sub


        Private Sub Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        End Sub

        Public Sub NavigateToTaskList()
            ' Loads the task list page; its script then calls back into this control through
            ' ObjectForScripting.
            Me.wbTasksList.Navigate(PathHelper.ManagerTaskListHtmlPath)
        End Sub
    End Class
End Namespace
