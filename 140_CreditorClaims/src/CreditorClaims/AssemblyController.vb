' Hosts the creditor-meeting grid controller's handlers for three jobs: updating a creditor
' representative from JSON, deciding whether a meeting appears in the manager report, and
' comparing a group title's date with a held assembly. Show builds a new controller and stores it
' in the shared Instance, replacing any earlier one. The report decision reads the active
' procedure's system id and picks a list of question prefixes for it. It then tests the meeting's
' main question titles against those prefixes through StartsWithAnyPrefix.
Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.CreditorMeetings.Core.Interfaces
Imports GARTARO.Data.CS.CreditorMeeting
Imports AssemblyAdapter = GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Domain.CreditorMeetings.Agenda
Imports OBVEVO.Domain.CreditorMeetings.Initiator
Imports OBVEVO.Domain.CreditorMeetings.Member
Imports OBVEVO.Model.Assembly
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Partial Public Class AssemblyController
    Inherits GridViewBase

    Private Shared ReadOnly Logger As ILog = OptimizationLog.Log
    Private Shared ReadOnly TypeLogger As ILog = LogManager.GetLogger(GetType(AssemblyController))

    Private _meetingController As CreditorMeetingController
    Private _loadedAt As Date


    Private Shared Instance As AssemblyController = Nothing
    Public Shared Sub Show(ByVal view As IView)


        Instance =
            New AssemblyController(view)
    End Sub



    ''' <summary>
    ''' Проверка доступности команды
    ''' </summary>
    ''' <summary>
    ''' Обработать команду
    ''' </summary>

    ''' <summary>
    ''' Обработать команду
    ''' </summary>






    Public Function UpdateCreditorRepresentative(ByVal representativeJson As String) As Boolean

        ' Statistics are sent before the JSON is parsed, so they are recorded even when
        ' deserialization or the update then fails.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.claim_reestr517, Nothing)

        Dim repController As New CreditorRepresentativeController(g_Connection)

        Dim rep As CreditorRepresentative = JsonConvert.DeserializeObject(Of CreditorRepresentative)(representativeJson)

        ' The boolean from the representative controller's UpdateRepresentative is passed back
        ' unchanged as this method's result.
        Return CType(repController, ICreditorRepresentativeController).UpdateRepresentative(rep)

    End Function



    Private Sub ApplyManagerReportFlag(meetingData As Meeting, adapter As AssemblyAdapter)
        Dim activeSamId = ProcedureBO.GetSystemProcedureIdById(AMAState.ProcedureID)

        ' Outside manager-report procedures the flag is explicitly cleared, so a value already on
        ' the adapter does not carry over.
        If Not IsManagerReportProcedure(activeSamId) Then
            adapter.ShowInManagerReport = False
            Return
        End If

        Dim extend As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
        Dim liquidation As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
        Dim imcomplete As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)

        Dim essentialQuestions As IEnumerable(Of String) =
            meetingData.Questions.MainQuestions.Select(Function(el) el.Title)

        ' Only the procedure type held in extend selects the restructuring prefixes, and every
        ' other manager-report procedure falls through to the property-sale list.
        If activeSamId = extend Then
            Dim strings = GetRestructuringQuestions()
            adapter.ShowInManagerReport = StartsWithAnyPrefix(essentialQuestions, strings)

        Else

            Dim strings = GetPropertySaleQuestions()
            adapter.ShowInManagerReport = StartsWithAnyPrefix(essentialQuestions, strings)

        End If


    End Sub



    ''' <summary>
    ''' Entries are matched as prefixes, so a title that continues past one of these phrases still
    ''' counts.
    ''' </summary>
    Private Function GetPropertySaleQuestions() As String()
        Return New String() {
            "Заключение мирового соглашения", "Результаты проведения оценки имущества",
            "Утверждение Положения о порядке, об условиях и о сроках реализации имущества"
        }
    End Function
    ''' <summary>
    ''' Returns True at the first text that begins with any prefix, and empty texts or empty
    ''' prefixes give False.
    ''' </summary>
    Private Function StartsWithAnyPrefix(texts As IEnumerable(Of String), prefixes As String()) As Boolean

        For Each s As String In texts

            For Each ss As String In prefixes
                If s.StartsWith(ss) Then
                    Return True
                End If
            Next

        Next
        Return False
    End Function

    ''' <summary>
    ''' questionsJson is a JSON array of agenda question texts and assemblyId is the assembly id. The
    ''' flag is only ever switched on here, never off.
    ''' </summary>


    Public Function IsBeforeLastDoneAssembly(ByVal groupTitle As String) As Boolean
        Dim lastAssemblyDate = New Date()
        lastAssemblyDate = Nothing

        Dim date_from As New Date
        date_from = Nothing
        ' If groupTitle does not parse as a date, date_from stays at Date.MinValue, no assembly
        ' date is below that, and the result is False.
        Date.TryParse(groupTitle, date_from)

        Dim AssemblyDS As AssemblyDS = AssemblyBO.GetDone(AMAState.ManProcId)

        ' Only the first row returned by GetDone is used, and with no rows the date keeps its
        ' default.
        If AssemblyDS.Assembly.Count <> 0 Then
            lastAssemblyDate = AssemblyDS.Assembly(0).assembly_date
        End If
        Dim cmIsLess As Boolean

        ' Comparing with Nothing tests against the default Date. True therefore needs a held
        ' assembly dated strictly earlier than the title's date, and equal dates give False.
        If lastAssemblyDate <> Nothing AndAlso lastAssemblyDate < date_from Then

            cmIsLess = True


        Else
            cmIsLess = False

        End If


        Return cmIsLess
    End Function

End Class

End Namespace
