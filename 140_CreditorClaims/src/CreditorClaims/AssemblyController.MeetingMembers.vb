' Connects the meeting screens to the data layer: it works out which kind of assembly the current
' section edits, loads a stored meeting's JSON and reshapes it, and seeds committee members and
' member/notification lists from earlier assemblies of the same procedure. Shared state comes from
' AMAState (procedure, debtor, current section), CurrentState (the assembly being edited) and the
' AssemblyType property, which SetAssemblyType writes and GetAssemblyListByManProcByType reads.
' Most public methods hand JSON strings back to the caller. The copy and reset helpers change the
' Meeting passed to them in place, so callers see the new lists on the same object.
Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.Data.CS.CreditorMeeting
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Domain.CreditorMeetings.Agenda
Imports OBVEVO.Domain.CreditorMeetings.Member
Imports OBVEVO.UIBase.Lookup

Namespace ManagerProcedureForms
    Partial Public Class AssemblyController
        Inherits GridViewBase

        ''' <summary>
        ''' Flags the current procedure's assembly as a first meeting, then reports the action to
        ''' the datamart; DirectCast throws InvalidCastException if the base controller instance is
        ''' not a MainController.
        ''' </summary>
        Public Sub ProcessFirstMeeting()
            AssemblyBO.UpdateIsFirstMeeting(AMAState.ManProcId)
            DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SetCheckboxOnTakeIntoAccountAsFirstSK, Nothing)
        End Sub

        ''' <summary>
        ''' Получение JSON собрания по Id и установка его в свойство AssemblySourceCache
        ''' </summary>
        Public Function GetAssemblyJsonAndSetCache(assemblyId As String) As String
            Logger.WarnFormat("AssemblyController начали выполнение GetAssemblyJsonByIdAndSetAssemblyCacheInAMA")
            Logger.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - начали установку собрания как текущего")
            ' The adapter must be set before AssemblySourceCache is read below, because the cache
            ' comes from the current state; New Guid throws FormatException if assemblyId is not a
            ' valid GUID string.
            CurrentState.SetAssemblyAdapter(New AssemblyAdapter(New Guid(assemblyId)))
            Logger.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - закончили установку собрания как текущего")
            Logger.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - начали назначение CurrentState")
            Dim assembly = CurrentState.AssemblySourceCache
            Logger.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - закончили назначение CurrentState")
            ' With no stored meeting JSON there is nothing to reshape, so the caller gets Nothing
            ' instead of a string.
            If assembly.Json Is Nothing Then
                Return Nothing
            Else
                Dim meetingJson = JsonConvert.DeserializeObject(Of Meeting)(assembly.Json)
                ' The first-meeting and repeated-meeting flags are taken from the cache record and
                ' overwrite whatever the stored JSON held.
                meetingJson.FirstMeeting = assembly.IsFirsMeeting
                meetingJson.IsRepeatedMeeting = assembly.IsRepeatedMeeting

                ' Absentee voting results are kept as separate JSON and are merged into ViewResult
                ' only when present.
                If Not String.IsNullOrEmpty(assembly.JsonParametersForAbsenteeAssembly) Then
                    Logger.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - начали изменения заочного собрания")
                    meetingJson.ViewResult = JsonConvert.DeserializeObject(Of AbsenteeMeetingResult)(assembly.JsonParametersForAbsenteeAssembly)
                    ' The cached Json is rewritten at this point, so it holds ViewResult and the
                    ' two flags but not the initiators added below; only the returned string
                    ' carries both.
                    assembly.Json = JsonConvert.SerializeObject(meetingJson, Model.Assembly.JsonDBFactory.JsonDateSettings)
                    Logger.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - закончили изменения заочного собрания")
                End If

                ' Initiators are stored as their own JSON array and replace the meeting's list
                ' only when that array is not empty.
                If Not String.IsNullOrEmpty(assembly.InitiatorsJson) Then
                    meetingJson.Initiators = JsonConvert.DeserializeObject(Of Initiator.MeetingInitiator())(assembly.InitiatorsJson)
                End If

                Logger.WarnFormat("AssemblyController закончили выполнение GetAssemblyJsonByIdAndSetAssemblyCacheInAMA")
                Return JsonConvert.SerializeObject(meetingJson, Model.Assembly.JsonDBFactory.JsonDateSettings)
            End If
        End Function


        Public Function GetAssemblyListByManProcByType() As String
            Logger.WarnFormat("AssemblyController - начали выполнение GetAssemblyListByManProcByType")
            ' Relies on the AssemblyType value left by SetAssemblyType, so that method has to run
            ' first for the list to match the section.
            Return Model.Assembly.JsonDBFactory.GetAssemblyListByManProcByType(AMAState.ManProcId, AssemblyType)
        End Function


        Public Function GetCommCreditorMembersJson(assemblyid As Guid, meetingJson As String) As String
            Dim uniq = assemblyid
            Dim selmeeting = JsonConvert.DeserializeObject(Of Meeting)(meetingJson)
            ' The meeting JSON is parsed into a Meeting before GetCommCreditorsFromAssemblies is
            ' called, and that call's result is serialized back to JSON.
            Return JsonConvert.SerializeObject(GetCommCreditorsFromAssemblies(uniq, selmeeting))
        End Function

        Public Function SetAssemblyType() As Boolean
            Logger.WarnFormat("AssemblyController  - начали выполнение GetAssemblyType")
            ' Maps the section name to an assembly type; an unknown section leaves AssemblyType as
            ' it was.
            Select Case AMAState.CurrentSection
                Case "AssemblyCreditorSection"
                    Logger.WarnFormat("AssemblyController внутри GetAssemblyType - начали получать тип должника")
                    ' Takes the first debtor row; an empty result throws, because Deptor(0) does
                    ' not exist.
                    Dim deptor = DeptorBO.GetById(AMAState.DebtorID).Deptor(0)
                    Logger.WarnFormat("AssemblyController внутри GetAssemblyType - закончили получать тип должника")
                    Dim isbuilder As Boolean = DeptorBO.IsBuilder(deptor)
                    ' A creditors' assembly of a builder debtor becomes BuilderCreditors; IIf
                    ' returns Object, which is converted back to the enum on assignment.
                    AssemblyType = IIf(isbuilder, AssemblyType.BuilderCreditors, AssemblyType.Creditors)
                Case "AssemblyCommitteeCreditorSection"
                    AssemblyType = AssemblyType.Committee
                Case "AssemblyWorkerSection"
                    AssemblyType = AssemblyType.Workers
                Case "AssemblyDevelopers"
                    AssemblyType = AssemblyType.Builders
            End Select
            Logger.WarnFormat("AssemblyController - закончили выполнение GetAssemblyType")
            ' Comparing the enum with Nothing compares it with zero, so the result is False only
            ' while AssemblyType holds the enum's zero value.
            Return AssemblyType <> Nothing
        End Function

        ''' <summary>
        ''' Получение комитета кредиторов из последнего собрания по типу и процедуре
        ''' Если нет собраний создания - то получение из последнего собрания по типу и процедуре
        ''' </summary>

        Public Function ResetCommCreditorsFromAssembly(assemblies As DataTable, ByRef selmeeting As Meeting) As CommCreditorMember()
            ' Uses only the first row, so the caller must pass a non-empty table with the wanted
            ' assembly first; Rows(0) throws on an empty table.
            Logger.WarnFormat("AssemblyController - начали выполнение GetCommCreditorsFromLastAssemblyCommCreditors")
            Dim meet = JsonConvert.DeserializeObject(Of Meeting)(assemblies.Rows(0)("json"))
            ' The returned array is the same object as meet.CommCreditorMembers, so the loop below
            ' also clears registration on the members returned.
            Dim CommCreditorMembersFromLastAssembly As CommCreditorMember() = meet.CommCreditorMembers

            ' Members carried over from the old assembly start unregistered for the new meeting.
            For Each item As VoteMember In meet.CommCreditorMembers
                item.IsRegistred = False
            Next

            ' The selected meeting's notification recipients are unchecked in place; the ByRef
            ' meeting is never replaced.
            If selmeeting IsNot Nothing Then
                For Each item As NotifyMember In selmeeting.NotifyMembers.AnyMembers
                    item.IsChecked = False
                Next
            End If
            Logger.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromLastAssemblyCommCreditors")
            Return CommCreditorMembersFromLastAssembly
        End Function

        ''' <summary>
        ''' Workers take the first workers' assembly of the procedure; any other kind searches the
        ''' builders' assemblies for the one with the same building as selmeeting, so selmeeting
        ''' must not be Nothing on that path.
        ''' </summary>
        Public Sub CopyNotificationsFromLastAssembly(manprocID As Guid, assemblyKind As AssemblyType, ByRef selmeeting As Meeting)
            Logger.WarnFormat("AssemblyController - начали выполнение GetNotificationFromLastWorkerOrDevelopersAssembly")
            Dim assemblies As DataTable
            Dim msj As Meeting = Nothing
            Dim notificationmember As NotifyMember()
            Dim members As CreditorMember()
            If assemblyKind = AssemblyType.Workers Then
                assemblies = AssemblyBO.GetAssembliesByTypeAndManProcID(manprocID, AssemblyType.Workers)
                If assemblies.Rows.Count = 0 Then
                    ' With no earlier assembly of this kind, selmeeting is left unchanged.
                    Return
                End If
                msj = JsonConvert.DeserializeObject(Of Meeting)(assemblies.Rows(0)("json"))
            Else
                assemblies = AssemblyBO.GetAssembliesByTypeAndManProcID(manprocID, AssemblyType.Builders)
                If assemblies.Rows.Count = 0 Then
                    Return
                End If
                For Each item As DataRow In assemblies.Rows
                    Dim tempMeeting = JsonConvert.DeserializeObject(Of Meeting)(item("json"))
                    If tempMeeting.MeetingBuilding.Id = selmeeting.MeetingBuilding.Id Then
                        msj = tempMeeting
                        Exit For
                    End If

                Next

            End If


            ' msj stays Nothing when no builders' assembly shares the building, and then nothing
            ' is copied.
            If msj IsNot Nothing Then
                ' The source meeting's members replace selmeeting's members, with registration
                ' cleared.
                members = msj.Members.AnyMembers
                For Each item As VoteMember In members
                    item.IsRegistred = False
                Next
                selmeeting.Members.AnyMembers = members

                notificationmember = msj.NotifyMembers.AnyMembers
                For Each item As NotifyMember In notificationmember
                    item.IsChecked = False
                Next

                ' For workers, recipients built from the members are merged by Id: existing
                ' entries stay first and unseen ones are appended, e.g. existing {A,B} plus
                ' derived {B,C} gives {A,B,C}; for builders the source's unchecked recipients
                ' replace the list.
                If assemblyKind = AssemblyType.Workers Then
                    Dim notifiresult = members.Select(AddressOf ToNotifyMember2).ToArray
                    If Not selmeeting.NotifyMembers.AnyMembers.Any Then
                        selmeeting.NotifyMembers.AnyMembers = notifiresult
                    Else
                        Dim notifyList As New List(Of NotifyMember)(selmeeting.NotifyMembers.AnyMembers)
                        For Each recipient As NotifyMember In notifiresult
                            If Not notifyList.Any(Function(x) x.Id.Equals(recipient.Id)) Then
                                notifyList.Add(recipient)
                            End If
                        Next
                        selmeeting.NotifyMembers.AnyMembers = notifyList.ToArray
                    End If
                Else
                    selmeeting.NotifyMembers.AnyMembers = notificationmember
                End If


                Logger.WarnFormat("AssemblyController - закончили выполнение GetNotificationFromLastWorkerOrDevelopersAssembly")

            End If
        End Sub


        ''' <summary>
        ''' Scans rows in table order and stops at the first main question that elected committee
        ''' members; if none is found the result is an empty array.
        ''' </summary>
        Public Function ParseCommCreditorsFromLastAssembly(assemblies As DataTable) As CommCreditorMember()
            Dim CommCreditorMembersFromLastAssembly As New List(Of CommCreditorMember)
            Logger.WarnFormat("AssemblyController - начали выполнение GetCommCreditorsFromLastAssembly")
            Logger.WarnFormat("AssemblyController внутри GetCommCreditorsFromLastAssembly - строк собраний - {0}", assemblies.Rows.Count)
            Dim i As Integer = 0
            For Each rw As DataRow In assemblies.Rows
                i += 1
                Dim meet As Meeting

                Logger.WarnFormat("AssemblyController внутри GetCommCreditorsFromLastAssembly - обработка строки {0}", i)
                meet = JsonConvert.DeserializeObject(Of Meeting)(rw("json"))

                ' Only the prefix's length is used, to cut it from the accepted decision; Remove
                ' throws ArgumentOutOfRangeException if the decision is shorter than the prefix.
                Dim title As String = "Избрать членами комитета кредиторов следующих кандидатов, набравших наибольшее количество голосов: "
                Dim j As Integer = 0

                For Each it As Question In meet.Questions.MainQuestions
                    j += 1
                    Logger.WarnFormat("AssemblyController внутри GetCommCreditorsFromLastAssembly - обработка вопроса {0}", j)
                    ' The title and the "not accepted" text are compared exactly,
                    ' case-sensitively.
                    If it.Title.Equals("Избрание членов комитета кредиторов") AndAlso Not String.IsNullOrEmpty(it.AcceptedDecision) AndAlso Not it.AcceptedDecision.Equals("Решение не принято") Then
                        Dim vote = it.Vote

                        ' After the prefix the decision is a comma list, e.g. "Last1 First1
                        ' Middle1, Last2 First2" gives last name Last2, first name First2 and an
                        ' empty middle name for the second entry.
                        For Each selcand In it.AcceptedDecision.Remove(0, title.Length).Split(","c)
                            ' Splitting on single spaces means doubled spaces produce empty parts
                            ' and shift the name pieces.
                            Dim arrname = selcand.Trim.Split(" "c)
                            Dim lastname = arrname(0).TrimStart()
                            Dim firstname As String = String.Empty
                            Dim midlname As String = String.Empty

                            If arrname.Count > 1 Then
                                firstname = arrname(1)
                            End If

                            If arrname.Count > 2 Then
                                midlname = arrname(2)
                            End If


                            ' A member is added for each candidate head whose name equals the
                            ' trimmed fragment exactly; an unmatched name adds nothing, and a
                            ' repeated head adds duplicates.
                            For Each curr As CandidateHead In vote.CandidateHeads


                                If curr.CandidateName.Equals(selcand.Trim) Then
                                    Dim Creditorn As String = String.Empty
                                    If String.IsNullOrEmpty(curr.CreditorName) = False Then
                                        Creditorn = curr.CreditorName
                                    End If


                                    ' Each member gets a fresh Guid, so repeated calls never
                                    ' return the same ids; all are marked as able to vote and
                                    ' checked.
                                    Dim kpp = New CommCreditorMember With {
                                        .Id = Guid.NewGuid,
                                        .FullName = (selcand.TrimStart), 'объединила поля в одно
                                        .FirstName = firstname,
                                        .LastName = lastname,
                                        .MiddleName = midlname,
                                        .CreditorName = Creditorn,
                                        .CanVote = True,
                                        .IsChecked = True
                                    }

                                    CommCreditorMembersFromLastAssembly.Add(kpp)
                                End If
                            Next
                        Next
                        Logger.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromLastAssembly")
                        ' Returns on the first qualifying question, so later questions and rows
                        ' are never read.
                        Return CommCreditorMembersFromLastAssembly.ToArray
                    End If
                Next
            Next
            Logger.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromLastAssembly")
            Return CommCreditorMembersFromLastAssembly.ToArray
        End Function



        ''' <summary>
        ''' Returns Nothing for co-creditors or a cancelled dialog, an empty string when no contact
        ''' record exists, and otherwise the refreshed contact JSON, so callers can tell these cases
        ''' apart.
        ''' </summary>
        Public Function EditNotificationMember(jsonCreditor As String) As String
            Dim member = JsonConvert.DeserializeObject(Of CreditorMember)(jsonCreditor)
            If member.ArrayType = "сокредиторы" Then
                Return Nothing
            Else
                ' Id.Value throws if the member JSON had no Id.
                If ContactBO.GetById(member.Id.Value, Nothing).Contact.Count = 0 Then
                    Return ""
                End If
                Using contactForm As New ContactEditForm(member.Id.Value)
                    If contactForm.ShowDialog = DialogResult.OK Then

                        ' A null IsNotification counts as False, and the notification flag stays
                        ' only when the member is also checked, e.g. IsNotification True with
                        ' IsChecked False gives False.
                        Return Model.Assembly.JsonDBFactory.ContactByID(member.Id.Value, member.IsChecked, member.IsRegistred, If(member.IsNotification, False) AndAlso member.IsChecked, member.Status, member.CanVote)

                    Else
                        Return Nothing
                    End If
                End Using
            End If
        End Function

        Public Function GetSro() As String
            Logger.WarnFormat("AssemblyController начали выполнение GetSRO")
            ' The SRO lookup is keyed by the workspace's current manager, not by the procedure or
            ' debtor.
            Return Model.Assembly.JsonDBFactory.GetSRO(WorkspaceState.CurrentManagerId)
        End Function

        Public Function GetDebtorHeir() As String
            ' The heir, physical-person and director lookups are all keyed by the current debtor.
            Return Model.Assembly.JsonDBFactory.GetDebtorHeir(AMAState.DebtorID)
        End Function

        Public Function GetPhysicFioAndAddress() As String
            Logger.WarnFormat("AssemblyController начали выполнение GetPhysicFIOAndAddress")
            Return Model.Assembly.JsonDBFactory.GetPhysicFIOAndAddress(AMAState.DebtorID)
        End Function

        Public Function GetDirectorFioAndAddress() As String
            Logger.WarnFormat("AssemblyController начали выполнение GetFIODirectorAndAddress")
            Return Model.Assembly.JsonDBFactory.GetFIODirectorAndAddress(AMAState.DebtorID)
        End Function



        Public Function GetGroupClaimsBuildersCreditorsForMembers(datefromcurr As String, buildingId As Guid) As String
            Logger.WarnFormat("AssemblyController начали выполнение GetGroupClaimsBuildersCreditorsForMembers")
            ' The date must arrive as a JSON date literal, i.e. a quoted string, because it is
            ' parsed with Json.NET rather than Date.Parse.
            Dim datcurr = JsonConvert.DeserializeObject(Of Date)(datefromcurr)

            Return Model.Assembly.JsonDBFactory.GetGroupClaimsBuildersCreditorsForMembers(AMAState.ManProcId, buildingId, datcurr)
        End Function



        Public Function GetWorkersForNotification(jsonDateForNotification As String) As String
            Logger.WarnFormat("AssemblyController начали выполнение GetWorkersForNotification")
            ' Parsed the same way as above; a bare unquoted date string fails to deserialize.
            Dim dateForNotification = JsonConvert.DeserializeObject(Of DateTime)(jsonDateForNotification)
            Return Model.Assembly.JsonDBFactory.GetWorkersForNotification(AMAState.DebtorID, dateForNotification)
        End Function


    End Class
End Namespace
