' Fills the report parameter cache of the action document form and starts document generation for
' the selected template. GenerateReportParameters first checks the procedure's license state. It
' then picks one path by the template id and by which recipient list in _generationContext has
' entries: notify entries, creditors and members, debtor debts, workers, contacts, agenda items,
' item groups, bulletins or a plain template. Each path writes values into column 5 of the Props
' rows, matched by the dataname held in column 2, either on the shared paramCache or on
' per-recipient copies, and then calls GenerateDocument, GenerateDocumentsForContacts or a package
' generator. Paths that put whole lists into the shared cache write a summary value back
' afterwards, 'список' or the single recipient, and the action report text is rebuilt at the end
' unless the action is marked done.
Imports System.Web.Script.Serialization
Imports GARTARO.Domain.DebtorDebt
Imports GARTARO.NameDeclension.Core.MorpherDeclension
Imports OBVEVO.Analytics.BO
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.AssemblyBO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.ManagerProcedureDS
Imports OBVEVO.Domain.CreditorMeetings
Imports OBVEVO.Domain.CreditorMeetings.Document
Imports OBVEVO.Domain.Deals
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports Slepov.Russian.Morpher

Namespace CreditorClaims
Partial Public Class ActionDocumentForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes every value it needs into the Props table of _generationContext.paramCache before
    ''' handing off to the generators. The If/ElseIf chain is ordered: the four fixed template ids
    ''' come first, then creditor lists (arCIds or arCCIds), debtor debts (arDIds), workers
    ''' (arWIds), contacts (arUSIds), agenda items (arAIIds), item groups (arIGIds), and finally
    ''' per-template handling. Only one branch runs per call, so entries in a later list are ignored
    ''' whenever an earlier one has entries.
    ''' </summary>
    Private Sub GenerateReportParameters()

        ' dtDoc is the document timestamp; the per-recipient loops below shift it by whole seconds
        ' so documents made in one call get distinct times, while paths that produce a single
        ' document use this value unchanged.
        Dim dtDoc As DateTime = Date.Now

        Dim itemId As Guid = _state.StateT.CurrentItemT.Id
        Dim alAgendaIds As Guid() = GetDocumentTypeIds()
        ' The license check applies only when the current item is one of the ids from
        ' GetDocumentTypeIds. A warning state shows a message and generation goes on; any other
        ' non-OK state shows the read-only dialog and leaves the method before any parameter is
        ' written, so the action report at the end is not rebuilt either.
        Dim procedureState As ItemState = LicenseManager.GetProcedureState(_managerProcedureId)
        If procedureState <> ItemState.OKState AndAlso alAgendaIds.Contains(_state.StateT.CurrentItemT.Id) Then
            If procedureState = ItemState.WarningState Then
                Alert.Warning(Me, Settings.Instance.ProcedureWarningOnlyMessage)
            Else
                ProcedureReadonlyDialog.ShowProcedureMessageOwned(Me)
                Exit Sub
            End If
        End If

        ' For these four template ids the notify entries in arAIds decide the output, whatever the
        ' other recipient lists in _generationContext contain.
        If itemId = Util.ConvertLongToGuid(110) OrElse
          itemId = Util.ConvertLongToGuid(111) OrElse
          itemId = Util.ConvertLongToGuid(112) OrElse
          itemId = Util.ConvertLongToGuid(495) Then
            ' With no notify entries, one document is made from the cache as it stands.
            If _generationContext.arAIds.Count = 0 Then
                GenerateDocument(itemId, dtDoc, "", "", False, Nothing, False, False)
            Else
                Dim count As Integer = 0
                ' Each arAIds entry is an object array whose item 0 goes to notify_list.name and
                ' item 1 to notify_list.address. These values are written into the shared cache,
                ' not a copy, so each GenerateDocument call sees the entry of its own iteration
                ' and the last entry's values remain once the loop ends.
                For Each row As Object() In _generationContext.arAIds
                    Dim backPressed As Boolean = False
                    count += 1
                    ' Example: three entries get the current time plus 1, 2 and 3 seconds, so
                    ' their documents never share a timestamp.
                    dtDoc = Date.Now.AddSeconds(count)
                    For Each item As DataRow In _generationContext.paramCache.Props.Rows
                        If CStr(item(2)) = "notify_list.name" Then
                            item(5) = CType(row(0), String)
                        End If
                        If CStr(item(2)) = "notify_list.address" Then
                            item(5) = CType(row(1), String)
                        End If
                    Next
                    If count = 1 OrElse Not backPressed Then
                        GenerateDocument(itemId, dtDoc, "", "", False, Nothing, False, False)
                    End If

                Next
                ' With two or more entries the shared name and address rows are replaced by
                ' 'список' so the grid shows a list marker; with exactly one entry that entry's
                ' own values stay in the cache.
                If _generationContext.arAIds.Count > 1 Then
                    For Each item As DataRow In _generationContext.paramCache.Props.Rows
                        If CStr(item(2)) = "notify_list.name" Then
                            item(5) = "список"
                        End If
                        If CStr(item(2)) = "notify_list.address" Then
                            item(5) = "список"
                        End If
                    Next
                End If
            End If
        ElseIf (_generationContext.arCIds.Count > 0) OrElse (_generationContext.arCCIds.Count > 0) Then
            ' The suffix comes from the dataname of the grid row at creditorRowNumber. Every
            ' creditor test below looks for a key plus this suffix as a substring of the
            ' lower-cased dataname, so only rows of that numbered creditor block are filled.
            Dim creditorSuffix As String = ExtractNumberSuffix(CStr(ctlParamGrid.Grid.DataRows(_generationContext.creditorRowNumber).Cells("dataname").Value))
            Dim alNames As New ArrayList
            Dim alCache As New ArrayList
            ' Print members in arCCIds are handled first, so their tables precede those of arCIds
            ' in alNames and alCache and their documents come first in the shared generation call
            ' below.
            For Each printMemberInfo As PrintMemberInfo In _generationContext.arCCIds
                Dim strName As String = String.Empty
                ' Each member works on its own copy of the parameter cache; writing row(5) here
                ' never touches the shared cache or another member's copy.
                Dim ic As InternalDS = CType(_generationContext.paramCache.Copy, InternalDS)
                For Each row As DataRow In ic.Props.Rows
                    Dim dataName As String = CStr(row(2)).ToLower()
                    Dim prefix As String = dataName.Split("."c)(0)
                    Dim isCreditor As Boolean = prefix = "creditor"
                    Dim isAllCreditor As Boolean = prefix = "allcreditor"
                    Dim isDeptorCreditor As Boolean = prefix = "deptorcreditor"
                    If isCreditor OrElse isAllCreditor OrElse isDeptorCreditor Then
                        ' The order of these tests matters because matching is by substring: with
                        ' suffix 1, 'creditor.rpname1' also contains 'name1', so rpname must be
                        ' tested before name or the genitive form would be replaced by the plain
                        ' name. The ElseIf chain stops at the first key that matches.
                        If dataName.IndexOf("rpname" & creditorSuffix) > -1 Then
                            row(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(printMemberInfo.FullName, Padezh.Genitive)
                        ElseIf dataName.IndexOf("name" & creditorSuffix) > -1 Then
                            row(5) = printMemberInfo.FullName
                        ElseIf dataName.IndexOf("address" & creditorSuffix) > -1 Then
                            row(5) = printMemberInfo.Address
                        ElseIf dataName.IndexOf("is_vote" & creditorSuffix) > -1 Then
                            ' Only members whose TypeName is 'наследники' get is_vote forced to
                            ' False; for any other member the is_vote value already in the cache
                            ' is left as it was.
                            If printMemberInfo IsNot Nothing AndAlso printMemberInfo.TypeName = "наследники" Then
                                row(5) = False
                            End If
                        End If
                    End If
                Next
                alNames.Add(strName)
                ' The whole DataSet is copied and its table with the Props name is taken, so each
                ' cached table is a separate object that later changes to ic do not reach.
                Dim ds2 As DataSet = ic.Props.DataSet.Copy
                alCache.Add(ds2.Tables(ic.Props.TableName))
            Next

            ' The manager procedure row is read once and reused for the assembly lookup, the
            ' comparison against rosreestr_id and the court comparison by contact_id further down.
            Dim mpr As ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_managerProcedureId).ManagerProcedure(0)
            Dim participantList As New List(Of AssemblyParticipant)
            Dim canVoteByPawn As Boolean = False
            ' The assembly participants and the pawn-creditor flag are loaded only for these two
            ' document ids and only when the procedure has a non-empty assembly_id. In every other
            ' case participantList stays empty and canVoteByPawn stays False, so the participant
            ' filtering of is_vote below is skipped.
            If DocumentId.Equals(Util.ConvertLongToGuid(477)) OrElse
                DocumentId.Equals(Util.ConvertLongToGuid(427)) Then
                If Not mpr.Isassembly_idNull Then
                    Dim aId As Guid = mpr.assembly_id
                    If Not aId.Equals(Guid.Empty) Then
                        Dim [assembly] As New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(mpr.assembly_id)
                        participantList = [assembly].AssemblyParticipantNotRegisteredList
                        canVoteByPawn = [assembly].ЕстьВопросыДляЗалоговыхКредиторов()
                    End If
                End If
            End If
            ' Each id in arCIds is looked up first as an assembly representative and, when no
            ' representative row exists, as a contact; either way the result is one filled copy of
            ' the cache plus one name added to the two lists.
            For Each cId As Object In _generationContext.arCIds
                Dim aCntrCnst As Guid = CType(cId, Guid)
                Dim sName As String = String.Empty
                ' The offset is the position of the id in arCIds, so the first id keeps the
                ' current time and the second gets one second more.
                dtDoc = Date.Now.AddSeconds(_generationContext.arCIds.IndexOf(cId))
                ' Committing pending edits on the shared cache before copying makes every copy
                ' start with its rows in the Unchanged state.
                _generationContext.paramCache.Props.DataSet.AcceptChanges()
                Dim ic As InternalDS = CType(_generationContext.paramCache.Copy, InternalDS)

                ' A representative record takes priority: name and address come from it, with '—'
                ' when the column is null, demandedsum is '0' for creditor rows, and is_vote is
                ' False. Each Continue For stops at the first key that matches, so a row is
                ' written at most once.
                Dim arrrDS As AssemblyRepresentativeDS = AssemblyRepresentativeBO.GetByID(aCntrCnst)
                If arrrDS.AssemblyRepresentative.Count > 0 Then
                    Dim arrrDR As AssemblyRepresentativeDS.AssemblyRepresentativeRow = arrrDS.AssemblyRepresentative(0)
                    For Each row As DataRow In ic.Props.Rows
                        Dim dataName As String = CStr(row(2)).ToLower()
                        Dim prefix As String = dataName.Split("."c)(0)
                        If prefix = "creditor" OrElse prefix = "deptorcreditor" Then
                            If dataName.IndexOf("name" & creditorSuffix) > -1 Then
                                If arrrDR IsNot Nothing AndAlso Not arrrDR.IsnameNull Then
                                    sName = arrrDR.name
                                    row(5) = sName
                                Else
                                    row(5) = "—"
                                End If
                                Continue For
                            End If
                        End If
                        If prefix = "creditor" OrElse prefix = "deptorcreditor" Then
                            If dataName.IndexOf("address" & creditorSuffix) > -1 Then
                                If arrrDR IsNot Nothing AndAlso Not arrrDR.IsaddressNull Then
                                    row(5) = arrrDR.address
                                Else
                                    row(5) = "—"
                                End If
                                Continue For
                            End If
                        End If
                        If prefix = "creditor" Then
                            If dataName.IndexOf("demandedsum" & creditorSuffix) > -1 Then
                                row(5) = "0"
                                Continue For
                            End If
                        End If
                        ' This test has no prefix condition, so an is_vote row of any block that
                        ' carries the creditor suffix is set to False for a representative.
                        If dataName.IndexOf("is_vote" & creditorSuffix) > -1 Then
                            row(5) = False
                            Continue For
                        End If
                    Next
                Else
                    ' Here the id is treated as a contact id; the loop reads the first Contact row
                    ' of this id and the first Deptor row of ObjectId, so it expects both to
                    ' exist.
                    Dim contactData As ContactDS = ContactBO.GetById(aCntrCnst, Nothing)
                    For Each row As DataRow In ic.Props.Rows
                        Dim contact As ContactDS.ContactRow
                        Dim dataName As String = CType(row(2), String).ToLower()
                        Dim prefix As String = dataName.Split("."c)(0)
                        Dim isCreditor As Boolean = prefix = "creditor"
                        Dim isAllCreditor As Boolean = prefix = "allcreditor"
                        Dim isDeptorCreditor As Boolean = prefix = "deptorcreditor"
                        Dim deptorRow As DeptorDS.DeptorRow = DeptorBO.GetById(ObjectId).Deptor(0)
                        contact = contactData.Contact(0)
                        If isCreditor OrElse isAllCreditor OrElse isDeptorCreditor Then
                            ' name_or_director.dpname gives the dative form: a person's full name
                            ' is declined directly, while an organization gets 'Руководителю'
                            ' followed by its name in the genitive. It is tested before rpname and
                            ' name because its key also contains 'name' plus the suffix.
                            If dataName.IndexOf("name_or_director.dpname" & creditorSuffix) > -1 Then
                                sName = ContactBO.GetFullName(contact)
                                If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                                    row(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(sName, Padezh.Dative)
                                Else
                                    row(5) = "Руководителю " & GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(sName, Padezh.Genitive)
                                End If
                            ElseIf dataName.IndexOf("rpname" & creditorSuffix) > -1 Then
                                sName = ContactBO.GetFullName(contact)
                                row(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(sName, Padezh.Genitive)
                            ElseIf dataName.IndexOf("name" & creditorSuffix) > -1 Then
                                If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                                    sName = ContactBO.GetFullName(contact)
                                Else
                                    sName = If(String.IsNullOrEmpty(contact.shortname), contact.lastname, contact.shortname)
                                End If
                                row(5) = sName
                            ElseIf dataName.IndexOf("address" & creditorSuffix) > -1 Then
                                ' The contact counts as the debtor when it is a natural person,
                                ' the debtor is physical, the full name with double spaces
                                ' collapsed equals the debtor's fullname and the INNs are equal.
                                ' That contact gets the contact address first with the post
                                ' address as fallback; any other contact gets the post address
                                ' first with the contact address as fallback.
                                If contact.ContactTypeName = "Физическое лицо" AndAlso DeptorBO.IsPhysical(deptorRow) AndAlso
                    contact.ContactFullName.Replace("  ", " ") = deptorRow.fullname AndAlso
                      contact.inn = deptorRow.inn Then
                                    row(5) = ContactBO.GetContactAddress(aCntrCnst)
                                    If row(5).ToString() = String.Empty Then
                                        row(5) = ContactBO.GetContactPostAddress(aCntrCnst)
                                    End If
                                Else
                                    row(5) = ContactBO.GetContactPostAddress(aCntrCnst)
                                    If row(5).ToString() = String.Empty Then
                                        row(5) = ContactBO.GetContactAddress(aCntrCnst)
                                    End If
                                End If
                            ElseIf dataName.IndexOf("is_vote" & creditorSuffix) > -1 Then
                                ' For a natural person, is_vote is False only when the contact
                                ' matches the debtor by the name from GetDeptorName and by INN;
                                ' any other person starts as a voter and may then lose the right
                                ' through the participant check.
                                If (contact.ContactTypeName = "Физическое лицо" AndAlso DeptorBO.IsPhysical(deptorRow)) Then
                                    Dim debtorName = DeptorBO.GetDeptorName(ObjectId, Nothing, Nothing)
                                    Dim deptorInn = deptorRow.inn
                                    If (contact.ContactFullName.Replace("  ", " ") = debtorName AndAlso
                                      contact.inn = deptorInn) Then
                                        row(5) = False
                                    Else
                                        row(5) = True
                                    End If
                                    ' When an assembly participant list is loaded, a contact that
                                    ' could vote keeps the right only if it matches a participant
                                    ' by its full name.
                                    If row(5) = True AndAlso participantList.Count > 0 Then
                                        Dim participantItem As AssemblyParticipant =
                                            participantList.FirstOrDefault(Function(item) item.Name = contact.ContactFullName)
                                        If participantItem Is Nothing Then
                                            row(5) = False
                                        Else
                                            ' The top procedure is the parent returned by
                                            ' DefineParentId, or the procedure itself when there
                                            ' is no parent, and only that id is compared with the
                                            ' debt restructuring type.
                                            Dim topProcedureId As Guid = ManagerProcedureBO.DefineParentId(_procedureId)
                                            If topProcedureId.Equals(Guid.Empty) Then
                                                topProcedureId = _procedureId
                                            End If
                                            ' Under debt restructuring a participant votes when it
                                            ' has neither a claim sum nor a pawn claim sum and
                                            ' VoteNotAllClaims is False, or when CanVote is set.
                                            ' Otherwise it votes with a positive claim sum, with
                                            ' CanVote, or when the assembly has questions for pawn
                                            ' creditors. Example: ClaimSum 0, CanVote False and
                                            ' canVoteByPawn True gives True outside restructuring.
                                            If topProcedureId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then
                                                row(5) = (participantItem.ClaimSum = 0 AndAlso participantItem.ClaimPawnSum = 0 AndAlso Not participantItem.VoteNotAllClaims) _
                                                                OrElse participantItem.CanVote
                                            Else
                                                row(5) = participantItem.ClaimSum > 0 OrElse participantItem.CanVote OrElse canVoteByPawn
                                            End If
                                        End If

                                    End If
                                Else
                                    ' An organization loses the vote when its type is
                                    ' 'Саморегулируемая организация' or 'Суд', or when it matches
                                    ' the procedure's rosreestr_id; if that column is null, a
                                    ' lower-cased full name containing 'росреестр' is used instead
                                    ' of the id.
                                    Dim isOrgIsCourt As Boolean
                                    If mpr.Isrosreestr_idNull() Then
                                        isOrgIsCourt = contact.ContactFullName.ToLower().IndexOf("росреестр") > -1
                                    Else
                                        Dim ResTypesSearch As Guid = contact.contact_id
                                        isOrgIsCourt = ResTypesSearch.Equals(mpr.rosreestr_id)
                                    End If
                                    row(5) = IIf(contact.ContactTypeName = "Саморегулируемая организация" OrElse contact.ContactTypeName = "Суд" OrElse isOrgIsCourt, False, True)
                                    ' Organizations that remain voters pass through the same
                                    ' participant check as persons, with the same restructuring
                                    ' rule and the same pawn fallback.
                                    If row(5) = True AndAlso participantList.Count > 0 Then
                                        Dim participantItem As AssemblyParticipant =
                                            participantList.FirstOrDefault(Function(item) item.Name = contact.ContactFullName)
                                        If participantItem Is Nothing Then
                                            row(5) = False
                                        Else
                                            Dim topProcedureId As Guid = ManagerProcedureBO.DefineParentId(_procedureId)
                                            If topProcedureId.Equals(Guid.Empty) Then
                                                topProcedureId = _procedureId
                                            End If
                                            If topProcedureId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then
                                                row(5) = (participantItem.ClaimSum = 0 AndAlso participantItem.ClaimPawnSum = 0 AndAlso Not participantItem.VoteNotAllClaims) _
                                                                OrElse participantItem.CanVote
                                            Else
                                                row(5) = participantItem.ClaimSum > 0 OrElse participantItem.CanVote OrElse canVoteByPawn
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf (isCreditor OrElse isAllCreditor) AndAlso dataName.IndexOf("demandedsum" & creditorSuffix) > -1 Then
                                ' demandedsum is filled from the generator for creditor and
                                ' allcreditor rows, and claims only for creditor rows;
                                ' deptorcreditor rows receive neither.
                                row(5) = _generator.GetCreditorDemand(aCntrCnst)
                            ElseIf dataName.IndexOf("is_court" & creditorSuffix) > -1 Then
                                ' is_court is True only for a contact of type 'Суд' whose full
                                ' name equals that of the contact referenced by the procedure's
                                ' contact_id; every other contact gets False.
                                If contact.ContactTypeName = "Суд" Then
                                    Dim st As String = ContactBO.GetById(mpr.contact_id, Nothing).Contact(0).ContactFullName
                                    row(5) = IIf(contact.ContactFullName.Equals(st), True, False)
                                Else
                                    row(5) = False
                                End If
                            ElseIf isCreditor AndAlso dataName.IndexOf("claims" & creditorSuffix) > -1 Then
                                row(5) = _generator.GetCreditorClaims(aCntrCnst)
                            End If
                        End If
                    Next
                End If
                ' sName holds the last name written while scanning the rows, or the empty string
                ' when no name key matched. Name and copied table are added together, so indexes
                ' in alNames and alCache stay paired.
                alNames.Add(sName)
                Dim ds As DataSet = ic.Props.DataSet.Copy
                alCache.Add(ds.Tables(ic.Props.TableName))
            Next

            ' All creditor documents are made in one call; dtDoc here is the timestamp of the last
            ' arCIds id, or the time set at the start when that list is empty.
            GenerateDocumentsForContacts(itemId, dtDoc, alNames, alCache, False, False, False, HasMailOutRowInGrid())
        ElseIf _generationContext.arDIds.Count > 0 Then
            ' For items in this group one document is made from the shared cache with the manager
            ' signature option, and the per-debt processing is skipped.
            If IsCurrentItemInGroupEight() Then
                GenerateDocument(itemId, dtDoc, "", "", False, Nothing, False, cbAddManagerSign.Checked)
                Exit Sub
            End If
            ' The debtor suffix works like the creditor suffix: rows are matched by key plus
            ' suffix inside the lower-cased dataname, taken from the grid row at deptorRowNumber.
            Dim debtorSuffix As String = ExtractNumberSuffix(CStr(ctlParamGrid.Grid.DataRows(_generationContext.deptorRowNumber).Cells("dataname").Value))
            Dim alNames As New ArrayList
            Dim alCache As New ArrayList
            For Each dId As Object In _generationContext.arDIds
                Dim debtorDebtsId As Guid = CType(dId, Guid)
                ' Each debt shifts the timestamp by its position in arDIds, so the first debt
                ' keeps the current time.
                dtDoc = Date.Now.AddSeconds(_generationContext.arDIds.IndexOf(debtorDebtsId))
                Dim dsd As DeptorsDebtDS = DeptorDebtsBO.GetByID(debtorDebtsId, Nothing)
                ' Like the creditor branch, each debt works on its own copy of the parameter
                ' cache, so values set for one debt never reach the next or the shared cache.
                Dim ic As InternalDS = CType(_generationContext.paramCache.Copy, InternalDS)
                Dim debitorName As String = String.Empty
                For Each row As DataRow In ic.Props.Rows
                    Dim dataName As String = CType(row(2), String).ToLower()
                    Dim prefix As String = dataName.Split("."c)(0)
                    ' Only rows with the 'debitor' prefix are filled, always from the first
                    ' DeptorsDebt row of the loaded debt.
                    If prefix = "debitor" Then
                        Dim dr As DeptorsDebtDS.DeptorsDebtRow = dsd.DeptorsDebt(0)
                        If dataName.IndexOf("name" & debtorSuffix) > -1 Then
                            Try
                                debitorName = dr.DebitorName
                                ' The analyzer decides whether the debtor name is a personal full
                                ' name and, through РодЧисло being nonzero, which gender flag to
                                ' pass. Full names go through ExclusionWordsName.GetFIOToPadezh,
                                ' any other text through the general declension; with no analysis
                                ' result both flags stay False.
                                Dim m As IСклоняемое = New Склонятель().Проанализировать(debitorName)
                                Dim isPersonFNO As Boolean = False
                                Dim isFemaleFNO As Boolean = False

                                If m IsNot Nothing Then
                                    isPersonFNO = m.ЯвляетсяФИО
                                    isFemaleFNO = m.РодЧисло <> 0
                                End If

                                ' These variants are tested only for rows that already passed the
                                ' 'name' plus suffix test above; a row matching none of them gets
                                ' the name without declension.
                                If dataName.IndexOf("name_tv_p" & debtorSuffix) > -1 Then
                                    row(5) = CStr(IIf(isPersonFNO, ExclusionWordsName.GetFIOToPadezh(debitorName, Padezh.Ablative, isFemaleFNO), GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(debitorName, Padezh.Ablative)))
                                ElseIf dataName.IndexOf("name_r_p" & debtorSuffix) > -1 Then
                                    row(5) = CStr(IIf(isPersonFNO, ExclusionWordsName.GetFIOToPadezh(debitorName, Padezh.Genitive, isFemaleFNO), GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(debitorName, Padezh.Genitive)))
                                ElseIf dataName.IndexOf("name_dat_p" & debtorSuffix) > -1 Then
                                    row(5) = CStr(IIf(isPersonFNO, ExclusionWordsName.GetFIOToPadezh(debitorName, Padezh.Dative, isFemaleFNO), GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(debitorName, Padezh.Dative)))
                                ElseIf dataName.IndexOf("name_v_p" & debtorSuffix) > -1 Then
                                    row(5) = CStr(IIf(isPersonFNO, ExclusionWordsName.GetFIOToPadezh(debitorName, Padezh.PrepositionalNoPreposition, isFemaleFNO), GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(debitorName, Padezh.PrepositionalNoPreposition)))
                                Else
                                    row(5) = debitorName
                                End If
                            Catch ex As Exception
                                ' A failure while reading or declining the name shows the error,
                                ' restores the default cursor and leaves the whole method, so no
                                ' document is made for any debt of this batch and the action
                                ' report is not rebuilt.
                                Alert.ShowErrorBox(ex)
                                Cursor = Cursors.Default
                                Exit Sub
                            End Try
                        ElseIf dataName.IndexOf("inn" & debtorSuffix) > -1 Then
                            If (Not dr.IsinnNull()) Then
                                row(5) = dr.inn
                            End If
                        ElseIf dataName.IndexOf("ogrn" & debtorSuffix) > -1 Then
                            If (Not dr.Isdebitor_ogrnNull) Then
                                row(5) = dr.debitor_ogrn
                            End If
                        ElseIf dataName.IndexOf("address" & debtorSuffix) > -1 Then
                            row(5) = dr.DebitorAddress
                        ElseIf dataName.IndexOf("sum" & debtorSuffix) > -1 Then
                            ' Every key containing 'sum' plus the suffix first gets the full Summ;
                            ' current_sum then replaces it with Summ minus each of ExactSumm,
                            ' sum_repaid_debtor and sum_debited that is not null. Example: 1000
                            ' with 200, 100 and 50 gives 650.
                            row(5) = dr.Summ
                            If dataName.IndexOf("current_sum" & debtorSuffix) > -1 Then
                                Dim d1 = dr.Summ
                                If Not dr.IsExactSummNull() Then
                                    d1 = d1 - dr.ExactSumm
                                End If
                                If Not dr.Issum_repaid_debtorNull Then
                                    d1 = d1 - dr.sum_repaid_debtor
                                End If
                                If Not dr.Issum_debitedNull Then
                                    d1 = d1 - dr.sum_debited
                                End If
                                row(5) = d1
                            End If
                        ElseIf dataName.IndexOf("document_reason" & debtorSuffix) > -1 Then
                            If Not dr.Isdebt_document_reasonNull() Then
                                ' document_reason rows get the raw text, and the r_p, dat_p and
                                ' tv_p variants replace it with the genitive, dative or ablative
                                ' form; a null column leaves the cached value unchanged.
                                row(5) = dr.debt_document_reason
                                If dataName.IndexOf("document_reason_r_p" & debtorSuffix) > -1 Then
                                    row(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(dr.debt_document_reason, Padezh.Genitive)
                                ElseIf dataName.IndexOf("document_reason_dat_p" & debtorSuffix) > -1 Then
                                    row(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(dr.debt_document_reason, Padezh.Dative)
                                ElseIf dataName.IndexOf("document_reason_tv_p" & debtorSuffix) > -1 Then
                                    row(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(dr.debt_document_reason, Padezh.Ablative)
                                End If
                            End If
                        ElseIf dataName.IndexOf("number_reason" & debtorSuffix) > -1 Then
                            If Not dr.Isdebt_number_reasonNull Then
                                row(5) = dr.debt_number_reason
                            End If
                        ElseIf dataName.IndexOf("date_reason" & debtorSuffix) > -1 Then
                            If Not dr.Isdebt_date_reasonNull() Then
                                row(5) = dr.debt_date_reason.ToShortDateString & " г."
                            End If
                        ElseIf dataName.IndexOf("pretenzion_date" & debtorSuffix) > -1 Then
                            If Not dr.Isdebt_pretenzionNull Then
                                ' Several debt columns hold JSON, each deserialized with
                                ' JavaScriptSerializer at the point of use, and dates are written
                                ' with ' г.' appended. A null column or an empty field leaves the
                                ' cached value unchanged.
                                Dim pretenzion As DebtPretenzionInfoData = New JavaScriptSerializer().Deserialize(Of DebtPretenzionInfoData)(dr.debt_pretenzion)
                                If Not String.IsNullOrEmpty(pretenzion.SendDate) Then
                                    row(5) = pretenzion.SendDate & " г."
                                End If
                            End If
                        ElseIf dataName.IndexOf("series_and_number_executive_doc" & debtorSuffix) > -1 Then
                            If Not dr.Isdebt_executive_documentsNull Then
                                Dim docNumber As String = String.Empty

                                ' Series and number are joined with a space before the number, so
                                ' an empty series with number 123 gives ' 123', and both empty
                                ' give an empty string.
                                Dim executiveDoc As DebtExecutiveDocumentsData =
                                New JavaScriptSerializer().Deserialize(Of DebtExecutiveDocumentsData)(dr.debt_executive_documents)
                                If Not executiveDoc.DocSeries.Equals(String.Empty) Then
                                    docNumber &= executiveDoc.DocSeries
                                End If
                                If Not executiveDoc.DocNumber.Equals(String.Empty) Then
                                    docNumber &= " " & executiveDoc.DocNumber
                                End If
                                row(5) = docNumber
                            End If
                        ElseIf dataName.IndexOf("dateexecutive_doc" & debtorSuffix) > -1 Then
                            If Not dr.Isdebt_executive_documentsNull Then
                                Dim docDate As String = String.Empty
                                Dim executiveDoc As DebtExecutiveDocumentsData =
                                New JavaScriptSerializer().Deserialize(Of DebtExecutiveDocumentsData)(dr.debt_executive_documents)
                                If Not executiveDoc.DocDate.Equals(String.Empty) Then
                                    row(5) = executiveDoc.DocDate & " г."
                                End If
                            End If
                        ElseIf dataName.IndexOf("case_number" & debtorSuffix) > -1 Then
                            ' collection_case_number takes the case number from the court data;
                            ' any other case_number row takes it from the debtor's bankruptcy
                            ' data.
                            If dataName.IndexOf("collection_case_number" & debtorSuffix) > -1 Then
                                If Not dr.Isdebt_courtNull Then
                                    Dim court As DebtCourtData = New JavaScriptSerializer().Deserialize(Of DebtCourtData)(dr.debt_court)
                                    If Not court.CaseNumber.Equals(String.Empty) Then
                                        row(5) = court.CaseNumber
                                    End If
                                End If
                            Else
                                If Not dr.Isdebtor_bankruptcyNull Then
                                    Dim debtor_bankruptcy As DebitorBankruptcyData = New JavaScriptSerializer().Deserialize(Of DebitorBankruptcyData)(dr.debtor_bankruptcy)
                                    If Not debtor_bankruptcy.CaseNumber.Equals(String.Empty) Then
                                        row(5) = debtor_bankruptcy.CaseNumber
                                    End If
                                End If
                            End If
                        ElseIf dataName.IndexOf("collection_case_court" & debtorSuffix) > -1 Then
                            If Not dr.Isdebt_courtNull Then
                                Dim court As DebtCourtData = New JavaScriptSerializer().Deserialize(Of DebtCourtData)(dr.debt_court)
                                If Not court.CourtTitle.Equals(String.Empty) Then
                                    row(5) = court.CourtTitle
                                End If
                                ' The court title is written first and then replaced by the
                                ' ablative form for _tvor keys or the genitive form for _rod keys.
                                If dataName.IndexOf("collection_case_court_tvor" & debtorSuffix) > -1 Then
                                    If Not court.CourtTitle.Equals(String.Empty) Then
                                        row(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(court.CourtTitle, Padezh.Ablative)
                                    End If
                                ElseIf dataName.IndexOf("collection_case_court_rod" & debtorSuffix) > -1 Then
                                    If Not court.CourtTitle.Equals(String.Empty) Then
                                        row(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(court.CourtTitle, Padezh.Genitive)
                                    End If
                                End If
                            End If
                        ElseIf dataName.IndexOf("date_of_action" & debtorSuffix) > -1 Then
                            If Not dr.Isdebt_courtNull Then
                                Dim court As DebtCourtData = New JavaScriptSerializer().Deserialize(Of DebtCourtData)(dr.debt_court)
                                If Not court.SendDate.Equals(String.Empty) Then
                                    row(5) = court.SendDate & " г."
                                End If
                            End If
                        ElseIf dataName.IndexOf("fio_of_bailiff") > -1 Then
                            ' The bailiff keys, like the enforcement proceedings keys below, are
                            ' matched without the debtor suffix, so they fill such rows whatever
                            ' block number they carry.
                            If Not dr.Isdebt_executive_documentsNull Then
                                Dim exDoc As DebtExecutiveDocumentsData = New JavaScriptSerializer().Deserialize(Of DebtExecutiveDocumentsData)(dr.debt_executive_documents)
                                If Not String.IsNullOrEmpty(exDoc.NameOfTheBailiff) Then
                                    row(5) = exDoc.NameOfTheBailiff
                                End If

                                ' The r_p and d_p variants decline the bailiff's name as a
                                ' personal full name, with the gender flag taken from the
                                ' analyzer; an empty name leaves the row as it was.
                                Dim isRod As Boolean = (dataName.IndexOf("fio_of_bailiff_r_p") > -1)
                                Dim isDat As Boolean = (dataName.IndexOf("fio_of_bailiff_d_p") > -1)

                                If isRod OrElse isDat Then
                                    Dim m As IСклоняемое = New Склонятель().Проанализировать(exDoc.NameOfTheBailiff)
                                    Dim isPersonFNO As Boolean = False
                                    Dim isFemaleFNO As Boolean = False

                                    If m IsNot Nothing Then
                                        isPersonFNO = m.ЯвляетсяФИО
                                        isFemaleFNO = m.РодЧисло <> 0
                                    End If

                                    If isRod Then
                                        If Not String.IsNullOrEmpty(exDoc.NameOfTheBailiff) Then
                                            row(5) = ExclusionWordsName.GetFIOToPadezh(exDoc.NameOfTheBailiff, Padezh.Genitive, isFemaleFNO)
                                        End If
                                    ElseIf isDat Then
                                        If Not String.IsNullOrEmpty(exDoc.NameOfTheBailiff) Then
                                            row(5) = ExclusionWordsName.GetFIOToPadezh(exDoc.NameOfTheBailiff, Padezh.Dative, isFemaleFNO)
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf dataName.IndexOf("enforcement_proceedings_number") > -1 Then
                            If Not dr.Isdebt_executive_documentsNull Then
                                Dim exDoc As DebtExecutiveDocumentsData = New JavaScriptSerializer().Deserialize(Of DebtExecutiveDocumentsData)(dr.debt_executive_documents)
                                If Not String.IsNullOrEmpty(exDoc.NumberOfEnforcementProceedings) Then
                                    row(5) = exDoc.NumberOfEnforcementProceedings
                                End If
                            End If
                        ElseIf dataName.IndexOf("date_of_enforcement_proceedings") > -1 Then
                            If Not dr.Isdebt_executive_documentsNull Then
                                Dim exDoc As DebtExecutiveDocumentsData = New JavaScriptSerializer().Deserialize(Of DebtExecutiveDocumentsData)(dr.debt_executive_documents)
                                If Not String.IsNullOrEmpty(exDoc.DateOfInitiationOfEnforcementProceedings) Then
                                    row(5) = exDoc.DateOfInitiationOfEnforcementProceedings & " г."
                                End If
                            End If
                        End If
                    End If
                Next

                ' debitorName stays empty when the debt block has no name row; name and table are
                ' added together so the two lists stay paired.
                alNames.Add(debitorName)
                Dim ds As DataSet = ic.Props.DataSet.Copy
                alCache.Add(ds.Tables(ic.Props.TableName))
            Next
            ' All debt documents are made in one call, carrying the timestamp of the last debt in
            ' arDIds.
            GenerateDocumentsForContacts(itemId, dtDoc, alNames, alCache, True, False, False, False)
        ElseIf _generationContext.arWIds.Count > 0 Then
            ' All workers are combined into one XML document with a 'workers' root, and a single
            ' document is generated for the whole list.
            Dim dc As New Xml.XmlDocument()
            Dim groupNode As Xml.XmlNode = dc.CreateElement("workers")
            dc.AppendChild(groupNode)
            Dim firstWorkerName = ""

            ' firstWorkerName is overwritten on each pass, so it ends as the last worker's name;
            ' it is only used when exactly one worker is selected. A worker whose node comes back
            ' as Nothing is left out of the XML.
            For Each wId As Guid In _generationContext.arWIds
                Dim wRow = WorkerBO.GetById(wId, Nothing).Worker(0)
                firstWorkerName = StringUtils.FullName(wRow.firstname, wRow.middlename, wRow.lastname)
                Dim workerNode As Xml.XmlNode = WorkerBO.PrepareWorkerNode(wRow, dc, ManagerProcedureBO.GetById(_managerId, _procedureId, ObjectId).ManagerProcedure(0))
                If workerNode IsNot Nothing Then
                    groupNode.AppendChild(workerNode)
                End If
            Next

            ' Every row whose dataname prefix is 'workers' receives the full XML for the
            ' generation call, and afterwards is set back to 'список' for several workers or to
            ' the single worker's name.
            For Each currRow As DataRow In _generationContext.paramCache.Props.Rows
                If CType(currRow(2), String).Split(".")(0).ToLower() = "workers" Then
                    currRow(5) = dc.InnerXml
                End If
            Next

            GenerateDocument(itemId, dtDoc, "", "", False, Nothing, False, False)

            For Each currRow As DataRow In _generationContext.paramCache.Props.Rows
                If CType(currRow(2), String).Split(".")(0).ToLower() = "workers" Then
                    If _generationContext.arWIds.Count > 1 Then
                        currRow(5) = "список"
                    Else
                        currRow(5) = firstWorkerName
                    End If
                End If
            Next
        Else
            ' SetParamsForCreditor writes the first contact's values into the shared Props and
            ' returns the recipient text, which is written back below when only one contact is
            ' selected.
            If _generationContext.arUSIds.Count > 0 Then
                Dim recipient As String = String.Empty
                Dim recipientGuid As Guid = CType(_generationContext.arUSIds(0), Guid)
                recipient = GenerationBO.SetParamsForCreditor(recipientGuid, _generationContext.paramCache.Props)
                ' The row that shows the recipient in the grid is looked up by one id with a
                ' second id as fallback; when neither exists the recipient summary is not written
                ' back.
                Dim countPropsRow As InternalDS.PropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, Util.ConvertLongToGuid(316))
                If countPropsRow Is Nothing Then
                    countPropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, Util.ConvertLongToGuid(509))
                End If

                ' With the package setting on, all selected contacts go to one generator call; the
                ' bulletin templates go to GenerateForContacts, every other template also reloads
                ' the archive afterwards. With the setting off, each contact is processed on its
                ' own.
                If Settings.Instance.ASomeContactInPackage Then
                    If itemId = Util.ConvertLongToGuid(209) OrElse
                        itemId = Util.ConvertLongToGuid(416) Then
                        GenerateForContacts(_generationContext.arUSIds, itemId, dtDoc)
                    Else
                        If _generationContext.arAIIds.Count > 0 Then
                            GenerateAgendaPackage(_generationContext.arUSIds, itemId, dtDoc)
                        Else
                            Dim alText As New ArrayList
                            Dim alTableCache As New ArrayList
                            ' SetParamsForAgendaAndRepr fills alText and alTableCache for all
                            ' contacts, and both lists are then passed to
                            ' GenerateDocumentsForContacts, tables first.
                            GenerationBO.SetParamsForAgendaAndRepr(_managerProcedureId, _generationContext.arUSIds, _generationContext.paramCache, Nothing, itemId, alText, alTableCache)
                            GenerateDocumentsForContacts(itemId, dtDoc, alTableCache, alText, False, True, False, False)
                        End If
                        LoadArchive()
                    End If
                Else
                    ' Each contact overwrites the shared Props through SetParamsForCreditor before
                    ' its own document, so after the loop recipient and the cache hold the last
                    ' contact's values.
                    For Each cId As Object In _generationContext.arUSIds
                        Dim ContactSearchId As Guid = CType(cId, Guid)
                        recipient = GenerationBO.SetParamsForCreditor(ContactSearchId, _generationContext.paramCache.Props)
                        If itemId = Util.ConvertLongToGuid(209) OrElse
                            itemId = Util.ConvertLongToGuid(416) Then
                            GenerateBulletins(ContactSearchId, itemId, dtDoc, recipient)
                        Else
                            If _generationContext.arAIIds.Count > 0 Then
                                Dim al As New ArrayList
                                al.Add(ContactSearchId)
                                GenerateAgendaPackage(al, itemId, dtDoc)
                            Else
                                GenerationBO.SetParamsForAgendaAndRepr(_managerProcedureId, ContactSearchId, _generationContext.paramCache.Props, Nothing, itemId)
                                GenerateDocument(itemId, dtDoc, "", "", False, Nothing, False, False)
                            End If
                        End If
                    Next
                End If
                ' Several contacts leave 'список' in the recipient row; a single contact leaves
                ' its own recipient text.
                If Not countPropsRow Is Nothing Then
                    If _generationContext.arUSIds.Count > 1 Then
                        countPropsRow.value = "список"
                    Else
                        countPropsRow.value = recipient
                    End If
                End If
            Else
                ' With no contacts but agenda items, the package is made once, with Guid.Empty in
                ' place of a contact id.
                If _generationContext.arAIIds.Count > 0 Then
                    Dim al As New ArrayList
                    al.Add(Guid.Empty)
                    GenerateAgendaPackage(al, itemId, dtDoc)
                Else
                    If _generationContext.arIGIds.Count > 0 Then
                        ' Item groups are rendered as one XML tree under 'itemgroup': a
                        ' 'groupname' holding all group names joined by ', ' (for example 'A, B'),
                        ' one 'group' element per group with its items, then totals and marker
                        ' elements. The XML is stored as text in the shared cache for a single
                        ' document.
                        Dim doc As New Xml.XmlDocument()

                        ' create root node
                        Dim groupNode As Xml.XmlNode = doc.CreateElement("itemgroup")
                        Dim groupnameNode As Xml.XmlNode = doc.CreateElement("groupname")
                        Dim groupnameText As String = String.Empty
                        For Each groupId As Guid In _generationContext.arIGIds
                            Dim row As ItemGroupDS.ItemGroupRow = ItemGroupBO.GetById(groupId).ItemGroup(0)
                            If groupnameText <> String.Empty Then
                                groupnameText &= ", "
                            End If
                            groupnameText &= row.name
                        Next
                        groupnameNode.InnerText = groupnameText
                        groupNode.AppendChild(groupnameNode)
                        doc.AppendChild(groupNode)

                        ' nCounter is not reset per group, so items are numbered across all
                        ' groups; with two groups of three items each, the second group's items
                        ' are numbered 4 to 6.
                        Dim nCounter As Integer = 0
                        Dim totalSum As Double = 0
                        Dim totalSumAvail As Double = 0
                        Dim totalQuantity As Double = 0
                        Dim totalQuantityAvail As Double = 0
                        Dim isEmptyCreditorTable As Boolean = True

                        Dim alItemListRow As New List(Of ItemListDS.ItemListRow)

                        For Each groupId As Guid In _generationContext.arIGIds
                            Dim itemGroupNode As Xml.XmlNode = doc.CreateElement("group")
                            Dim itemGroupRow As ItemGroupDS.ItemGroupRow = ItemGroupBO.GetById(groupId).ItemGroup(0)
                            Dim itemGroupNameNode As Xml.XmlNode = doc.CreateElement("name")
                            itemGroupNameNode.InnerText = itemGroupRow.name
                            itemGroupNode.AppendChild(itemGroupNameNode)
                            Dim ilDS As ItemListDS = ItemListBO.GetByGroup(_managerProcedureId, groupId)

                            ' Rows whose data state equals the deleted state are skipped, so they
                            ' neither get a number nor add to the totals.
                            For Each ilRow As ItemListDS.ItemListRow In ilDS.ItemList.Where(Function(row) row.data_state_id <> DataStateBO.GetDeletedState())
                                Dim sum As Double = 0
                                Dim sumPermanent As Double = 0
                                Dim quantity As Double = 0
                                Dim quantityPermanent As Double = 0
                                nCounter += 1
                                ' The values left in sum, sumPermanent, quantity and
                                ' quantityPermanent after PrepareItemListNode are added to the
                                ' running totals; all four start at zero for every item.
                                Dim itemNode As Xml.XmlNode = ItemListBO.PrepareItemListNode(ilRow, doc, sum, sumPermanent, quantity, quantityPermanent)
                                totalSum += sum
                                totalSumAvail += sumPermanent
                                totalQuantity += quantity
                                totalQuantityAvail += quantityPermanent

                                Dim intNode = doc.CreateElement("number")
                                intNode.InnerText = nCounter.ToString
                                itemNode.AppendChild(intNode)
                                itemGroupNode.AppendChild(itemNode)
                                isEmptyCreditorTable = False
                            Next ' Next itemlistrow
                            groupNode.AppendChild(itemGroupNode)
                        Next ' Next groupId

                        'count_permanent – Количество доступных заявок к включению в реестр кредиторов;
                        Dim totalQuantityPermanentNode = doc.CreateElement("count_permanent")
                        totalQuantityPermanentNode.InnerText = totalQuantity.ToString
                        groupNode.AppendChild(totalQuantityPermanentNode)

                        'summ_permanent – Сумма доступных требований к включению в реестр кредиторов;
                        Dim totalSumPermanentNode = doc.CreateElement("summ_permanent")
                        totalSumPermanentNode.InnerText = Util.FormatCurrency(totalSum)
                        groupNode.AppendChild(totalSumPermanentNode)

                        'count_avail – Количество заявок с особыми условиями доступности к включению в реестр кредиторов;
                        Dim totalQuantityAvailNode = doc.CreateElement("count_avail")
                        totalQuantityAvailNode.InnerText = totalQuantityAvail.ToString
                        groupNode.AppendChild(totalQuantityAvailNode)

                        'summ_avail – Сумма требований с особыми условиями доступности к включению в реестр кредиторов.
                        Dim totalSumAvailNode = doc.CreateElement("summ_avail")
                        totalSumAvailNode.InnerText = Util.FormatCurrency(totalSumAvail)
                        groupNode.AppendChild(totalSumAvailNode)

                        'total_number_text  Количество согласованных требований прописью
                        Dim totalNumberTextNode = doc.CreateElement("total_number_text")
                        ' The worded totals come from RusNumber.NumberToString applied to the item
                        ' count, the total quantity and the total sum respectively.
                        totalNumberTextNode.InnerText = GARTARO.Data.CS.Documents.RusNumber.NumberToString(nCounter)
                        groupNode.AppendChild(totalNumberTextNode)

                        'total_quantity_text  Количество подлежащих согласованию заявок прописью
                        Dim totalQuantityTextNode = doc.CreateElement("total_quantity_text")
                        totalQuantityTextNode.InnerText = GARTARO.Data.CS.Documents.RusNumber.NumberToString(totalQuantity)
                        groupNode.AppendChild(totalQuantityTextNode)

                        'total_sum_text  Сумма согласованных требований прописью
                        Dim totalSumTextNode = doc.CreateElement("total_sum_text")
                        totalSumTextNode.InnerText = GARTARO.Data.CS.Documents.RusNumber.NumberToString(totalSum)
                        groupNode.AppendChild(totalSumTextNode)

                        'total_penny Копейки на самую мелкую единицу (например, рубли)
                        Dim totalPennyNode = doc.CreateElement("total_penny")
                        ' Kopecks are the total in kopecks, rounded, taken modulo 100 and padded to
                        ' two digits. Example: 10.25 gives "25".
                        totalPennyNode.InnerText = String.Format("{0:00}", Math.Round(totalSum * 100) Mod 100)
                        groupNode.AppendChild(totalPennyNode)

                        ' emptyTable is added only when no item was found in any group; multiTable
                        ' only when there were items and more than one group was selected.
                        If isEmptyCreditorTable Then
                            Dim endmptyTable = doc.CreateElement("emptyTable")
                            groupNode.AppendChild(endmptyTable)
                        ElseIf _generationContext.arIGIds.Count > 1 Then
                            Dim multiTable = doc.CreateElement("multiTable")
                            groupNode.AppendChild(multiTable)
                        End If

                        ' Every row with prefix 'itemgroup' gets the XML, but the reference kept
                        ' is the last such row, and only that row is set back to 'список' or the
                        ' group names after generation.
                        Dim itemGroupRowDataRow As DataRow = Nothing
                        For Each currRow As DataRow In _generationContext.paramCache.Props.Rows
                            If CType(currRow(2), String).Split(".")(0).ToLower() = "itemgroup" Then
                                itemGroupRowDataRow = currRow
                                itemGroupRowDataRow(5) = doc.InnerXml
                            End If
                        Next

                        GenerateDocument(itemId, dtDoc, "", "", False, Nothing, False, False)

                        If (Not itemGroupRowDataRow Is Nothing) Then
                            If _generationContext.arIGIds.Count > 1 Then
                                itemGroupRowDataRow(5) = "список"
                            Else
                                itemGroupRowDataRow(5) = groupnameText
                            End If
                        End If
                    ElseIf itemId = Util.ConvertLongToGuid(209) OrElse
                          itemId = Util.ConvertLongToGuid(416) Then
                        ' With nothing selected, the bulletin templates still go through
                        ' GenerateBulletins, with Guid.Empty and an empty recipient.
                        GenerateBulletins(Guid.Empty, itemId, dtDoc, "")
                    Else
                        Select Case itemId
                            Case Util.ConvertLongToGuid(10360),
                                   Util.ConvertLongToGuid(10399),
                                   Util.ConvertLongToGuid(486),
                                   Util.ConvertLongToGuid(487),
                                   Util.ConvertLongToGuid(488),
                                   Util.ConvertLongToGuid(489),
                                   Util.ConvertLongToGuid(490),
                                   Util.ConvertLongToGuid(491),
                                   Util.ConvertLongToGuid(492),
                                   Util.ConvertLongToGuid(493),
                                   Util.ConvertLongToGuid(494)

                                Dim nsb As New System.Text.StringBuilder
                                Dim ipr As InternalDS.PropsRow
                                ' For these deal templates all counterparty and contract values
                                ' are put into the single 'deal_info' row as one text of XML
                                ' elements; missing fields, or no DealJson at all, give underscore
                                ' blanks of fixed length for the template to show.
                                ipr = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deal_info")

                                If Not String.IsNullOrEmpty(DealJson) Then
                                    Dim jss As New JavaScriptSerializer
                                    Dim deal As Сделки = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Сделки)(DealJson)

                                    ' Values pass through SecurityElement.Escape so characters
                                    ' such as & or < in a name or address cannot break the element
                                    ' markup.
                                    nsb.Append("<name>" & System.Security.SecurityElement.Escape(deal.Контрагент.Наименование) & "</name>\r\n")
                                    nsb.Append("<inn>" & System.Security.SecurityElement.Escape(deal.Контрагент.Инн) & "</inn>\r\n")
                                    nsb.Append("<address>" & System.Security.SecurityElement.Escape(deal.Контрагент.Адрес) & "</address>\r\n")

                                    Dim m As New Склонятель
                                    Dim creditorName = deal.Контрагент.Наименование

                                    Dim mz As IСклоняемое = m.Проанализировать(creditorName)
                                    Dim isPersonFNO As Boolean = False
                                    Dim isFemaleFNO As Boolean = False

                                    If mz IsNot Nothing Then
                                        isPersonFNO = mz.ЯвляетсяФИО
                                        isFemaleFNO = mz.РодЧисло <> 0
                                    End If

                                    ' The three case forms are declined only when the analyzer
                                    ' sees a personal full name; an organization name is written
                                    ' unchanged into name_tp, name_rp and name_dp.
                                    creditorName = IIf(isPersonFNO, ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Ablative, isFemaleFNO), deal.Контрагент.Наименование)
                                    nsb.Append("<name_tp>" & System.Security.SecurityElement.Escape(creditorName) & "</name_tp>\r\n")
                                    creditorName = IIf(isPersonFNO, ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Genitive, isFemaleFNO), deal.Контрагент.Наименование)
                                    nsb.Append("<name_rp>" & System.Security.SecurityElement.Escape(creditorName) & "</name_rp>\r\n")
                                    creditorName = IIf(isPersonFNO, ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Dative, isFemaleFNO), deal.Контрагент.Наименование)
                                    nsb.Append("<name_dp>" & System.Security.SecurityElement.Escape(creditorName) & "</name_dp>\r\n")

                                    If (Not String.IsNullOrEmpty(deal.Договор.Название)) Then
                                        nsb.Append("<name_dogovor>" & System.Security.SecurityElement.Escape(deal.Договор.Название) & "</name_dogovor>\r\n")
                                    Else
                                        nsb.AppendFormat("<name_dogovor>________________________</name_dogovor>\r\n")
                                    End If

                                    If (Not String.IsNullOrEmpty(deal.Договор.Номер)) Then
                                        nsb.Append("<number_dogovor>" & System.Security.SecurityElement.Escape(deal.Договор.Номер) & "</number_dogovor>\r\n")
                                    Else
                                        nsb.AppendFormat("<number_dogovor>____________</number_dogovor>\r\n")
                                    End If

                                    If (Not String.IsNullOrEmpty(deal.Договор.Дата)) Then
                                        nsb.Append("<date_dogovor>" & System.Security.SecurityElement.Escape(deal.Договор.Дата) & " г.</date_dogovor>\r\n")
                                    Else
                                        nsb.AppendFormat("<date_dogovor>__.__.____ г.</date_dogovor>\r\n")
                                    End If
                                    ' The execution entries are counted by their Приходящие flag.
                                    ' When each kind occurs at most once the description is built
                                    ' with False, otherwise with True; for example two entries
                                    ' with the flag set and one without give True.
                                    If (deal.Исполнение.Count = 0) Then
                                        nsb.AppendFormat("<transfer_info>________________________</transfer_info>\r\n")
                                    Else
                                        Dim strDealSumText As String = String.Empty
                                        Dim countSpisanie As Integer = 0
                                        Dim countPodclyuchenie As Integer = 0

                                        For Each spisanie In deal.Исполнение
                                            If spisanie.Приходящие Then
                                                countSpisanie += 1
                                            Else
                                                countPodclyuchenie += 1
                                            End If
                                        Next

                                        If countPodclyuchenie <= 1 AndAlso countSpisanie <= 1 Then
                                            strDealSumText = BuildTransferDescription(deal, False)
                                        ElseIf countPodclyuchenie > 1 OrElse countSpisanie > 1 Then
                                            strDealSumText = BuildTransferDescription(deal, True)
                                        End If

                                        nsb.Append("<transfer_info>" & strDealSumText & "</transfer_info>\r\n")
                                    End If
                                Else
                                    nsb.AppendFormat("<name>________________</name>\r\n")
                                    nsb.AppendFormat("<inn>________________</inn>\r\n")
                                    nsb.AppendFormat("<address>________________</address>\r\n")
                                    nsb.AppendFormat("<name_tp>____________</name_tp>\r\n")
                                    nsb.AppendFormat("<name_rp>____________</name_rp>\r\n")
                                    nsb.AppendFormat("<name_dp>____________</name_dp>\r\n")
                                    nsb.AppendFormat("<name_dogovor>____________</name_dogovor>\r\n")
                                    nsb.AppendFormat("<number_dogovor>________________</number_dogovor>\r\n")
                                    Dim dZayavl As String = "__.__.____ г."
                                    nsb.AppendFormat("<date_dogovor>" & dZayavl & "</date_dogovor>\r\n")

                                    nsb.AppendFormat("<transfer_info>________________</transfer_info>\r\n")
                                End If
                                ipr.value = nsb.ToString()

                                GenerateDocument(itemId, dtDoc, "", "", False, Nothing, False, False)
                            Case Util.ConvertLongToGuid(215)
                                Dim ipr As InternalDS.PropsRow
                                ' For template 215 the fee inputs are read from the cache with
                                ' defaults that also apply when parsing fails: balance price 0,
                                ' employee count 0, territory factor 1 and security level 0.
                                ipr = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptorbalanceprice")
                                Dim deptorbalanceprice As Double = 0
                                If Not ipr Is Nothing Then
                                    Try
                                        deptorbalanceprice = Convert.ToDouble(StringUtil.ParseCurrency(ipr.value))
                                    Catch ex As Exception
                                        deptorbalanceprice = 0
                                    End Try
                                End If
                                ipr = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptoremployer")
                                Dim deptoremployer As Integer = 0
                                If Not ipr Is Nothing Then
                                    Try
                                        deptoremployer = StringUtil.ParseInt(ipr.value)
                                    Catch ex As Exception
                                        deptoremployer = 0
                                    End Try
                                End If
                                ipr = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptorterritoryfactor")
                                Dim deptorterritoryfactor As Double = 1
                                If Not ipr Is Nothing Then
                                    Try
                                        ' Double.Parse uses the current culture, so the decimal
                                        ' separator in the factor text has to match the system
                                        ' settings or the default 1 is used.
                                        deptorterritoryfactor = Double.Parse(ipr.value)
                                    Catch ex As Exception
                                        deptorterritoryfactor = 1
                                    End Try
                                End If
                                ipr = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptorsecuritylevel")
                                Dim deptorsecuritylevel As SecurityLevels = 0
                                If Not ipr Is Nothing Then
                                    Try
                                        deptorsecuritylevel = SecurityLevelByName(ipr.value)
                                    Catch ex As Exception
                                        deptorsecuritylevel = 0
                                    End Try
                                End If
                                Dim strFormula As String
                                ipr = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "feeformula")
                                ' The computed formula XML replaces the value of the 'feeformula'
                                ' row before the document is generated, so the template receives
                                ' the result rather than the raw inputs.
                                strFormula = ManagerFee.Instance.GetManagerFeeFormulaXml(New ManagerFee.Input(deptorbalanceprice,
                                                                                                             deptoremployer,
                                                                                                             deptorterritoryfactor,
                                                                                                             deptorsecuritylevel))

                                ipr.value = strFormula
                                GenerateDocument(itemId, dtDoc, "", "", False, Nothing, False, False)
                            Case Else
                                ' Every other template gets one document from the cache as it
                                ' stands, with the manager signature option taken from the
                                ' checkbox.
                                GenerateDocument(itemId, dtDoc, "", "", False, Nothing, False, cbAddManagerSign.Checked)
                        End Select
                    End If
                End If
            End If
        End If

        ' The action report text is regenerated after any path that reaches this point, unless the
        ' action is marked done; the early exits above skip it.
        If Not chkDone.Checked Then
            txtActionReport.Text = OMGenerator.GenerateActionReport(_managerProcedureId, _actionId)
        End If
    End Sub

End Class
End Namespace
