' Fills the shared generation parameter cache for the form's current item, then generates and
' opens one or more documents from it. Each row of the cache holds a dotted property key in column
' 2 and its value in column 5, and every branch works by matching substrings of that key. The
' branch is chosen first by the current item id and then by which selection list in
' _generationContext is non-empty: notification addressees, committee members and creditors,
' debitor debts, workers, creditors for bulletins or packages, agenda items, item groups, deal
' documents, the manager fee formula, or a single default document. Batch branches fill a separate
' copy of the cache for each recipient and pass the names and property tables together to
' GenerateDocumentsWithOptions. Other branches write into the shared cache, generate, and then
' overwrite the touched rows with "список" or a single name. When the generated state is not
' marked done, the action report text is rebuilt at the end.
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Domain
Imports OBVEVO.Domain.CreditorMeetings
Imports System.Text
Imports System.Xml
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Deals
Imports GARTARO.NameDeclension.Core.MorpherDeclension

Namespace ManagerProcedureForms
Partial Public Class ActionEditForm
    Inherits Form

#Region "Функции"

    ''' <summary>
    ''' Every branch reads and writes _generationContext.paramCache, so any row values left there
    ''' after a branch stay in the shared cache. Column index 2 is always read as the property key
    ''' and column index 5 is always written as the value. Three paths leave early and never reach
    ''' the closing report refresh: the read-only dialog, the IsItemOfKindH shortcut and a failure
    ''' while declining a debitor name.
    ''' </summary>
    Private Sub GenerateDocumentParameters()
        ' This starts as the current time. Branches that produce several documents move it forward
        ' by whole seconds per document, so each document generated in the same batch gets its own
        ' timestamp.
        Dim dateReport As Date = DateTime.Now
        ' Holds the id of the current item. Every item test below compares it with a Guid built by
        ' Util.ConvertLongToGuid from a fixed number.
        Dim [each] As Guid = State.StateT.CurrentItemT.Id
        ' These ids are used only to decide whether the license state below applies to the current
        ' item.
        Dim hiddenIds As Guid() = GetHiddenFormIds()

        ' The procedure's license state is checked before anything is generated.
        Dim procedureState As ValidationState = LicenseManager3.GetProcedureState(_procedureId)
        ' The check takes effect only when both conditions hold: the state is not OK and the
        ' current item is one of the hidden form ids. For any other item, generation goes ahead
        ' with no prompt.
        If procedureState <> ValidationState.OkState AndAlso hiddenIds.Contains(State.StateT.CurrentItemT.Id) Then
            ' A warning state only shows a message and then falls through to generation. Any other
            ' non-OK state ends here.
            Select Case procedureState
                Case ValidationState.WarningState
                    Alert.Warning(Me, Settings.Instance.ProcedureWarningOnlyMessage)
                Case Else
                    ' Shows the read-only dialog and returns before any document is generated. The
                    ' action report text at the end is therefore not refreshed either.
                    ProcedureReadOnlyDialog.ShowOwned(Me)
                    Exit Sub
            End Select
        End If

        ' Notification items are tested before any selection list. For these four ids, the
        ' creditor, debt, worker and other lists are ignored even when they are filled.
        If [each] = Util.ConvertLongToGuid(110&) OrElse _
           [each] = Util.ConvertLongToGuid(111&) OrElse _
           [each] = Util.ConvertLongToGuid(112&) OrElse _
           [each] = Util.ConvertLongToGuid(495&) Then

            'уведомление
            If _generationContext.arAIds.Count = 0 Then
                ' With no addressees selected, one document is built from the cache exactly as it
                ' stands.
                GenerateAndOpenDocument([each], dateReport, "", "", False, Nothing, False, False)
            Else
                ' Counts addressees from 1 and sets the timestamp offset of each document. For
                ' example, the second addressee gets DateTime.Now plus 2 seconds.
                Dim index As Int32 = 0
                ' Each entry is an object array: element 0 is copied into the "notify_list.name"
                ' rows and element 1 into the "notify_list.address" rows, both through CStr.
                For Each aobject As Object() In _generationContext.arAIds
                    Dim isDone As Boolean = False
                    index += 1
                    dateReport = DateTime.Now.AddSeconds(index)

                    ' These values are written straight into the shared cache, not into a copy.
                    ' Each document therefore sees the current addressee, and the last addressee's
                    ' values remain afterwards unless they are replaced below.
                    For Each row As DataRow In _generationContext.paramCache.Props.Rows
                        If CStr(row.Item(2)) = "notify_list.name" Then
                            row.Item(5) = CStr(aobject(0))
                        End If

                        If CStr(row.Item(2)) = "notify_list.address" Then
                            row.Item(5) = CStr(aobject(1))

                        End If
                    Next

                    If index = 1 OrElse Not isDone Then
                        ' Each addressee is opened as a separate document, using the name and
                        ' address just written into the cache.
                        GenerateAndOpenDocument([each], dateReport, "", "", False, Nothing, False, False)
                    End If
                Next


                ' After more than one addressee, both notify_list rows are set to "список" so the
                ' cache no longer shows only the last addressee. With exactly one addressee, that
                ' addressee's values stay in place.
                If _generationContext.arAIds.Count > 1 Then

                    For Each row As DataRow In _generationContext.paramCache.Props.Rows
                        If CStr(row.Item(2)) = "notify_list.name" Then
                            row.Item(5) = "список"
                        End If

                        If CStr(row.Item(2)) = "notify_list.address" Then
                            row.Item(5) = "список"

                        End If
                    Next

                End If
            End If

        ElseIf _generationContext.arCIds.Count > 0 OrElse _generationContext.arCCIds.Count > 0 Then
            'заявка о востановлении для представителя комитета
            Dim __name As String = GetNumberSuffix(ctlParamGrid.Grid.DataRows(_generationContext.creditorRowNumber).Cells.Item("dataname").Value)
            ' The two lists grow in step, one name and one props table per document. Committee
            ' members are added first, then creditors, and both lists go together to
            ' GenerateDocumentsWithOptions. __name is the suffix taken by GetNumberSuffix from the
            ' dataname cell of the creditor grid row. It is appended to each key fragment so that
            ' only the props of that numbered slot match.
            Dim listDocName As New ArrayList
            Dim listDocProps As New ArrayList

            ' Each entry here is a PrintMemberInfo, which supplies FullName, Address and TypeName.
            For Each id As CreditorMeetings.Document.PrintMemberInfo In _generationContext.arCCIds

                Dim docName As String = String.Empty
                ' Each member gets its own copy of the cache, so values written for one member
                ' never reach the next member or the shared cache.
                Dim paramCC As InternalDS = CType(_generationContext.paramCache, InternalDS).Copy

                For Each row As DataRow In paramCC.Props.Rows
                    ' The key is lowercased and split on dots, and only the first segment decides
                    ' the group. For a key such as "creditor.address", part(0) is "creditor".
                    Dim tp As String = CStr(row.Item(2)).ToLower()
                    Dim part As String() = tp.Split(".")
                    Dim isDITempState As Boolean = part(0) = "creditor"
                    Dim isAllIncome As Boolean = part(0) = "allcreditor"
                    Dim isDeptorCreditor As Boolean = part(0) = "deptorcreditor"

                    If isDITempState OrElse isAllIncome OrElse isDeptorCreditor Then
                        ' Order matters here: a key that contains "rpname" also contains "name",
                        ' so the rpname test must come first. That form gets the full name passed
                        ' through GetTextToPadezh with case argument 1.
                        If tp.IndexOf("rpname" & __name) > -1 Then
                            row.Item(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(id.FullName, 1)
                        ElseIf tp.IndexOf("name" & __name) > -1 Then
                            row.Item(5) = id.FullName
                        ElseIf tp.IndexOf("address" & __name) > -1 Then
                            row.Item(5) = id.Address
                        ElseIf tp.IndexOf("is_vote" & __name) > -1 Then

                            ' The vote flag is cleared only for members whose TypeName is
                            ' "наследники". For every other member the row keeps the value copied
                            ' from the cache.
                            If id IsNot Nothing AndAlso id.TypeName = "наследники" Then
                                row.Item(5) = False
                            End If

                        End If
                    End If
                Next


                listDocName.Add(docName)

                ' The props table is taken from a copy of its whole DataSet, so the table stored
                ' in the list is a separate instance from the table in paramCC.
                Dim ds1 As DataSet = CType(paramCC.Props, InternalDS.PropsDataTable).DataSet.Copy
                listDocProps.Add(ds1.Tables(CType(paramCC.Props, InternalDS.PropsDataTable).TableName))

            Next

            ' The manager procedure row is loaded once for the whole creditor loop. Its
            ' assembly_id, rosreestr_id and contact_id are used below, and the (0) index needs at
            ' least one row to be returned.
            Dim manProc As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_procedureId).ManagerProcedure(0)

            ' These defaults apply when no meeting data is loaded. The empty list makes every
            ' later "Count > 0" test false, so is_vote is then decided only by contact type.
            Dim notRegisteredParcipants As New List(Of AssemblyParticipant)()
            Dim hasQuestionsForTaxCreditors As Boolean = False
            ' This compares ItemId, not [each]. Only for these two ids are the not-registered
            ' participants and the question flag read from the meeting adapter.
            If ItemId.Equals(Util.ConvertLongToGuid(477&)) _
                OrElse ItemId.Equals(Util.ConvertLongToGuid(427&)) Then

                ' The meeting adapter is created only when assembly_id is neither null nor
                ' Guid.Empty.
                If manProc.Isassembly_idNull = False Then
                    Dim cm_id As Guid = manProc.assembly_id
                    If Not cm_id.Equals(Guid.Empty) Then
                        Dim adapter As New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(manProc.assembly_id)
                        notRegisteredParcipants = adapter.AssemblyParticipantNotRegisteredList
                        hasQuestionsForTaxCreditors = adapter.ЕстьВопросыДляЗалоговыхКредиторов()
                    End If
                End If
            End If

            ' Each id is tried first as an assembly representative. When AssemblyRepresentativeBO
            ' returns no row, the same id is treated as a contact id.
            For Each idObj As Object In _generationContext.arCIds
                Dim docId As Guid = CType(idObj, Guid)
                Dim docName As String = String.Empty
                ' IndexOf gives a zero-based position, so the first creditor gets the current time
                ' and the third gets plus 2 seconds. A Guid listed twice gets the offset of its
                ' first position both times.
                dateReport = DateTime.Now.AddSeconds(_generationContext.arCIds.IndexOf(docId))


                ' Changes in the shared cache are committed before each copy is made, so every
                ' copy starts from rows in the unchanged state.
                CType(_generationContext.paramCache.Props, InternalDS.PropsDataTable).DataSet.AcceptChanges()
                Dim paramC As InternalDS = CType(_generationContext.paramCache, InternalDS).Copy
                Dim ra As AssemblyRepresentativeDS = AssemblyRepresentativeBO.GetByID(docId)

                ' In the representative branch, name and address come from the representative row,
                ' with "—" written when the field is null. docName records the representative's
                ' name for the document list.
                If ra.AssemblyRepresentative.Count > 0 Then
                    Dim obj As AssemblyRepresentativeDS.AssemblyRepresentativeRow = ra.AssemblyRepresentative(0)
                    For Each row As DataRow In paramC.Props.Rows
                        Dim tp As String = CStr(row.Item(2)).ToLower()
                        Dim part As String() = tp.Split(".")
                        Dim isDITempState As Boolean = part(0) = "creditor"
                        Dim isDeptorCreditor As Boolean = part(0) = "deptorcreditor"

                        If isDITempState OrElse isDeptorCreditor Then
                            If tp.IndexOf("name" & __name) > -1 Then
                                If obj IsNot Nothing AndAlso Not obj.IsnameNull Then
                                    docName = obj.name
                                    row.Item(5) = docName
                                Else
                                    row.Item(5) = "—"
                                End If
                                ' Continue For ends the tests for this row once its name is
                                ' written, so a later test on the same key cannot overwrite it.
                                Continue For
                            End If
                        End If

                        If isDITempState OrElse isDeptorCreditor Then
                            If tp.IndexOf("address" & __name) > -1 Then
                                If obj IsNot Nothing AndAlso Not obj.IsaddressNull Then
                                    row.Item(5) = obj.address
                                Else
                                    row.Item(5) = "—"
                                End If
                                Continue For
                            End If
                        End If

                        ' demandedsum is reset to "0" only for "creditor" keys. The is_vote test
                        ' has no group check, so any matching key is set to False for a
                        ' representative.
                        If isDITempState AndAlso tp.IndexOf("demandedsum" & __name) > -1 Then
                            row.Item(5) = "0"
                        ElseIf tp.IndexOf("is_vote" & __name) > -1 Then
                            row.Item(5) = False
                        End If
                    Next
                Else
                    ' This is the contact branch: docId is looked up as a contact, and the first
                    ' contact row is used for every prop row.
                    Dim addon As ContactDS = ContactBO.GetById(docId)
                    For Each row As DataRow In paramC.Props.Rows
                        Dim contact As ContactDS.ContactRow
                        Dim tp As String = CStr(row.Item(2)).ToLower()
                        Dim part As String() = tp.Split(".")
                        Dim isDITempState As Boolean = part(0) = "creditor"
                        Dim isAllIncome As Boolean = part(0) = "allcreditor"
                        Dim isDeptorCreditor As Boolean = part(0) = "deptorcreditor"
                        ' The debtor row for ContextId supplies the fullname and inn that are
                        ' compared with the contact to recognise the individual debtor.
                        Dim deptors As DeptorDS.DeptorRow = DeptorBO.GetById(ContextId).Deptor(0)


                        contact = addon.Contact(0)

                        If isDITempState OrElse isAllIncome OrElse isDeptorCreditor Then

                            ' The most specific fragment is tested first because "rpname" and
                            ' "name" are contained in it. A person gets the full name passed
                            ' through GetTextToPadezh with argument 3. Any other contact type gets
                            ' "Руководителю " followed by the name passed with argument 1.
                            If tp.IndexOf("name_or_director.dpname" & __name) > -1 Then
                                docName = ContactBO.GetFullName(contact)
                                If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                                    row.Item(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(docName, 3)
                                Else
                                    row.Item(5) = "Руководителю " + GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(docName, 1)
                                End If

                            ElseIf tp.IndexOf("rpname" & __name) > -1 Then
                                ' The rpname form always uses the full name with argument 1,
                                ' whatever the contact type.
                                docName = ContactBO.GetFullName(contact)
                                row.Item(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(docName, 1)
                            ElseIf tp.IndexOf("name" & __name) > -1 Then 'если уже есть  и rpname (т.е. для любого падежа нормально сработает)
                                ' A person gets the full name. An organisation gets its short
                                ' name, or its lastname field when the short name is null or
                                ' empty.
                                If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                                    docName = ContactBO.GetFullName(contact)
                                Else
                                    docName = If(String.IsNullOrEmpty(contact.shortname), contact.lastname, contact.shortname)
                                End If

                                row.Item(5) = docName
                            ElseIf tp.IndexOf("address" & __name) > -1 Then
                                'если это  4 руководитель,  то указывается адрес регистрации 
                                If contact.ContactTypeName = "Физическое лицо" AndAlso DeptorBO.IsPhysical(deptors) Then
                                    ' Replace turns each double space into one space before
                                    ' comparing, so "A  B" matches "A B". When the contact matches
                                    ' the individual debtor by name and INN, GetContactAddress is
                                    ' used first, with GetContactPostAddress as the fallback when
                                    ' the result is empty.
                                    If contact.ContactFullName.Replace("  ", " ") = deptors.fullname AndAlso contact.inn = deptors.inn Then
                                        row.Item(5) = ContactBO.GetContactAddress(docId)
                                        If row.Item(5).ToString() = String.Empty Then row.Item(5) = ContactBO.GetContactPostAddress(docId)
                                    Else
                                        ' Any other individual gets the postal address first, with
                                        ' GetContactAddress as the fallback when the postal
                                        ' address is empty.
                                        row.Item(5) = ContactBO.GetContactPostAddress(docId)
                                        If row.Item(5).ToString() = String.Empty Then row.Item(5) = ContactBO.GetContactAddress(docId)
                                    End If
                                Else
                                    ' Contacts that are not individuals, or any contact when the
                                    ' debtor is not an individual, follow the same postal-first
                                    ' order.
                                    row.Item(5) = ContactBO.GetContactPostAddress(docId)
                                    If row.Item(5).ToString() = String.Empty Then row.Item(5) = ContactBO.GetContactAddress(docId)
                                End If

                            ElseIf tp.IndexOf("is_vote" & __name) > -1 Then
                                ' For an individual contact in a case with an individual debtor,
                                ' the debtor himself gets False and anyone else starts as True.
                                ' That True is then narrowed by the not-registered participant
                                ' list.
                                If contact.ContactTypeName = "Физическое лицо" AndAlso DeptorBO.IsPhysical(deptors) Then
                                    Dim fio As String = DeptorBO.GetDeptorName(ContextId)
                                    Dim inn As String = deptors.inn
                                    If contact.ContactFullName.Replace("  ", " ") = fio AndAlso contact.inn = inn Then
                                        row.Item(5) = False
                                    Else
                                        row.Item(5) = True
                                    End If

                                    ' The narrowing runs only when the list was loaded and is
                                    ' non-empty. The participant is looked up by the debtor's full
                                    ' name, and no match sets the flag to False.
                                    If row.Item(5) = True AndAlso notRegisteredParcipants.Count > 0 Then

                                        Dim acp As AssemblyParticipant = notRegisteredParcipants.FirstOrDefault(Function(d) d.Name = deptors.fullname)
                                        If acp Is Nothing Then
                                            row.Item(5) = False
                                        Else
                                            ' DefineParentId gives an id that is compared with the
                                            ' DebtRestructuring Guid. When it returns Guid.Empty,
                                            ' _procedureId2 itself is compared instead.
                                            Dim proc_id As Guid = ManagerProcedureBO.DefineParentId(_procedureId2)
                                            If proc_id.Equals(Guid.Empty) Then proc_id = _procedureId2
                                            If proc_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then
                                                ' AndAlso binds tighter than OrElse, so this reads
                                                ' as (both sums zero and VoteNotAllClaims false) or
                                                ' CanVote. ClaimSum 0, ClaimPawnSum 0 and
                                                ' VoteNotAllClaims False give True. ClaimSum 500
                                                ' with CanVote False gives False.
                                                row.Item(5) = acp.ClaimSum = 0 AndAlso acp.ClaimPawnSum = 0 AndAlso Not acp.VoteNotAllClaims OrElse acp.CanVote
                                            Else
                                                ' Outside debt restructuring, a participant votes
                                                ' with any claim above zero, with CanVote, or with a
                                                ' pawn sum above zero when the meeting has questions
                                                ' for those creditors. ClaimSum 0, ClaimPawnSum 100
                                                ' and the flag set give True.
                                                row.Item(5) = acp.ClaimSum > 0 OrElse acp.CanVote OrElse (hasQuestionsForTaxCreditors AndAlso acp.ClaimPawnSum > 0)
                                            End If
                                        End If
                                    End If
                                Else
                                    ' The contact counts as the procedure's rosreestr contact by
                                    ' id when manProc stores one. Otherwise it counts when its
                                    ' lowercased full name contains "росреестр".
                                    Dim _papuasha As Boolean
                                    If manProc.Isrosreestr_idNull Then
                                        _papuasha = contact.ContactFullName.ToLower().IndexOf("росреестр") > -1
                                    Else
                                        _papuasha = contact.contact_id.Equals(manProc.rosreestr_id)
                                    End If

                                    ' IIf evaluates both values and picks one. Self-regulatory
                                    ' organisations, courts and the matched rosreestr contact get
                                    ' False, and every other contact type gets True.
                                    row.Item(5) = IIf(contact.ContactTypeName = "Саморегулируемая организация" OrElse contact.ContactTypeName = "Суд" OrElse _papuasha, False, True)

                                    If row.Item(5) = True AndAlso notRegisteredParcipants.Count > 0 Then
                                        ' Unlike the individual case, the participant here is
                                        ' looked up by the contact's own full name, and no match
                                        ' sets the flag to False.
                                        Dim acp As AssemblyParticipant = notRegisteredParcipants.FirstOrDefault(Function(d) d.Name = contact.ContactFullName)
                                        If acp Is Nothing Then
                                            row.Item(5) = False
                                        Else
                                            ' The same procedure-type choice and vote rules apply
                                            ' as in the individual branch above.
                                            Dim proc_id As Guid = ManagerProcedureBO.DefineParentId(_procedureId2)
                                            If proc_id.Equals(Guid.Empty) Then proc_id = _procedureId2
                                            If proc_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then
                                                row.Item(5) = acp.ClaimSum = 0 AndAlso acp.ClaimPawnSum = 0 AndAlso Not acp.VoteNotAllClaims OrElse acp.CanVote
                                            Else
                                                row.Item(5) = acp.ClaimSum > 0 OrElse acp.CanVote OrElse (hasQuestionsForTaxCreditors AndAlso acp.ClaimPawnSum > 0)
                                            End If
                                        End If
                                    End If

                                End If
                            Else
                                ' The demanded sum comes from _generator for "creditor" and
                                ' "allcreditor" keys. Continue For then stops further matching of
                                ' this row.
                                If isDITempState OrElse isAllIncome Then
                                    If tp.IndexOf("demandedsum" & __name) > -1 Then
                                        row.Item(5) = _generator.GetCreditorDemand(docId)
                                        Continue For
                                    End If
                                End If

                                ' is_court is True only for a court contact whose full name equals
                                ' that of the procedure's contact_id. Every other contact gets
                                ' False.
                                If tp.IndexOf("is_court" & __name) > -1 Then
                                    If contact.ContactTypeName = "Суд" Then
                                        Dim contact_court As ContactDS.ContactRow = ContactBO.GetById(manProc.contact_id).Contact.Item(0)
                                        Dim _papuasha As String = contact_court.ContactFullName
                                        If contact.ContactFullName.Equals(_papuasha) Then
                                            row.Item(5) = IIf(contact.ContactFullName.Equals(_papuasha), True, False)
                                        Else
                                            row.Item(5) = False
                                        End If
                                    Else
                                        row.Item(5) = False
                                    End If
                                ElseIf isDITempState Then
                                    ' Claims are filled only for the "creditor" group, and the row
                                    ' is skipped afterwards.
                                    If tp.IndexOf("claims" & __name) > -1 Then
                                        row.Item(5) = _generator.GetCreditorClaims(docId)
                                        Continue For
                                    End If
                                End If

                            End If
                        End If
                    Next
                End If

                ' docName holds the last name value set during the row loop, or stays empty when
                ' no name key matched for this creditor.
                listDocName.Add(docName)
                Dim ds As DataSet = CType(paramC.Props, InternalDS.PropsDataTable).DataSet.Copy
                listDocProps.Add(ds.Tables(CType(paramC.Props, InternalDS.PropsDataTable).TableName))
            Next

            ' The whole batch, members and creditors together, goes to a single call. dateReport
            ' at this point is the timestamp of the last creditor.
            GenerateDocumentsWithOptions([each], dateReport, listDocName, listDocProps, False, False, False, HasMatchingGridRow())
        ElseIf _generationContext.arDIds.Count > 0 Then

            ' Items of this kind skip per-debt filling and open one document, honouring the
            ' manager-sign checkbox. Exit Sub also skips the report refresh at the end.
            If IsItemOfKindH() Then
                GenerateAndOpenDocument([each], dateReport, "", "", False, Nothing, False, cbAddManagerSign.Checked)
                Exit Sub
            End If

            'Отчет по должникам
            Dim __name As String = GetNumberSuffix(ctlParamGrid.Grid.DataRows(_generationContext.deptorRowNumber).Cells.Item("dataname").Value)
            ' The names and props lists pair up per debt, as in the creditor branch. Here __name
            ' comes from the grid row at deptorRowNumber.
            Dim listDocName As New ArrayList
            Dim listDocProps As New ArrayList
            For Each arId As Object In _generationContext.arDIds
                Dim docId As Guid = CType(arId, Guid)
                dateReport = DateTime.Now.AddSeconds(_generationContext.arDIds.IndexOf(docId))
                ' The debt row is loaded once per debt id, and its first row serves every
                ' "debitor" key of that debt.
                Dim cs1 As DeptorsDebtDS = DeptorDebtsBO.GetByID(docId)

                ' Like the creditor branch, each debt works on its own copy of the cache, so values
                ' set for one debt never reach the next or the shared cache.
                Dim paramC As InternalDS = CType(_generationContext.paramCache, InternalDS).Copy
                Dim docName As String = String.Empty

                For Each row As DataRow In paramC.Props.Rows
                    Dim tp As String = CStr(row.Item(2)).ToLower()
                    Dim part As String() = tp.Split(".")
                    ' Only keys whose first segment is "debitor" are filled. Every other row keeps
                    ' the value copied from the cache.
                    Dim isDeptor As Boolean = part(0) = "debitor"

                    If isDeptor Then
                        Dim dd As DeptorsDebtDS.DeptorsDebtRow = cs1.DeptorsDebt(0)
                        ' Any key containing the name fragment gets the raw DebitorName in
                        ' docName. The Morpher analysis decides whether FIO declension with gender
                        ' or the generic text declension is used.
                        If tp.IndexOf("name" & __name) > -1 Then
                            ' A failure in analysis or declension shows the error, resets the
                            ' cursor and leaves the method. No document is generated for any debt,
                            ' including debts already filled.
                            Try
                                docName = dd.DebitorName

                                Dim ss1 As New Slepov.Russian.Morpher.Склонятель()
                                Dim s1 As Slepov.Russian.Morpher.IСклоняемое = ss1.Проанализировать(docName)
                                Dim b_fio As Boolean = False
                                Dim b_female_fio As Boolean = False

                                If s1 IsNot Nothing Then
                                    b_fio = s1.ЯвляетсяФИО
                                    ' The gender test is a bit mask. The result is nonzero only
                                    ' when the Женский flag is set in РодЧисло, so a null analysis
                                    ' leaves both flags False.
                                    b_female_fio = (s1.РодЧисло And Slepov.Russian.Morpher.РодЧисло.Женский) <> 0
                                End If

                                If tp.IndexOf("name_tv_p" & __name) > -1 Then
                                    row.Item(5) = CStr(IIf(b_fio, _
                                                      ExclusionWordsName.GetFIOToPadezh(docName, OBVEVO.Domain.Declension.Padezh.Ablative, b_female_fio), _
                                                      GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(docName, OBVEVO.Domain.Declension.Padezh.Ablative)))
                                ElseIf tp.IndexOf("name_r_p" & __name) > -1 Then
                                    row.Item(5) = CStr(IIf(b_fio, _
                                                      ExclusionWordsName.GetFIOToPadezh(docName, OBVEVO.Domain.Declension.Padezh.Genitive, b_female_fio), _
                                                      GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(docName, OBVEVO.Domain.Declension.Padezh.Genitive)))
                                ElseIf tp.IndexOf("name_dat_p" & __name) > -1 Then
                                    row.Item(5) = CStr(IIf(b_fio, _
                                                      ExclusionWordsName.GetFIOToPadezh(docName, OBVEVO.Domain.Declension.Padezh.Dative, b_female_fio), _
                                                      GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(docName, OBVEVO.Domain.Declension.Padezh.Dative)))
                                ElseIf tp.IndexOf("name_v_p" & __name) > -1 Then
                                    row.Item(5) = CStr(IIf(b_fio, _
                                                      ExclusionWordsName.GetFIOToPadezh(docName, OBVEVO.Domain.Declension.Padezh.Accusative, b_female_fio), _
                                                      GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(docName, OBVEVO.Domain.Declension.Padezh.Accusative)))
                                Else
                                    ' A name key with no case fragment gets the name undeclined.
                                    row.Item(5) = docName
                                End If

                                ' Skips the remaining fragment tests so a name key is never
                                ' matched again further down.
                                Continue For
                            Catch ex As Exception
                                Alert.ShowErrorBox(ex)
                                Cursor = Cursors.Default
                                Exit Sub
                            End Try
                        End If
                        ' When inn or ogrn is null, the row keeps its cached value rather than
                        ' being cleared.
                        If tp.IndexOf("inn" & __name) > -1 Then
                            If Not dd.IsinnNull Then
                                row.Item(5) = dd.inn
                            End If
                        ElseIf tp.IndexOf("ogrn" & __name) > -1 Then
                            If Not dd.Isdebitor_ogrnNull Then
                                row.Item(5) = dd.debitor_ogrn
                            End If
                        ElseIf tp.IndexOf("address" & __name) > -1 Then
                            row.Item(5) = dd.DebitorAddress
                        ElseIf tp.IndexOf("sum" & __name) > -1 Then
                            ' The "sum" test also catches current_sum keys, because "current_sum"
                            ' contains "sum". The plain sum is written first and then replaced
                            ' below for current_sum.
                            row.Item(5) = dd.Summ

                            If tp.IndexOf("current_sum" & __name) > -1 Then
                                ' Each recorded deduction is subtracted only when it is not null.
                                ' For example, Summ 1000 with ExactSumm 200, sum_repaid_debtor 100
                                ' and sum_debited 50 gives 650.
                                Dim __sum As Double = dd.Summ

                                If Not dd.IsExactSummNull Then
                                    __sum -= dd.ExactSumm
                                End If
                                If Not dd.Issum_repaid_debtorNull Then
                                    __sum -= dd.sum_repaid_debtor
                                End If
                                If Not dd.Issum_debitedNull Then
                                    __sum -= dd.sum_debited
                                End If

                                row.Item(5) = __sum
                            End If
                        ElseIf tp.IndexOf("document_reason" & __name) > -1 Then
                            If Not dd.Isdebt_document_reasonNull Then
                                ' The plain reason text is written first. A key with a case
                                ' fragment then replaces it with the declined form, genitive,
                                ' dative or ablative.
                                row.Item(5) = dd.debt_document_reason

                                If tp.IndexOf("document_reason_r_p" & __name) > -1 Then
                                    row.Item(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(dd.debt_document_reason, OBVEVO.Domain.Declension.Padezh.Genitive)
                                ElseIf tp.IndexOf("document_reason_dat_p" & __name) > -1 Then
                                    row.Item(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(dd.debt_document_reason, OBVEVO.Domain.Declension.Padezh.Dative)
                                ElseIf tp.IndexOf("document_reason_tv_p" & __name) > -1 Then
                                    row.Item(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(dd.debt_document_reason, OBVEVO.Domain.Declension.Padezh.Ablative)
                                End If
                            End If
                        ElseIf tp.IndexOf("number_reason" & __name) > -1 Then
                            If Not dd.Isdebt_number_reasonNull Then
                                row.Item(5) = dd.debt_number_reason
                            End If
                        ElseIf tp.IndexOf("date_reason" & __name) > -1 Then
                            If Not dd.Isdebt_date_reasonNull Then
                                ' The date uses the short date format of the current culture,
                                ' followed by " г.".
                                row.Item(5) = CDate(dd.debt_date_reason).ToShortDateString() + " г."
                            End If
                        ElseIf tp.IndexOf("pretenzion_date" & __name) > -1 Then
                            If Not dd.Isdebt_pretenzionNull Then
                                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
                                ' The claim data is stored as JSON in debt_pretenzion. SendDate is
                                ' used, with " г." added, only when it is non-empty.
                                Dim debt_pretenzion As GARTARO.Domain.DebtorDebt.DebtPretenzionInfoData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtPretenzionInfoData)(dd.debt_pretenzion)
                                If Not String.IsNullOrEmpty(debt_pretenzion.SendDate) Then row.Item(5) = String.Format("{0} г.", debt_pretenzion.SendDate)
                            End If
                        ElseIf tp.IndexOf("series_and_number_executive_doc" & __name) > -1 Then
                            If Not dd.Isdebt_executive_documentsNull Then
                                Dim series_and_number_executive_doc As String = String.Empty
                                Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                                Dim debt_executive_documents As GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(dd.debt_executive_documents)
                                ' Series and number are joined with one space, so series "АБ" and
                                ' number "123" give "АБ 123".
                                If Not debt_executive_documents.DocSeries.Equals(String.Empty) Then series_and_number_executive_doc += debt_executive_documents.DocSeries
                                If Not debt_executive_documents.DocNumber.Equals(String.Empty) Then series_and_number_executive_doc = String.Format("{0} {1}", series_and_number_executive_doc, debt_executive_documents.DocNumber)
                                row.Item(5) = series_and_number_executive_doc
                            End If
                        ElseIf tp.IndexOf("dateexecutive_doc" & __name) > -1 Then
                            If Not dd.Isdebt_executive_documentsNull Then
                                Dim dateexecutive_doc As String = String.Empty
                                Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                                Dim debt_executive_documents As GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(dd.debt_executive_documents)
                                ' The executive document date is written only when it is not
                                ' empty, and the row otherwise keeps its cached value.
                                If Not debt_executive_documents.DocDate.Equals(String.Empty) Then row.Item(5) = String.Format("{0} г.", debt_executive_documents.DocDate)
                            End If
                        ElseIf tp.IndexOf("case_number" & __name) > -1 Then
                            ' collection_case_number is tested inside the case_number test because
                            ' it contains that fragment. It reads the court JSON. Any other
                            ' case_number key reads the bankruptcy JSON.
                            If tp.IndexOf("collection_case_number" & __name) > -1 Then
                                If Not dd.Isdebt_courtNull Then
                                    Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                                    Dim debt_court As GARTARO.Domain.DebtorDebt.DebtCourtData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtCourtData)(dd.debt_court)
                                    If Not debt_court.CaseNumber.Equals(String.Empty) Then row.Item(5) = debt_court.CaseNumber
                                End If
                            Else
                                If Not dd.Isdebtor_bankruptcyNull Then
                                    Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                                    Dim debtor_bankruptcy As GARTARO.Domain.DebtorDebt.DebitorBankruptcyData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebitorBankruptcyData)(dd.debtor_bankruptcy)
                                    If Not debtor_bankruptcy.CaseNumber.Equals(String.Empty) Then row.Item(5) = debtor_bankruptcy.CaseNumber
                                End If
                            End If
                        ElseIf tp.IndexOf("collection_case_court" & __name) > -1 Then
                            ' The plain court title is written first. The tvor and rod variants
                            ' then replace it with the ablative or genitive form when the title is
                            ' not empty.
                            If Not dd.Isdebt_courtNull Then
                                Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                                Dim debt_court As GARTARO.Domain.DebtorDebt.DebtCourtData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtCourtData)(dd.debt_court)
                                If Not debt_court.CourtTitle.Equals(String.Empty) Then row.Item(5) = debt_court.CourtTitle

                                If tp.IndexOf("collection_case_court_tvor" & __name) > -1 Then
                                    If Not debt_court.CourtTitle.Equals(String.Empty) Then
                                        row.Item(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(debt_court.CourtTitle, OBVEVO.Domain.Declension.Padezh.Ablative)
                                    End If
                                ElseIf tp.IndexOf("collection_case_court_rod" & __name) > -1 Then
                                    If Not debt_court.CourtTitle.Equals(String.Empty) Then
                                        row.Item(5) = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(debt_court.CourtTitle, OBVEVO.Domain.Declension.Padezh.Genitive)
                                    End If
                                End If

                            End If
                        ElseIf tp.IndexOf("date_of_action" & __name) > -1 Then
                            ' The filing date comes from the same court JSON and gets " г." added
                            ' when present.
                            If Not dd.Isdebt_courtNull Then
                                Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                                Dim debt_court As GARTARO.Domain.DebtorDebt.DebtCourtData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtCourtData)(dd.debt_court)
                                If Not debt_court.SendDate.Equals(String.Empty) Then row.Item(5) = String.Format("{0} г.", debt_court.SendDate)
                            End If

                        ElseIf tp.IndexOf("fio_of_bailiff") > -1 Then
                            ' The bailiff keys are matched without the __name suffix, so they
                            ' apply to whichever debitor slot contains them. The plain name is
                            ' written first, and r_p or d_p keys replace it with the FIO declined
                            ' with gender.
                            If Not dd.Isdebt_executive_documentsNull Then
                                Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                                Dim debt_executive_documents As GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(dd.debt_executive_documents)

                                If Not String.IsNullOrEmpty(debt_executive_documents.NameOfTheBailiff) Then row.Item(5) = debt_executive_documents.NameOfTheBailiff

                                Dim __r_padezh As Boolean = tp.IndexOf("fio_of_bailiff_r_p") > -1
                                Dim __d_padezh As Boolean = tp.IndexOf("fio_of_bailiff_d_p") > -1

                                ' The Morpher analysis runs only for the declined forms. b_fio is
                                ' computed but only the gender flag is passed on.
                                If __r_padezh OrElse __d_padezh Then
                                    Dim ss1 As New Slepov.Russian.Morpher.Склонятель()
                                    Dim s1 As Slepov.Russian.Morpher.IСклоняемое = ss1.Проанализировать(debt_executive_documents.NameOfTheBailiff)
                                    Dim b_female_fio As Boolean = False
                                    Dim b_fio As Boolean = False

                                    If s1 IsNot Nothing Then
                                        b_fio = s1.ЯвляетсяФИО
                                        b_female_fio = (s1.РодЧисло And Slepov.Russian.Morpher.РодЧисло.Женский) <> 0
                                    End If

                                    If __r_padezh Then
                                        If Not String.IsNullOrEmpty(debt_executive_documents.NameOfTheBailiff) Then
                                            row.Item(5) = ExclusionWordsName.GetFIOToPadezh(debt_executive_documents.NameOfTheBailiff, OBVEVO.Domain.Declension.Padezh.Genitive, b_female_fio)
                                        End If
                                    ElseIf __d_padezh Then
                                        If Not String.IsNullOrEmpty(debt_executive_documents.NameOfTheBailiff) Then
                                            row.Item(5) = ExclusionWordsName.GetFIOToPadezh(debt_executive_documents.NameOfTheBailiff, OBVEVO.Domain.Declension.Padezh.Dative, b_female_fio)
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf tp.IndexOf("enforcement_proceedings_number") > -1 Then
                            ' The enforcement proceedings number is matched without the suffix and
                            ' written only when present in the executive documents JSON.
                            If Not dd.Isdebt_executive_documentsNull Then
                                Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                                Dim debt_executive_documents As GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(dd.debt_executive_documents)
                                If Not String.IsNullOrEmpty(debt_executive_documents.NumberOfEnforcementProceedings) Then row.Item(5) = debt_executive_documents.NumberOfEnforcementProceedings
                            End If
                        ElseIf tp.IndexOf("date_of_enforcement_proceedings") > -1 Then
                            ' The initiation date is matched without the suffix and written with "
                            ' г." when present.
                            If Not dd.Isdebt_executive_documentsNull Then
                                Dim serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                                Dim debt_executive_documents As GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(dd.debt_executive_documents)
                                If Not String.IsNullOrEmpty(debt_executive_documents.DateOfInitiationOfEnforcementProceedings) Then row.Item(5) = debt_executive_documents.DateOfInitiationOfEnforcementProceedings + " г."
                            End If
                        End If
                    End If
                Next


                ' docName is DebitorName when a name key matched for this debt, and empty
                ' otherwise.
                listDocName.Add(docName)
                Dim ds As DataSet = CType(paramC.Props, InternalDS.PropsDataTable).DataSet.Copy
                listDocProps.Add(ds.Tables(CType(paramC.Props, InternalDS.PropsDataTable).TableName))

            Next

            ' One call covers every debt, with True as the fifth argument, which no other branch
            ' passes.
            GenerateDocumentsWithOptions([each], dateReport, listDocName, listDocProps, True, False, False, False)
        ElseIf _generationContext.arWIds.Count > 0 Then
            ' Builds one <workers> XML document holding a node for each worker from
            ' PrepareWorkerNode. A worker whose node comes back as Nothing is left out.
            Dim doc As XmlNode
            Dim xansw As New XmlDocument
            Dim root As XmlNode = xansw.CreateElement("workers")
            xansw.AppendChild(root)

            Dim FirstWorkerNameInList As String = ""
            For Each workerId As Guid In _generationContext.arWIds
                Dim cs1 As WorkerDS.WorkerRow = WorkerBO.GetById(workerId).Worker(0)
                ' Overwritten on every pass, so after the loop it holds the last worker's name. It
                ' is used only when exactly one worker was selected.
                FirstWorkerNameInList = StringUtils.FullName(cs1.firstname, cs1.middlename, cs1.lastname)
                ' The manager procedure row is fetched again for each worker and passed to
                ' PrepareWorkerNode.
                doc = WorkerBO.PrepareWorkerNode(cs1, xansw, ManagerProcedureBO.GetById(_managerId, _procedureId2, ContextId).ManagerProcedure(0))
                If Not doc Is Nothing Then
                    root.AppendChild(doc)
                End If
            Next

            For Each row As DataRow In _generationContext.paramCache.Props.Rows
                Dim tp As String = CStr(row.Item(2)).ToLower()
                Dim neededProps As String() = tp.Split(".")

                If neededProps(0).ToLower() = "workers" Then
                    ' Every "workers" row in the shared cache receives the whole XML before the
                    ' document is generated.
                    row.Item(5) = xansw.InnerXml
                End If

            Next
            GenerateAndOpenDocument([each], dateReport, "", "", False, Nothing, False, False)

            'исправляется проблема
            For Each row As DataRow In _generationContext.paramCache.Props.Rows
                Dim tp As String = CStr(row.Item(2)).ToLower()
                Dim neededProps As String() = tp.Split(".")

                ' After generation, the XML is replaced by "список" for several workers or by the
                ' one worker's name, so the XML does not stay in the cache.
                If neededProps(0).ToLower() = "workers" Then

                    If _generationContext.arWIds.Count > 1 Then
                        row.Item(5) = "список"
                    Else
                        row.Item(5) = FirstWorkerNameInList
                    End If

                End If

            Next


        ElseIf _generationContext.arUSIds.Count > 0 Then

            ' The first creditor's params are written into the cache, and its name becomes the
            ' fallback summary. The summary row is found by one fixed prop id, with a second id as
            ' the fallback.
            Dim __name As String = GenerationBO.SetParamsForCreditor(CType(_generationContext.arUSIds(0), Guid), _generationContext.paramCache.Props)
            Dim pr As InternalDS.PropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, Util.ConvertLongToGuid(316&))

            If pr Is Nothing Then pr = PropsBO.FindPropsRow(_generationContext.paramCache.Props, Util.ConvertLongToGuid(509&))

            ' The package setting decides between one batch for all contacts and a separate
            ' document per contact.
            If Settings.Instance.ASomeContactInPackage Then

                If [each] = Util.ConvertLongToGuid(209&) OrElse _
                   [each] = Util.ConvertLongToGuid(416&) Then

                    ' Two bulletin item ids get one document per contact through
                    ' GenerateForEachContact.
                    GenerateForEachContact(_generationContext.arUSIds, [each], dateReport)

                ElseIf _generationContext.arAIIds.Count > 0 Then
                    GenerateAgendaPackage(_generationContext.arUSIds, [each], dateReport)
                Else
                    Dim arq As New ArrayList
                    Dim arc As New ArrayList
                    ' SetParamsForAgendaAndRepr fills arq and arc. arc is then passed in the names
                    ' position and arq in the props position.
                    GenerationBO.SetParamsForAgendaAndRepr(_procedureId, _generationContext.arUSIds, _
                                                           _generationContext.paramCache, Nothing, [each], _
                                                           arq, arc)

                    GenerateDocumentsWithOptions([each], dateReport, arc, arq, False, True, False, False)
                End If

                ' The archive is reloaded only after the package path.
                LoadArchive()
            Else

                For Each idObj As Object In _generationContext.arUSIds
                    Dim docId As Guid = CType(idObj, Guid)
                    ' Each contact rewrites the shared cache before its document. __name ends as
                    ' the last contact's name.
                    __name = GenerationBO.SetParamsForCreditor(docId, _generationContext.paramCache.Props)

                    If [each] = Util.ConvertLongToGuid(209&) OrElse _
                       [each] = Util.ConvertLongToGuid(416&) Then

                        GenerateBulletinDocument(docId, [each], dateReport, __name)
                    Else
                        If _generationContext.arAIIds.Count > 0 Then
                            Dim list As New ArrayList
                            list.Add(docId)
                            ' GenerateAgendaPackage takes a list, so the single id is wrapped in a
                            ' one-entry ArrayList.
                            GenerateAgendaPackage(list, [each], dateReport)
                        Else
                            GenerationBO.SetParamsForAgendaAndRepr(_procedureId, docId, _generationContext.paramCache.Props, Nothing, [each])
                            GenerateAndOpenDocument([each], dateReport, "", "", False, Nothing, False, False)
                        End If
                    End If
                Next
            End If

            ' With one creditor the summary row gets that creditor's name. With several it gets
            ' "список".
            If pr IsNot Nothing Then
                If _generationContext.arUSIds.Count > 1 Then
                    pr.value = "список"
                Else
                    pr.value = __name
                End If
            End If
        ElseIf _generationContext.arAIIds.Count > 0 Then
            ' Agenda items without creditors are generated once, with Guid.Empty standing in the
            ' list passed to GenerateAgendaPackage.
            Dim list As New ArrayList
            list.Add(Guid.Empty)
            GenerateAgendaPackage(list, [each], dateReport)
        ElseIf _generationContext.arIGIds.Count > 0 Then

            ' Builds an <itemgroup> XML with a <groupname> line, one <group> per selected group
            ' holding its item nodes, and then totals and table markers.
            Dim doc As XmlNode
            Dim xansw As New XmlDocument
            Dim root As XmlNode = xansw.CreateElement("itemgroup")
            Dim gname As XmlNode = xansw.CreateElement("groupname")

            Dim igName As String = ""
            For Each arId As Guid In _generationContext.arIGIds
                Dim cs1 As ItemGroupDS.ItemGroupRow = ItemGroupBO.GetById(arId).ItemGroup(0)
                ' Names are joined with ", ", so groups A and B give "A, B".
                If igName <> "" Then
                    igName = igName & ", "
                End If
                igName = igName & cs1.name
            Next
            gname.InnerText = igName
            root.AppendChild(gname)
            xansw.AppendChild(root)

            Dim count As Integer = 0
            Dim sum_permanent As Double = 0.0
            Dim sum_avail As Double = 0.0
            Dim quantity_permanent As Double = 0.0
            Dim quantity_avail As Double = 0.0
            Dim empty As Boolean = True
            Dim items As List(Of ItemListDS.ItemListRow) = New List(Of ItemListDS.ItemListRow)
            For Each arId As Guid In _generationContext.arIGIds
                Dim ig As Xml.XmlNode = xansw.CreateElement("group")
                Dim cs1 As ItemGroupDS.ItemGroupRow = ItemGroupBO.GetById(arId).ItemGroup(0)

                Dim n_name As XmlNode = xansw.CreateElement("name")
                n_name.InnerText = cs1.name
                ig.AppendChild(n_name)

                Dim itemlist As ItemListDS = ItemListBO.GetByGroup(_procedureId, arId)

                ' Items in the deleted data state are excluded from the table, the count and every
                ' total.
                For Each rowil As ItemListDS.ItemListRow In itemlist.ItemList.Where(Function(d) d.data_state_id <> DataStateBO.GetDeletedState())
                    Dim s_parm As Double = 0.0
                    Dim s_avail As Double = 0.0
                    Dim q_parm As Double = 0.0
                    Dim q_avail As Double = 0.0
                    ' count runs across all groups, so numbering continues. If group one has three
                    ' items, group two starts at 4.
                    count += 1
                    ' The four locals start at zero for each item. After PrepareItemListNode they
                    ' are added to the running totals for sums and quantities.
                    doc = ItemListBO.PrepareItemListNode(rowil, xansw, s_parm, s_avail, q_parm, q_avail)
                    sum_permanent += s_parm
                    sum_avail += s_avail
                    quantity_permanent += q_parm
                    quantity_avail += q_avail
                    Dim numberNode As XmlNode = xansw.CreateElement("number")
                    numberNode.InnerText = count.ToString
                    doc.AppendChild(numberNode)
                    ig.AppendChild(doc)
                    empty = False
                Next
                root.AppendChild(ig)
            Next

            doc = xansw.CreateElement("count_permanent")
            ' Quantities are written with ToString in the current culture, while the sums go
            ' through Util.FormatCurrency.
            doc.InnerText = quantity_permanent.ToString
            root.AppendChild(doc)

            doc = xansw.CreateElement("summ_permanent")
            doc.InnerText = Util.FormatCurrency(sum_permanent)
            root.AppendChild(doc)

            doc = xansw.CreateElement("count_avail")
            doc.InnerText = quantity_avail.ToString
            root.AppendChild(doc)

            doc = xansw.CreateElement("summ_avail")
            doc.InnerText = Util.FormatCurrency(sum_avail)
            root.AppendChild(doc)

            doc = xansw.CreateElement("total_number_text")
            ' The item count, permanent quantity and permanent sum are also spelled out in words
            ' by RusNumber.NumberToString.
            doc.InnerText = GARTARO.Data.CS.Documents.RusNumber.NumberToString(count)
            root.AppendChild(doc)

            doc = xansw.CreateElement("total_quantity_text")
            doc.InnerText = GARTARO.Data.CS.Documents.RusNumber.NumberToString(quantity_permanent)
            root.AppendChild(doc)

            doc = xansw.CreateElement("total_sum_text")
            doc.InnerText = GARTARO.Data.CS.Documents.RusNumber.NumberToString(sum_permanent)
            root.AppendChild(doc)

            ' Only the permanent sum feeds the kopeck field. The available sum appears nowhere in
            ' words.
            doc = xansw.CreateElement("total_penny")
            ' Kopecks are the total in kopecks, rounded, taken modulo 100 and padded to two
            ' digits; 1234.5 gives "50".
            doc.InnerText = String.Format("{0:00}", System.Math.Round(sum_permanent * 100) Mod 100)
            root.AppendChild(doc)

            ' emptyTable is added when no item survived the filter in any group. multiTable is
            ' added only when items exist and more than one group was selected.
            If empty Then
                doc = xansw.CreateElement("emptyTable")

                root.AppendChild(doc)
            ElseIf _generationContext.arIGIds.Count > 1 Then
                doc = xansw.CreateElement("multiTable")
                root.AppendChild(doc)
            End If

            ' All "itemgroup" rows receive the XML, but row_x keeps only the last match, so only
            ' that row gets the summary after generation.
            Dim row_x As DataRow = Nothing
            For Each row As DataRow In _generationContext.paramCache.Props.Rows
                Dim tp As String = CStr(row.Item(2)).ToLower()
                Dim neededProps As String() = tp.Split(".")

                If neededProps(0).ToLower() = "itemgroup" Then
                    row_x = row
                    row_x.Item(5) = xansw.InnerXml
                End If

            Next
            GenerateAndOpenDocument([each], dateReport, "", "", False, Nothing, False, False)
            ' After generation the row is reset to "список" for several groups or to the single
            ' group name.
            If row_x IsNot Nothing Then
                If _generationContext.arIGIds.Count > 1 Then
                    row_x.Item(5) = "список"
                Else
                    row_x.Item(5) = igName
                End If
            End If
        ElseIf [each] = Util.ConvertLongToGuid(209&) OrElse _
               [each] = Util.ConvertLongToGuid(416&) Then

            ' A bulletin item with no creditor selected is generated once, with Guid.Empty and an
            ' empty name.
            GenerateBulletinDocument(Guid.Empty, [each], dateReport, "")
        ElseIf [each] = Util.ConvertLongToGuid(10360&) OrElse _
               [each] = Util.ConvertLongToGuid(10399&) OrElse _
               [each] = Util.ConvertLongToGuid(486&) OrElse _
               [each] = Util.ConvertLongToGuid(487&) OrElse _
               [each] = Util.ConvertLongToGuid(488&) OrElse _
               [each] = Util.ConvertLongToGuid(489&) OrElse _
               [each] = Util.ConvertLongToGuid(490&) OrElse _
               [each] = Util.ConvertLongToGuid(491&) OrElse _
               [each] = Util.ConvertLongToGuid(492&) OrElse _
               [each] = Util.ConvertLongToGuid(493&) OrElse _
               [each] = Util.ConvertLongToGuid(494&) Then

            ' These deal items fill the "deal_info" row with XML-like fragments for the
            ' counterparty, the contract and the transfers.
            Dim re_des As InternalDS.PropsRow

            Dim entryPurchaseAgreement As New StringBuilder
            re_des = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deal_info")

            ' _contextName carries the deal as JSON, read into Сделки through Newtonsoft.Json.
            ' When it is null or empty, every fragment gets an underscore placeholder instead.
            If Not String.IsNullOrEmpty(_contextName) Then
                Dim currentDeal As Сделки = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Сделки)(_contextName)

                ' SecurityElement.Escape replaces XML special characters in each value, so "A & B"
                ' becomes "A &amp; B".
                entryPurchaseAgreement.Append("<name>" & System.Security.SecurityElement.Escape(currentDeal.Контрагент.Наименование) & "</name>\r\n")
                entryPurchaseAgreement.Append("<inn>" & System.Security.SecurityElement.Escape(currentDeal.Контрагент.Инн) & "</inn>\r\n")
                entryPurchaseAgreement.Append("<address>" & System.Security.SecurityElement.Escape(currentDeal.Контрагент.Адрес) & "</address>\r\n")

                Dim р As New Slepov.Russian.Morpher.Склонятель()
                Dim fio As String = currentDeal.Контрагент.Наименование
                ' A null analysis leaves isFio False, and the name is then used undeclined.
                Dim xx1 As Slepov.Russian.Morpher.IСклоняемое = р.Проанализировать(fio)
                Dim isFio As Boolean = False
                Dim female As Boolean = False

                If xx1 IsNot Nothing Then
                    isFio = xx1.ЯвляетсяФИО
                    female = (xx1.РодЧисло And Slepov.Russian.Morpher.РодЧисло.Женский) <> 0
                End If

                ' Only names recognised as an FIO are declined, with gender, into ablative,
                ' genitive and dative. Any other name is repeated unchanged in all three tags.
                fio = IIf(isFio, ExclusionWordsName.GetFIOToPadezh(currentDeal.Контрагент.Наименование, OBVEVO.Domain.Declension.Padezh.Ablative, female), currentDeal.Контрагент.Наименование)
                entryPurchaseAgreement.Append("<name_tp>" & System.Security.SecurityElement.Escape(fio) & "</name_tp>\r\n")

                fio = IIf(isFio, ExclusionWordsName.GetFIOToPadezh(currentDeal.Контрагент.Наименование, OBVEVO.Domain.Declension.Padezh.Genitive, female), currentDeal.Контрагент.Наименование)
                entryPurchaseAgreement.Append("<name_rp>" & System.Security.SecurityElement.Escape(fio) & "</name_rp>\r\n")

                fio = IIf(isFio, ExclusionWordsName.GetFIOToPadezh(currentDeal.Контрагент.Наименование, OBVEVO.Domain.Declension.Padezh.Dative, female), currentDeal.Контрагент.Наименование)
                entryPurchaseAgreement.Append("<name_dp>" & System.Security.SecurityElement.Escape(fio) & "</name_dp>\r\n")

                ' Empty contract fields get fixed underscore blanks so the printed form keeps a
                ' place to fill in by hand.
                If Not String.IsNullOrEmpty(currentDeal.Договор.Название) Then
                    entryPurchaseAgreement.Append("<name_dogovor>" & System.Security.SecurityElement.Escape(currentDeal.Договор.Название) & "</name_dogovor>\r\n")
                Else
                    entryPurchaseAgreement.AppendFormat("<name_dogovor>________________________</name_dogovor>\r\n")
                End If

                If Not String.IsNullOrEmpty(currentDeal.Договор.Номер) Then
                    entryPurchaseAgreement.Append("<number_dogovor>" & System.Security.SecurityElement.Escape(currentDeal.Договор.Номер) & "</number_dogovor>\r\n")
                Else
                    entryPurchaseAgreement.AppendFormat("<number_dogovor>____________</number_dogovor>\r\n")
                End If

                If Not String.IsNullOrEmpty(currentDeal.Договор.Дата) Then
                    entryPurchaseAgreement.Append("<date_dogovor>" & System.Security.SecurityElement.Escape(currentDeal.Договор.Дата) & " г.</date_dogovor>\r\n")
                Else
                    entryPurchaseAgreement.AppendFormat("<date_dogovor>__.__.____ г.</date_dogovor>\r\n")
                End If

                ' With no Исполнение entries, the transfer info gets an underscore placeholder.
                If currentDeal.Исполнение.Count = 0 Then
                    entryPurchaseAgreement.AppendFormat("<transfer_info>________________________</transfer_info>\r\n")
                Else

                    Dim transferInfo As String = String.Empty
                    Dim allIncome As Integer = 0
                    Dim allSpending As Integer = 0

                    ' Entries with Приходящие True count as incoming, and all others count as
                    ' outgoing.
                    For Each denial In currentDeal.Исполнение
                        If denial.Приходящие = True Then
                            allIncome += 1
                        Else
                            allSpending += 1
                        End If
                    Next

                    ' At most one of each calls BuildDealDescription with False, and more than one
                    ' of either calls it with True. For example, one incoming and one outgoing
                    ' give False, and two incoming give True. The two conditions cover every case.
                    If allSpending <= 1 AndAlso allIncome <= 1 Then
                        'Информация о переводе (единичном переводе) денежных средств: Обозначение документа, подтверждающего осуществление перевода, номер, дата перевода денежных средств. 
                        transferInfo = BuildDealDescription(currentDeal, False)
                    ElseIf allSpending > 1 OrElse allIncome > 1 Then
                        'Информация о переводах денежных средств: Обозначение документа, подтверждающего осуществление перевода, номер, дата перевода денежных средств. (Сумма поступивших/израсходованных средств составляет ______ рублей).
                        transferInfo = BuildDealDescription(currentDeal, True)
                    End If

                    ' The transfer text from BuildDealDescription is inserted without passing
                    ' through Escape.
                    entryPurchaseAgreement.Append("<transfer_info>" & transferInfo & "</transfer_info>\r\n")

                End If

                ' The finished fragment replaces the value of the deal_info row.
                re_des.value = entryPurchaseAgreement.ToString

            Else

                ' The placeholder set mirrors the filled tags, so the template finds the same
                ' element names either way.
                entryPurchaseAgreement.AppendFormat("<name>________________</name>\r\n")
                entryPurchaseAgreement.AppendFormat("<inn>________________</inn>\r\n")
                entryPurchaseAgreement.AppendFormat("<address>________________</address>\r\n")
                entryPurchaseAgreement.AppendFormat("<name_tp>____________</name_tp>\r\n")
                entryPurchaseAgreement.AppendFormat("<name_rp>____________</name_rp>\r\n")
                entryPurchaseAgreement.AppendFormat("<name_dp>____________</name_dp>\r\n")
                entryPurchaseAgreement.AppendFormat("<name_dogovor>____________</name_dogovor>\r\n")
                entryPurchaseAgreement.AppendFormat("<number_dogovor>________________</number_dogovor>\r\n")

                Dim emptyDag As String = "__.__.____ г."

                entryPurchaseAgreement.AppendFormat("<date_dogovor>" & emptyDag & "</date_dogovor>\r\n")
                entryPurchaseAgreement.AppendFormat("<transfer_info>________________</transfer_info>\r\n")

                re_des.value = entryPurchaseAgreement.ToString

            End If

            GenerateAndOpenDocument([each], dateReport, "", "", False, Nothing, False, False)

        ElseIf [each] = Util.ConvertLongToGuid(215&) Then
            ' The fee item reads four inputs from the cache. Each falls back when its row is
            ' missing or its value does not parse: balance 0, employees 0, territory factor 1.0
            ' and security level NotSet.
            Dim formulaDebtorBalancePriceParam As InternalDS.PropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptorbalanceprice")

            Dim debtorBalancePrice As Double = 0
            If Not formulaDebtorBalancePriceParam Is Nothing Then
                Try
                    debtorBalancePrice = Convert.ToDouble(StringUtil.ParseCurrency(formulaDebtorBalancePriceParam.value))
                Catch ex As Exception
                    debtorBalancePrice = 0
                End Try
            End If

            formulaDebtorBalancePriceParam = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptoremployer")

            Dim debtorEmployeesCount As Integer = 0
            If Not formulaDebtorBalancePriceParam Is Nothing Then
                Try
                    ' An employee count that does not parse falls back to 0.
                    debtorEmployeesCount = StringUtil.ParseInt(formulaDebtorBalancePriceParam.value)
                Catch ex As Exception
                    debtorEmployeesCount = 0
                End Try
            End If

            formulaDebtorBalancePriceParam = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptorterritoryfactor")

            Dim debtorTerritoryFactor As Double = 1.0
            If Not formulaDebtorBalancePriceParam Is Nothing Then
                Try
                    ' Double.Parse uses the current culture, so the decimal separator must match
                    ' it. A value such as "1,5" under a dot culture falls back to 1.0.
                    debtorTerritoryFactor = Double.Parse(formulaDebtorBalancePriceParam.value)
                Catch ex As Exception
                    debtorTerritoryFactor = 1.0
                End Try
            End If

            formulaDebtorBalancePriceParam = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptorsecuritylevel")
            Dim debtorSecurityLevel As DBCommon.SecurityLevels = DBCommon.SecurityLevels.NotSet
            If Not formulaDebtorBalancePriceParam Is Nothing Then
                Try
                    ' The level is looked up by name, and any exception leaves NotSet.
                    debtorSecurityLevel = DBCommon.SecurityLevelByName(formulaDebtorBalancePriceParam.value)
                Catch ex As Exception
                    debtorSecurityLevel = DBCommon.SecurityLevels.NotSet
                End Try
            End If

            formulaDebtorBalancePriceParam = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "feeformula")

            ' The formula XML from ManagerFee is built from the four inputs and stored in the
            ' "feeformula" row before the document is generated.
            Dim managerFeeInput As ManagerFee.Input = New ManagerFee.Input(debtorBalancePrice, debtorEmployeesCount, debtorTerritoryFactor, debtorSecurityLevel)
            formulaDebtorBalancePriceParam.value = ManagerFee.Instance.GetManagerFeeFormulaXml(managerFeeInput)

            GenerateAndOpenDocument([each], dateReport, "", "", False, Nothing, False, False)

        Else

            ' Every other item produces one document from the cache as it stands, honouring the
            ' manager-sign checkbox.
            GenerateAndOpenDocument([each], dateReport, "", "", False, Nothing, False, cbAddManagerSign.Checked)
        End If

        ' Runs after every branch that completes normally. When the done box is unchecked, the
        ' report text is rebuilt from _procedureId and _actionId, replacing what the field held.
        If Not chkDone.Checked Then txtActionReport.Text = OBVEVO.Reports.OMGenerator.GenerateActionReport(_procedureId, _actionId)
    End Sub

#End Region

End Class
End Namespace
