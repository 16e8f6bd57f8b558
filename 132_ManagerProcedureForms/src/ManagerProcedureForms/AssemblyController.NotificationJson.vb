' Provides the JSON-producing members of the assembly controller, mostly returning strings built
' with Newtonsoft.Json or JsonDBFactory and reading shared state from AMAState (ManProcId,
' DebtorID, CurrentSection, IsBuilderDeptor) and CurrentState.AssemblySourceCache.
' GetAssemblyJsonById makes a meeting current, and the vote and notification member methods later
' read that meeting's AssemblyID, so it has to run first. SetAssemblyTypeForSection writes the
' AssemblyType field that the list methods read. Committee members are rebuilt from earlier
' meetings by GetCommCreditorsFromAssemblies and its two helpers. Lookup and contact dialogs
' return the picked contacts as JSON, or Nothing when cancelled.
Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.Data.CS.CreditorMeeting
Imports AssemblyAdapter = GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Domain.CreditorMeetings.Member
Imports OBVEVO.Model.Assembly
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup

Namespace ManagerProcedureForms
    Partial Public Class AssemblyController
        Inherits GridViewBase

        ''' <summary>
        ''' Marks the current procedure's first meeting, then sends the assemblies statistic
        ''' section. The cast expects AMABaseController.Instance to be a MainController and throws
        ''' InvalidCastException otherwise.
        ''' </summary>
        Public Sub UpdateFirstMeetingAndSendStatistic()
            AssemblyBO.UpdateIsFirstMeeting(AMAState.ManProcId)
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.DMAssemblies, Nothing)
        End Sub

        ''' <summary>
        ''' Makes the meeting with this id current, then returns its stored JSON with the cached
        ''' flags, absentee results and initiators merged in. Returns Nothing when the cache holds
        ''' no JSON. New Guid throws FormatException when the id string is not a valid Guid.
        ''' </summary>
        Public Function GetAssemblyJsonById(assemblyId As String) As String
            _log.WarnFormat("AssemblyController начали выполнение GetAssemblyJsonByIdAndSetAssemblyCacheInAMA")
            _log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - начали установку собрания как текущего")
            ' Replacing the adapter also changes CurrentState.AssemblySourceCache, whose
            ' AssemblyID the Get*MembersJson methods below pass to the meeting controller.
            CurrentState.SetAssemblyAdapter(New AssemblyAdapter(New Guid(assemblyId)))
            _log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - закончили установку собрания как текущего")
            _log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - начали назначение CurrentState")
            Dim asc = CurrentState.AssemblySourceCache
            _log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - закончили назначение CurrentState")
            If asc.Json Is Nothing Then Return Nothing
            Dim res = JsonConvert.DeserializeObject(Of Meeting)(asc.Json)
            ' The first-meeting and repeated-meeting flags come from the cache, not the stored
            ' JSON, so values saved elsewhere in the cache win over those inside the JSON.
            res.FirstMeeting = asc.IsFirsMeeting
            res.IsRepeatedMeeting = asc.IsRepeatedMeeting
            ' For absentee meetings the saved parameters become ViewResult, and the cache's Json
            ' is rewritten with that result. This rewrite happens before initiators are merged, so
            ' the cached copy keeps the initiators from the stored JSON.
            If Not String.IsNullOrEmpty(asc.JsonParametersForAbsenteeAssembly) Then
                _log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - начали изменения заочного собрания")
                res.ViewResult = JsonConvert.DeserializeObject(Of AbsenteeMeetingResult)(asc.JsonParametersForAbsenteeAssembly)
                asc.Json = JsonConvert.SerializeObject(res, JsonDBFactory.JsonDateSettings)
                _log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInAMA - закончили изменения заочного собрания")
            End If

            ' Initiators are replaced only when the cache holds a non-empty initiators string;
            ' otherwise those deserialized from the meeting JSON stay.
            If Not String.IsNullOrEmpty(asc.InitiatorsJson) Then res.Initiators = JsonConvert.DeserializeObject(Of OBVEVO.Domain.CreditorMeetings.Initiator.MeetingInitiator())(asc.InitiatorsJson)

            _log.WarnFormat("AssemblyController закончили выполнение GetAssemblyJsonByIdAndSetAssemblyCacheInAMA")
            ' Uses the same date settings as the cache rewrite above, so both strings format dates
            ' alike.
            Return JsonConvert.SerializeObject(res, JsonDBFactory.JsonDateSettings)
        End Function

        ''' <summary>
        ''' Sets AssemblyType from the current section before listing. The Boolean result is
        ''' ignored, so an unknown section leaves AssemblyType at its previous value and the list
        ''' uses that value.
        ''' </summary>
        Public Function GetAssembliesForManProc() As String
            _log.WarnFormat("AssemblyController - начали выполнение GetAssembliesForManProc")
            _log.WarnFormat("AssemblyController - внутри GetAssembliesForManProc начали получать тип собрания")
            SetAssemblyTypeForSection()
            _log.WarnFormat("AssemblyController - внутри GetAssembliesForManProc закончили получать тип собрания")
            GetAssembliesForManProc = JsonDBFactory.GetAssemblyListByManProcByType(AMAState.ManProcId, AssemblyType)
        End Function

        ''' <summary>
        ''' Unlike GetAssembliesForManProc, this does not recompute the type and depends on
        ''' AssemblyType having been set earlier.
        ''' </summary>
        Public Function GetAssemblyListByType() As String
            _log.WarnFormat("AssemblyController - начали выполнение GetAssemblyListByManProcByType")
            GetAssemblyListByType = JsonDBFactory.GetAssemblyListByManProcByType(AMAState.ManProcId, AssemblyType)
        End Function

        ''' <summary>
        ''' Opens a multi-select contact lookup. Returns JSON for all selected contact rows on OK,
        ''' or Nothing on any other dialog result. The form is disposed on both paths.
        ''' </summary>
        Public Function SelectNotificationContacts() As String
            Dim res As String

            Dim lSetting As New LookupSettings("Выбор контрагента", {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup) With {.IsMultiSelect = True}
            Dim lForm As New StandartLookup.FormLookup(lSetting)
            Dim dr = lForm.ShowDialog()

            If dr = DialogResult.OK Then
                res = JsonDBFactory.NotificationContactsSelectedInLookup(lForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow))
            Else
                res = Nothing
            End If
            lForm.Dispose()
            Return res
        End Function

        ''' <summary>
        ''' The current meeting is passed so that GetCommCreditorsFromAssemblies can drop it from
        ''' the committee meetings it draws members from.
        ''' </summary>
        Public Function GetCommCreditorsJson(manProcId As Guid, currentMeetingJson As String) As String
            Return JsonConvert.SerializeObject(GetCommCreditorsFromAssemblies(manProcId, JsonConvert.DeserializeObject(Of Meeting)(currentMeetingJson)))
        End Function

        ''' <summary>
        ''' Maps AMAState.CurrentSection to AssemblyType and returns True when the resulting enum
        ''' value is non-zero. A section name not listed leaves AssemblyType unchanged, so the
        ''' result reflects whatever value it already had. For example, "AssemblyWorkerSection" sets
        ''' Workers.
        ''' </summary>
        Public Function SetAssemblyTypeForSection() As Boolean
            _log.WarnFormat("AssemblyController  - начали выполнение GetAssemblyType")
            Select Case AMAState.CurrentSection
                Case "AssemblyCreditorSection"
                    _log.WarnFormat("AssemblyController внутри GetAssemblyType - начали получать тип должника")
                    ' Takes the first debtor row for AMAState.DebtorID to decide whether the
                    ' debtor is a builder.
                    Dim deptor = BO.DeptorBO.GetById(AMAState.DebtorID).Deptor(0)
                    _log.WarnFormat("AssemblyController внутри GetAssemblyType - закончили получать тип должника")

                    Dim isBuilder = BO.DeptorBO.IsBuilder(deptor)
                    ' Builder debtors get BuilderCreditors meetings and all others get Creditors. IIf
                    ' returns Object, which is why CType is needed.
                    AssemblyType = CType(IIf(isBuilder, AssemblyType.BuilderCreditors, AssemblyType.Creditors), AssemblyType)
                Case "AssemblyCommitteeCreditorSection"
                    AssemblyType = AssemblyType.Committee
                Case "AssemblyWorkerSection"
                    AssemblyType = AssemblyType.Workers
                Case "AssemblyDevelopers"
                    AssemblyType = AssemblyType.Builders
            End Select
            _log.WarnFormat("AssemblyController - закончили выполнение GetAssemblyType")
            ' Zero is the enum's unset value here, so False means no type has been chosen yet.
            Return CInt(AssemblyType) <> 0
        End Function

        ''' <summary>
        ''' Picks a source of committee members in a fixed order. First come committee meetings
        ''' other than the current one, using the first remaining row. If there are none, the
        ''' creditor meetings are parsed for an election decision. Otherwise an empty array is
        ''' returned. Example: when editing the only committee meeting, its row is removed, the
        ''' committee table becomes empty and the creditor meetings are used.
        ''' </summary>
        Public Function GetCommCreditorsFromAssemblies(manProcId As Guid, Optional ByRef currentMeeting As Meeting = Nothing) As CommCreditorMember()
            _log.WarnFormat("AssemblyController - начали выполнение GetCommCreditorsFromAssemblies")

            ' Despite its name, this holds the current meeting's Guid, or Guid.Empty when no
            ' meeting was passed, and Guid.Empty disables the exclusion below.
            Dim isCurrentMeeting = If(IsNothing(currentMeeting), Guid.Empty, currentMeeting.Id)

            Dim dt As DataTable
            ' Builder debtors hold BuilderCreditors meetings instead of Creditors meetings, so the
            ' fallback table follows AMAState.IsBuilderDeptor.
            If AMAState.IsBuilderDeptor Then
                _log.WarnFormat("AssemblyController - внутри GetCommCreditorsFromAssemblies - начали получать собрания по типу и процедуре - застройщик")
                dt = AssemblyBO.GetAssembliesByTypeAndManProcID(manProcId, AssemblyType.BuilderCreditors)
                _log.WarnFormat("AssemblyController - внутри GetCommCreditorsFromAssemblies - закончили получать собрания по типу и процедуре - застройщик")
            Else
                _log.WarnFormat("AssemblyController - внутри GetCommCreditorsFromAssemblies - начали получать собрания по типу и процедуре - обычный")
                dt = AssemblyBO.GetAssembliesByTypeAndManProcID(manProcId, AssemblyType.Creditors)
                _log.WarnFormat("AssemblyController - внутри GetCommCreditorsFromAssemblies - закончили получать собрания по типу и процедуре - обычный")
            End If

            _log.WarnFormat("AssemblyController внутри GetCommCreditorsFromAssemblies - начали получать собрания по типу и процедуре  - КК")
            Dim dt1 = AssemblyBO.GetAssembliesByTypeAndManProcID(manProcId, AssemblyType.Committee)
            If Not isCurrentMeeting = Guid.Empty Then
                ' DataRowCollection.Find searches by the table's primary key and throws
                ' MissingPrimaryKeyException if the returned table has none.
                Dim dr1 = dt1.Rows.Find(isCurrentMeeting)
                If Not dr1 Is Nothing Then
                    dt1.Rows.Remove(dr1)
                End If
            End If
            _log.WarnFormat("AssemblyController внутри GetCommCreditorsFromAssemblies - закончили получать собрания по типу и процедуре  - КК")

            ' Committee meetings take priority over creditor meetings, since they already carry a
            ' member list and need no text parsing.
            If dt1.Rows.Count > 0 Then
                _log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromAssemblies")
                Return GetCommCreditorsFromLastAssemblyCommCreditors(dt1, currentMeeting)
            ElseIf dt.Rows.Count > 0 Then
                _log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromAssemblies")
                Return GetCommCreditorsFromLastAssembly(dt)
            Else
                _log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromAssemblies")
                Return New CommCreditorMember() {}
            End If
        End Function

        ''' <summary>
        ''' Returns the committee member list of the first row's meeting, so the row order supplied
        ''' by AssemblyBO decides which meeting is copied.
        ''' </summary>
        Public Function GetCommCreditorsFromLastAssemblyCommCreditors(committeeMeetings As DataTable, ByRef currentMeeting As Meeting) As CommCreditorMember()
            _log.WarnFormat("AssemblyController - начали выполнение GetCommCreditorsFromLastAssemblyCommCreditors")
            Dim j = CStr(committeeMeetings.Rows(0)("json"))
            Dim firstMeeting = JsonConvert.DeserializeObject(Of Meeting)(j)
            ' members refers to the same array the loop walks, so the cleared IsRegistred flags
            ' show in the returned members, and a new meeting starts with nobody registered.
            Dim members = firstMeeting.CommCreditorMembers
            For Each commCreditorMember In firstMeeting.CommCreditorMembers
                commCreditorMember.IsRegistred = False
            Next

            If Not currentMeeting Is Nothing Then
                For Each m In firstMeeting.NotifyMembers.AnyMembers
                    m.IsChecked = False
                Next
            End If

            _log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromLastAssemblyCommCreditors")
            Return members
        End Function

        ''' <summary>
        ''' Fills res with members and notification recipients from an earlier meeting of the same
        ''' kind and leaves res untouched when none is found. Worker meetings use the first row.
        ''' Otherwise Builders meetings are scanned for the first one whose MeetingBuilding.Id
        ''' equals res.MeetingBuilding.Id.
        ''' </summary>
        Public Sub SetNotificationFromLastAssembly(manProcId As Guid, meetingType As AssemblyType, ByRef res As Meeting)
            _log.WarnFormat("AssemblyController - начали выполнение GetNotificationFromLastWorkerOrDevelopersAssembly")
            Dim dt As DataTable
            Dim dr2 As Meeting = Nothing
            If meetingType = AssemblyType.Workers Then
                dt = AssemblyBO.GetAssembliesByTypeAndManProcID(manProcId, AssemblyType.Workers)
                If dt.Rows.Count = 0 Then Exit Sub
                dr2 = JsonConvert.DeserializeObject(Of Meeting)(CStr(dt.Rows(0)("json")))
            Else
                dt = AssemblyBO.GetAssembliesByTypeAndManProcID(manProcId, AssemblyType.Builders)
                If dt.Rows.Count = 0 Then Exit Sub
                ' Only a meeting held for the same building counts, and the scan stops at the
                ' first match, so later matching rows are ignored.
                For Each row As DataRow In dt.Rows
                    Dim dr = JsonConvert.DeserializeObject(Of Meeting)(CStr(row("json")))
                    Dim building = dr.MeetingBuilding
                    Dim system = res.MeetingBuilding
                    If building.Id = system.Id Then
                        dr2 = dr
                        Exit For
                    End If
                Next
            End If

            If Not dr2 Is Nothing Then
                ' The copied members get IsRegistred cleared and are assigned to res as the same
                ' array, so registration has to be done again for the new meeting.
                Dim cc = dr2.Members.AnyMembers
                For Each commCreditorMember In cc
                    commCreditorMember.IsRegistred = False
                Next
                res.Members.AnyMembers = cc
                Dim n = dr2.NotifyMembers.AnyMembers
                For Each notifyMember In n
                    notifyMember.IsChecked = False
                Next

                ' Worker meetings build notification recipients from the copied members and merge
                ' them into res by Id, keeping existing entries and appending new unchecked ones.
                ' Example: res notifies A and B, previous members are B and C, result is A, B, C
                ' with res's own B kept. Other types simply take the previous meeting's unchecked
                ' notify list.
                If meetingType = AssemblyType.Workers Then
                    Dim rw = (From c In cc
                              Select ToNotifyMember(c)).ToArray
                    If Not res.NotifyMembers.AnyMembers.Any() Then
                        res.NotifyMembers.AnyMembers = rw
                    Else
                        Dim listNotify = New List(Of NotifyMember)(res.NotifyMembers.AnyMembers)
                        For Each notifyMember In rw
                            If Not listNotify.Any(Function(d) d.Id = notifyMember.Id) Then
                                listNotify.Add(notifyMember)
                            End If
                        Next
                        res.NotifyMembers.AnyMembers = listNotify.ToArray()
                    End If
                Else
                    res.NotifyMembers.AnyMembers = n
                End If


                _log.WarnFormat("AssemblyController - закончили выполнение GetNotificationFromLastWorkerOrDevelopersAssembly")
            End If
        End Sub

        ''' <summary>
        ''' Copies identity, address and passport from a creditor member into an unchecked
        ''' notification entry.
        ''' </summary>
        Public Function ToNotifyMember(member As CreditorMember) As NotifyMember
            Return New NotifyMember() With {.IsChecked = False, .Id = member.Id, .FullName = member.FullName,
                                            .Address = member.Address, .Passport = member.Passport}
        End Function

        ''' <summary>
        ''' Rebuilds committee members from the text of an accepted "election of committee members"
        ''' decision. Meetings are scanned in row order, and the first qualifying question ends the
        ''' search. The decision text after the fixed prefix is split on commas. Each name is split
        ''' on spaces, with the first token taken as LastName, the second as FirstName and the third
        ''' as MiddleName. A member is added only where a candidate head's CandidateName equals the
        ''' trimmed name.
        ''' </summary>
        Public Function GetCommCreditorsFromLastAssembly(meetings As DataTable) As CommCreditorMember()
            Dim lisRes As New List(Of CommCreditorMember)
            _log.WarnFormat("AssemblyController - начали выполнение GetCommCreditorsFromLastAssembly")
            _log.WarnFormat("AssemblyController внутри GetCommCreditorsFromLastAssembly - строк собраний - {0}", meetings.Rows.Count)
            Dim i As Integer = 0
            For Each dr As DataRow In meetings.Rows
                i += 1
                _log.WarnFormat("AssemblyController внутри GetCommCreditorsFromLastAssembly - обработка строки {0}", i)
                Dim a = JsonConvert.DeserializeObject(Of Meeting)(CStr(dr("json")))
                ' Fixed prefix of the accepted decision text. Only its length is used, to cut it
                ' off before splitting the candidate names.
                Dim resco = "Избрать членами комитета кредиторов следующих кандидатов, набравших наибольшее количество голосов: "

                Dim j = 0
                For Each q In a.Questions.MainQuestions
                    j += 1
                    _log.WarnFormat("AssemblyController внутри GetCommCreditorsFromLastAssembly - обработка вопроса {0}", j)
                    ' Both the title and the "not accepted" text are compared exactly and
                    ' case-sensitively, so any wording change makes the question be skipped.
                    If q.Title.Equals("Избрание членов комитета кредиторов") AndAlso
                       Not String.IsNullOrEmpty(q.AcceptedDecision) AndAlso
                       Not q.AcceptedDecision.Equals("Решение не принято") Then

                        Dim voteDecision = q.Vote
                        ' Remove assumes the decision begins with the prefix. A decision shorter
                        ' than the prefix makes String.Remove throw ArgumentOutOfRangeException.
                        ' Example: prefix + "A B C, D E" gives "A B C" and " D E".
                        Dim roesadcolist() = q.AcceptedDecision.Remove(0, resco.Length).Split(","c)

                        For Each s In roesadcolist
                            ' Chr(32) is a space. The part is trimmed first, but double spaces
                            ' inside a name still produce empty tokens that shift the name fields.
                            Dim candIOF() = s.Trim.Split(Chr(32))
                            Dim cname = candIOF(0).TrimStart()
                            Dim cname2 = String.Empty
                            Dim cname3 = String.Empty

                            ' Missing tokens leave the name parts empty. For "D E", LastName is D,
                            ' FirstName is E and MiddleName is empty.
                            If candIOF.Count > 1 Then
                                cname2 = candIOF(1)
                            End If

                            If candIOF.Count > 2 Then
                                cname3 = candIOF(2)
                            End If

                            ' Each matching candidate head adds its own entry with a fresh Guid.
                            ' CreditorName stays empty when the head has none.
                            For Each candidate In voteDecision.CandidateHeads
                                If candidate.CandidateName.Equals(s.Trim()) Then
                                    Dim creditorNAme = String.Empty

                                    If Not String.IsNullOrEmpty(candidate.CreditorName) Then
                                        creditorNAme = candidate.CreditorName
                                    End If

                                    Dim commCreditor As New CommCreditorMember() With {.Id = Guid.NewGuid, .FullName = s.TrimStart,
                                                                                    .FirstName = cname2, .LastName = cname, .MiddleName = cname3,
                                                                                    .CreditorName = creditorNAme, .CanVote = True, .IsChecked = True}
                                    lisRes.Add(commCreditor)
                                End If

                            Next
                        Next
                        _log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromLastAssembly")
                        ' Returns after the first qualifying question even if no candidate head
                        ' matched, so later meetings are not examined in that case.
                        Return lisRes.ToArray()

                    End If
                Next
            Next

            _log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromLastAssembly")
            Return lisRes.ToArray()
        End Function

        ''' <summary>
        ''' Single-select counterpart of SelectNotificationContacts: same lookup and same OK/cancel
        ''' handling, but a different JsonDBFactory builder for the result.
        ''' </summary>
        Public Function SelectNotificationContact() As String
            Dim res As String
            Dim lSetting As New LookupSettings("Выбор контрагента", {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup)
            Dim lForm As New StandartLookup.FormLookup(lSetting)
            Dim dr = lForm.ShowDialog()

            If dr = DialogResult.OK Then
                res = JsonDBFactory.NotificationContactSelectedInLookup(lForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow))
            Else
                res = Nothing
            End If
            lForm.Dispose()
            Return res
        End Function

        ''' <summary>
        ''' Has three outcomes. It returns Nothing for co-creditor entries or a cancelled edit, and
        ''' an empty string when no contact with the member's Id exists. Otherwise it opens the
        ''' contact editor and returns the contact JSON, carrying over the member's checked,
        ''' registered, status and voting flags. member.Id is nullable, and .Value throws when it is
        ''' empty.
        ''' </summary>
        Public Function BuildContactJson(memberJson As String) As String
            Dim res As String
            Dim member = JsonConvert.DeserializeObject(Of CreditorMember)(memberJson)

            If member.ArrayType = "сокредиторы" Then
                res = Nothing
            ElseIf ContactBO.GetById(member.Id.Value, Nothing, Nothing).Contact.Count = 0 Then
                res = ""
            Else
                Dim contactForm As New ContactEditForm(member.Id.Value)
                If contactForm.ShowDialog() = DialogResult.OK Then
                    ' IsNotification is passed as True only when it has a value, that value is
                    ' True and the member is checked. Unchecked members therefore never come back
                    ' flagged for notification.
                    res = JsonDBFactory.ContactByID(member.Id.Value, member.IsChecked, member.IsRegistred,
                                                    CBool(If(member.IsNotification.HasValue, member.IsNotification, False) AndAlso member.IsChecked),
                                                    member.Status, member.CanVote)
                Else
                    res = Nothing
                End If
                contactForm.Dispose()
            End If
            Return res
        End Function

        ''' <summary>
        ''' Looks up the self-regulatory organisation data for the manager in WorkspaceState rather
        ''' than for the debtor.
        ''' </summary>
        Public Function GetSroJson() As String
            _log.WarnFormat("AssemblyController начали выполнение GetSRO")
            Return JsonDBFactory.GetSRO(WorkspaceState.CurrentManagerId)
        End Function

        Public Function GetDebtorHeirJson() As String
            Return JsonDBFactory.GetDebtorHeir(AMAState.DebtorID)
        End Function

        ''' <summary>
        ''' Returns the individual debtor's full name and address. GetDirectorFioAndAddressJson
        ''' returns the same for a company director, and both are keyed by AMAState.DebtorID.
        ''' </summary>
        Public Function GetPhysicFioAndAddressJson() As String
            _log.WarnFormat("AssemblyController начали выполнение GetPhysicFIOAndAddress")
            Return JsonDBFactory.GetPhysicFIOAndAddress(AMAState.DebtorID)
        End Function

        Public Function GetDirectorFioAndAddressJson() As String
            _log.WarnFormat("AssemblyController начали выполнение GetFIODirectorAndAddress")
            Return JsonDBFactory.GetFIODirectorAndAddress(AMAState.DebtorID)
        End Function


        ''' <summary>
        ''' strDtNow must be a JSON date string, including quotes, for DeserializeObject(Of
        ''' DateTime). The controller is rebuilt only when its ManprocId differs from the current
        ''' procedure, so it is reused across calls for one procedure. _creditorMeetingController
        ''' must already be set before the first call, because its ManprocId is read before any
        ''' rebuild.
        ''' </summary>
        Public Function GetVoteMembersJson(strDtNow As String) As String
            _log.WarnFormat("AssemblyController начали выполнение GetCreditorsForMembers")
            Dim dtNw = JsonConvert.DeserializeObject(Of DateTime)(strDtNow)
            If Not _creditorMeetingController.ManprocId = AMAState.ManProcId Then _creditorMeetingController = New CreditorMeetingController(DB.g_Connection, AMAState.IsBuilderDeptor, AMAState.ManProcId, Nothing)
            ' AssemblyID comes from the meeting made current by GetAssemblyJsonById, so calling
            ' this first returns members for whatever meeting is current.
            Return JsonConvert.SerializeObject(_creditorMeetingController.GetVoteMembers(CurrentState.AssemblySourceCache.AssemblyID, dtNw))
        End Function

        ''' <summary>
        ''' Same controller reuse and date handling as GetVoteMembersJson, but members are grouped
        ''' by claims.
        ''' </summary>
        Public Function GetGroupVoteMembersJson(strDtNow As String) As String
            _log.WarnFormat("AssemblyController начали выполнение GetGroupClaimsForMembers")
            Dim dtNw = JsonConvert.DeserializeObject(Of DateTime)(strDtNow)
            If Not _creditorMeetingController.ManprocId = AMAState.ManProcId Then _creditorMeetingController = New CreditorMeetingController(DB.g_Connection, AMAState.IsBuilderDeptor, AMAState.ManProcId, Nothing)
            Return JsonConvert.SerializeObject(_creditorMeetingController.GetGroupVoteMembers(CurrentState.AssemblySourceCache.AssemblyID, dtNw))
        End Function

        ''' <summary>
        ''' Goes straight to JsonDBFactory without the cached controller. sonDoc is passed through
        ''' together with the current procedure and the date.
        ''' </summary>
        Public Function GetBuilderGroupClaimsJson(strDtNow As String, sonDoc As Guid) As String
            _log.WarnFormat("AssemblyController начали выполнение GetGroupClaimsBuildersCreditorsForMembers")
            Dim dtNw = JsonConvert.DeserializeObject(Of DateTime)(strDtNow)
            Return JsonDBFactory.GetGroupClaimsBuildersCreditorsForMembers(AMAState.ManProcId, sonDoc, dtNw)
        End Function

        ''' <summary>
        ''' Same controller reuse pattern, returning the creditors to notify for the current meeting
        ''' as of the given date.
        ''' </summary>
        Public Function GetNotificationMembersJson(strDtNow As String) As String
            _log.WarnFormat("AssemblyController начали выполнение GetCreditorsForNotification")
            Dim dtNw = JsonConvert.DeserializeObject(Of DateTime)(strDtNow)
            If Not _creditorMeetingController.ManprocId = AMAState.ManProcId Then _creditorMeetingController = New CreditorMeetingController(DB.g_Connection, AMAState.IsBuilderDeptor, AMAState.ManProcId, Nothing)
            Return JsonConvert.SerializeObject(_creditorMeetingController.GetNotificationMembers(CurrentState.AssemblySourceCache.AssemblyID, dtNw))
        End Function

        ''' <summary>
        ''' Worker recipients are looked up by debtor rather than by procedure or meeting.
        ''' </summary>
        Public Function GetWorkersNotificationJson(strDtNow As String) As String
            _log.WarnFormat("AssemblyController начали выполнение GetWorkersForNotification")
            Dim dtNw = JsonConvert.DeserializeObject(Of DateTime)(strDtNow)
            Return JsonDBFactory.GetWorkersForNotification(AMAState.DebtorID, dtNw)
        End Function

    End Class

End Namespace
