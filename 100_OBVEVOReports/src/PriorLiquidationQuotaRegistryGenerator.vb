' Builds the XML text for the parameters of a creditor registry document; every queue query here
' is for queue 50, at the first selected date, and reads its parts through fixed parameter names.
' The constructor stores the inputs and reloads two Shared fields, the last-comments list and the
' percent-precision flag, so the most recently built instance decides their values for every
' instance. The base generator calls PreparePreconstructedParameterEx once per template row. That
' method matches the upper-cased data name and either computes the value itself or hands the row
' to the base class. The Prepare methods each query the registry facade or the business objects
' and join one <row> element per record. Free text inside a row goes into CDATA sections, with
' "]]>" broken up first.
Imports System.Collections.Generic
Imports System.Text
Imports System.Xml
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Public Class PriorLiquidationQuotaRegistryGenerator
    Inherits BaseGenerator

    ''' <summary>
    ''' Only element 0 is used as the registry date by the dispatcher, so every queue parameter
    ''' needs the array to hold at least one date or indexing throws.
    ''' </summary>
    Private ReadOnly _SelectedDates As Date()
    ''' <summary>
    ''' Nothing, an empty string and a real name produce three different markers in
    ''' SENDINGMANAGERNAME, so the difference between Nothing and "" matters here.
    ''' </summary>
    Private ReadOnly _senderName As String
    Private ReadOnly _option As Byte
    Private ReadOnly _ProcedureTypeName As String
    ''' <summary>
    ''' Ends as the latest of the selected dates; starting from Date.MinValue means any supplied
    ''' date replaces it.
    ''' </summary>
    Private ReadOnly _ProcedureCreateDate As Date = Date.MinValue
    ''' <summary>
    ''' When not empty, it must be Guid text: PrepareRegistryNewQueueClaim builds a Guid from it,
    ''' and a malformed value throws there.
    ''' </summary>
    Private ReadOnly _CreditorId As String = String.Empty
    ''' <summary>
    ''' Shared, yet written by every constructor, so the most recently constructed generator decides
    ''' whether history percentages get a computed precision for all instances.
    ''' </summary>
    Private Shared _checkSignCountForPercent As Boolean

    ''' <summary>
    ''' Goes into SHOW_COMMENTS through VB's Boolean-to-String conversion, which yields "True" or
    ''' "False".
    ''' </summary>
    Public ShowComments As Boolean = False
    ''' <summary>
    ''' Written as a CDATA section for CREDITOR_NAME; set it before the parameters are prepared.
    ''' </summary>
    Public CreditorName As String = String.Empty
    ''' <summary>
    ''' Shared and replaced in each constructor with the last comments of that procedure. The
    ''' history and pledge-total calculations read whichever list was loaded last.
    ''' </summary>
    Private Shared _rowsColcList As New List(Of ManagerProcedureLastComment)
    ''' <summary>
    ''' Index i of the list from CreditorBO.GetCreditorInfo is written under the element name at
    ''' index i, so the order and the count of six must match that list.
    ''' </summary>
    Private Shared creditor_fields As String() = New String() {"creditor_fio", "creditor_rekv", "creditor_adr1", "creditor_adr2", "director", "bank_rekv"}

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="ProcID">Procedure Identifiers</param>
    ''' <param name="SelectedDates">Set of info dates of registry</param>
    ''' <param name="SendingManagerName">Name of sending manager</param>
    ''' <param name="SelectedOption">Selected option Regustry (0 - default option)</param>
    ''' <param name="CreditorId">Creditor Id</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ProcID As LongMgrProcID, ByVal SelectedDates As Date(), ByVal SendingManagerName As String, ByVal SelectedOption As Byte, ByVal CreditorId As String, ByVal DocumentId As Guid, Optional ByVal ProcedureTypeName As String = "", Optional ByVal checkSignCountForPercent As Boolean = False)
        ' The ids come from ProcID; the remaining base arguments are fixed (False, Date.MinValue,
        ' False).
        MyBase.New(DocumentId, ProcID.ManProcID, ProcID.ManagerID, ProcID.DeptorID, ProcID.ProcedureID, False, Date.MinValue, False)
        _SelectedDates = SelectedDates
        _senderName = SendingManagerName
        _option = SelectedOption
        _ProcedureTypeName = ProcedureTypeName

        _CreditorId = CreditorId

        _checkSignCountForPercent = checkSignCountForPercent
        ' Loaded once, at construction, so comments saved after the generator is built do not
        ' appear in the history or summary output.
        _rowsColcList = ManagerProcedureLastComment.GetAll(DB.g_Connection, ProcID.ManProcID)

        ' Keeps the maximum. With two dates, the later one wins whatever its position in the
        ' array.
        For Each dt As Date In _SelectedDates
            If _ProcedureCreateDate < dt Then
                _ProcedureCreateDate = dt
            End If
        Next


    End Sub


    ''' <summary>
    ''' Upper-casing the data name makes the match case-insensitive. Handled names set value and
    ''' fall through to the single AddPropsRow at the end. LINK adds its own row and returns.
    ''' Unknown names go to the base class and return without a row being added here.
    ''' </summary>
    Protected Overrides Sub PreparePreconstructedParameterEx(ByVal ADocumentID As System.Guid, ByVal PreparedParameters As OBVEVO.Data.InternalDS.PropsDataTable, ByVal row As OBVEVO.Data.ParamsDS.ParamsRow)
        Dim value As String = String.Empty
        Select Case row.dataname.ToUpper()
            Case "REGISTRYNEW.LINK"
                ' Raw markup, not CDATA, pointing to filelist.xml inside SupportFolderName. It is
                ' the only row added with True as the eighth argument.
                value = "<" & "link rel=""File-List"" href=""" & Me.SupportFolderName & "\filelist.xml" & """>"
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, value, row.param_id, True, row.visible)
                Return
            Case "REGISTRYNEW.CREDITOR_ID"
                value = _CreditorId
            Case "REGISTRYNEW.SHOW_COMMENTS"
                value = ShowComments
            Case "REGISTRYNEW.DATE"
                ' Uses the current culture's short date format plus the " г." suffix. Replacing
                ' "]]>" with "]] >" before wrapping stops the text from ending the CDATA section
                ' early; the same guard is used throughout the file.
                value = New XmlDocument().CreateCDataSection((_SelectedDates(0).ToShortDateString() + " г.").Replace("]]>", "]] >")).OuterXml
            Case "REGISTRYNEW.CREDITOR_NAME"
                Dim xmlDoc As New XmlDocument
                ' value is still empty here, so += gives the same result as a plain assignment.
                value += xmlDoc.CreateCDataSection(CreditorName.Replace("]]>", "]] >")).OuterXml
            Case "REGISTRYNEW.THIRDQUEUEINFOP1", "REGISTRYNEW.THIRDQUEUEINFOP2", "REGISTRYNEW.THIRDQUEUEINFOP4"
                ' The upper-cased name is passed on because each helper decides its queue part by
                ' matching the exact upper-case strings.
                value = PrepareRegistryNewQueueInfo(row.dataname.ToUpper, ManagerID, ProcedureID, DeptorID, _SelectedDates(0))
            Case "REGISTRYNEW.THIRDQUEUECLAIMP1", "REGISTRYNEW.THIRDQUEUECLAIMP2", "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.THIRDQUEUECLAIMP4"
                value = PrepareRegistryNewQueueClaim(row.dataname.ToUpper, ManagerID, ProcedureID, DeptorID, _SelectedDates(0))
            Case "REGISTRYNEW.THIRDQUEUECLAIMPAWN"
                value = PrepareRegistryNewQueueClaimPawn(row.dataname.ToUpper, ManagerID, ProcedureID, DeptorID, _SelectedDates(0))
            Case "REGISTRYNEW.THIRDQUEUECLAIMHISTP1", "REGISTRYNEW.THIRDQUEUECLAIMHISTP2", "REGISTRYNEW.THIRDQUEUECLAIMHISTP3", "REGISTRYNEW.THIRDQUEUECLAIMHISTP4"
                value = PrepareRegistryNewQueueClaimHist(row.dataname.ToUpper, ManagerID, ProcedureID, DeptorID, _SelectedDates(0))
            Case "REGISTRYNEW.SENDINGMANAGERNAME"
                Dim xmlDoc As New XmlDocument
                ' Three outcomes: Nothing gives <empty/>, "" gives <blankline/>, and any other
                ' name gives <ok/> followed by the name in CDATA inside <name>.
                If _senderName Is Nothing Then
                    value = "<empty/>"
                ElseIf _senderName = String.Empty Then
                    value = "<blankline/>"
                Else
                    value = "<ok/>" + "<name>" + xmlDoc.CreateCDataSection(_senderName.Replace("]]>", "]] >")).OuterXml + "</name>"
                End If
            ' The four summary names map to parts 1 to 4 inside PrepareRegistryNewQueueSummary.
            Case "REGISTRYNEW.SUMMARY31", "REGISTRYNEW.SUMMARY32", "REGISTRYNEW.SUMMARY33", "REGISTRYNEW.SUMMARY34"
                value = PrepareRegistryNewQueueSummary(row.dataname.ToUpper, ManagerID, ProcedureID, DeptorID, _SelectedDates(0))
            Case Else
                MyBase.PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)
                Return
        End Select
        ' Every case that did not return adds its row here with False as the eighth argument.
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, value, row.param_id, False, row.visible)
    End Sub

    ''' <summary>
    ''' Prepare Regustry Info 
    ''' </summary>
    Public Function PrepareRegistryNewQueueInfo(ByVal param As String, ByVal manager_id As Guid, ByVal procedure_id As Guid, ByVal deptor_id As Guid, ByVal dateRegistry As Date) As String
        ' rowsCount (50) and queueClaimNumber are passed positionally to both the registry query
        ' and GetNote. P1 gives 1, P2 gives 2 and P4 gives 4; any other name leaves 0.
        Dim rowsCount As Byte = 50, queueClaimNumber As Byte = 0
        Select Case param
            Case "REGISTRYNEW.THIRDQUEUEINFOP1"
                queueClaimNumber = 1
            Case "REGISTRYNEW.THIRDQUEUEINFOP2"
                queueClaimNumber = 2
            Case "REGISTRYNEW.THIRDQUEUEINFOP4"
                queueClaimNumber = 4
        End Select

        Dim retStr As New StringBuilder()
        ' Used only as a factory for CDATA nodes through OuterXml; no node is ever appended to it.
        Dim numberConverter As New XmlDocument
        Dim creditorInfo As IList(Of String) = Nothing

        Dim selectedCreditors As IList(Of CreditorRegistryDS.CreditorRegistryRow) _
                = RegistryFacade.GetCreditorRegistryListByQueue(New RegistryTotalsArgs(manager_id, procedure_id _
                    , deptor_id), rowsCount, queueClaimNumber, dateRegistry)
        ' With no creditors, the manager-procedure lookups are skipped and an empty string is
        ' returned.
        If selectedCreditors.Count > 0 Then
            ' Takes the first ManagerProcedure row; an empty result would fail at index 0.
            Dim managerProcedureId As ManagerProcedureDS.ManagerProcedureRow = Data.BO.ManagerProcedureBO.GetById(manager_id, procedure_id, deptor_id).ManagerProcedure(0)
            ' All claims of the procedure are loaded once and reused by GetNote for every creditor
            ' row, which avoids one query per row.
            Dim creditorsClaimsAll As CreditorRegistryDS = Data.BO.CreditorClaimBO.GetAllByManProcId(managerProcedureId.manproc_id, False, Nothing)
            Dim managerName As String = Data.BO.ManagerBO.GetManagerName(managerProcedureId.manager_id, True, Nothing, False, Nothing)

            For Each row As CreditorRegistryDS.CreditorRegistryRow In selectedCreditors

                retStr.Append("<row>")

                If Not row.Isnumber_lineNull Then
                    retStr.AppendFormat("<pp>{0}</pp>", row.number_line)
                End If

                'Дата принятия заявления
                If Not row.Isdate_inNull Then
                    ' date_in and creditor_no are written as plain text, not CDATA. The date uses
                    ' VB's culture-dependent Date-to-String conversion.
                    retStr.Append("<date_in>" & row.date_in & "</date_in>")
                End If
                If Not row.Iscontact_idNull Then
                    retStr.AppendFormat("<creditor_id>{0}</creditor_id>", row.contact_id)
                End If

                If Not row.Iscreditor_noNull Then
                    retStr.Append("<creditor_no>" & row.creditor_no & "</creditor_no>")
                End If

                'Иванов Иван Иванович, г.Брянск ул. Ломоносова д.5 кв. 34 - вывести Иванов Иван Иванович и адрес отдельно
                creditorInfo = CreditorBO.GetCreditorInfo(row)
                ' Indices 0 to 5 line up with creditor_fields. In VB, Nothing compares equal to
                ' String.Empty, so entries that are either empty or Nothing are both skipped.
                For idx As Integer = 0 To 5
                    If creditorInfo(idx) <> String.Empty Then
                        retStr.AppendFormat("<{0}>{1}</{0}>", creditor_fields(idx), PrepareString(creditorInfo(idx), numberConverter))
                    End If
                Next

                'note
                retStr.Append("<note>")
                ' The <note> element is always written, even when GetNote returns nothing, so the
                ' template always finds it.
                Dim _note As String = CreditorRegistryBO.GetNote(row, creditorsClaimsAll, managerProcedureId.verdict_def_id, managerName, rowsCount, queueClaimNumber)
                If Not String.IsNullOrEmpty(_note) Then
                    retStr.Append(numberConverter.CreateCDataSection(_note.Replace("]]>", "]] >")).OuterXml)
                End If
                retStr.Append("</note>")
                retStr.Append("</row>")
            Next
        End If

        Return retStr.ToString
    End Function

    ''' <summary>
    ''' Prepare Regustry claims 
    ''' </summary>
    Public Function PrepareRegistryNewQueueClaim(ByVal param As String, ByVal manager_id As Guid, ByVal procedure_id As Guid, ByVal deptor_id As Guid, ByVal dateRegistry As Date) As String
        Dim queueClaimNumber As Byte = 0, claimPartNumber As Byte = 0
        ' Sets queue 50 and converts the P1 to P4 suffix into the claim part used by the query.
        ConvertQueuePart(param, queueClaimNumber, claimPartNumber)
        Dim retStr As New StringBuilder()
        Dim numberConverter As New XmlDocument

        Dim creditorClaimsList As IList(Of CreditorRegistryDS.CreditorClaimRow) _
               = RegistryFacade.GetCreditorClaimListByQueue(New RegistryTotalsArgs(manager_id, procedure_id _
                   , deptor_id), _
                   queueClaimNumber, claimPartNumber, dateRegistry, Nothing)

        Dim groupParts As New List(Of CreditorRegistryDS.CreditorClaimRow)
        '--группируем части
        groupParts.AddRange((From p As CreditorRegistryDS.CreditorClaimRow In creditorClaimsList Where Not p.Isclaim_group_idNull).OrderBy(Of Guid)(Function(k) k.claim_group_id).ThenBy(Of Long)(Function(m) m._creditor_no))

        Dim newList As New List(Of CreditorRegistryDS.CreditorClaimRow)
        'add without part
        newList.AddRange(From g As CreditorRegistryDS.CreditorClaimRow In creditorClaimsList Where g.Isclaim_group_idNull)

        ' Each claim group collapses into its first row, and _creditor_numbers collects the
        ' members' numbers joined by "; ". For example, a group with creditors 3 and 7 becomes one
        ' row carrying "3; 7".
        If groupParts.Count > 0 Then
            'Выбранный кредитор
            Dim selectedGuid As Guid = Guid.Empty
            ' An empty _CreditorId leaves Guid.Empty, so only rows whose _contact_id is Guid.Empty
            ' can match below.
            If _CreditorId <> String.Empty Then
                selectedGuid = New Guid(_CreditorId)
            End If

            Dim lastClaimGroupID As Guid = groupParts(0).claim_group_id
            Dim row0 As CreditorRegistryDS.CreditorClaimRow = groupParts(0)

            Dim creditorNumbers As String = String.Empty
            For Each row As CreditorRegistryDS.CreditorClaimRow In groupParts
                ' When the group id changes, the finished group's representative is stored and
                ' added, and collection restarts from the current row.
                If row.claim_group_id <> lastClaimGroupID Then
                    row0._creditor_numbers = creditorNumbers
                    newList.Add(row0)
                    lastClaimGroupID = row.claim_group_id
                    row0 = row
                    creditorNumbers = String.Empty
                End If
                If Not String.IsNullOrEmpty(creditorNumbers) Then
                    creditorNumbers += "; "
                End If
                creditorNumbers += row._creditor_no.ToString()
                ' If the selected creditor belongs to the group, the representative shows that
                ' creditor's contact and registry id instead of its own.
                If row._contact_id = selectedGuid Then
                    row0._contact_id = selectedGuid
                    row0.registry_id = row.registry_id
                End If
            Next
            ' The loop only flushes a group when the next one starts, so the last group has to be
            ' added here.
            row0._creditor_numbers = creditorNumbers
            newList.Add(row0)
        End If
        ' Sorted by line number, then by entry date, a missing one sorting first.
        Dim namedCreditorList As List(Of CreditorRegistryDS.CreditorClaimRow) = newList.OrderBy(Of Long?)(Function(x) If(x.Isnumber_lineNull, Nothing, CType(x.number_line, Long?))).ThenBy(Of Date?)(Function(m) If(m.Isdate_inNull, Nothing, CType(m.date_in, Date?))).ToList

        '-----
        '----- Binding
        '-----
        For Each r As CreditorRegistryDS.CreditorClaimRow In namedCreditorList
            retStr.Append("<row>")

            If Not r.Isnumber_lineNull() Then
                retStr.Append("<pp>" & r.number_line & "</pp>")
            End If

            'Дата принятия заявления
            If Not r.Isdate_inNull Then
                retStr.Append("<date_in>" & r.date_in & "</date_in>")
            End If

            If Not r.Is_contact_idNull Then
                retStr.AppendFormat("<creditor_id>{0}</creditor_id>", r._contact_id)
            End If

            'Номер кредитора пакетом
            If Not r.Is_creditor_numbersNull AndAlso Not String.IsNullOrEmpty(r._creditor_numbers) Then
                ' A merged group's number list takes precedence over the single creditor number.
                retStr.Append("<creditor_no>" & r._creditor_numbers & "</creditor_no>")
            ElseIf Not r.Is_creditor_noNull Then
                retStr.Append("<creditor_no>" & r._creditor_no & "</creditor_no>")

            End If

            If Not r.Isclaim_noNull Then
                retStr.Append("<claim_no>" & r.claim_no & "</claim_no>")
            End If
            'commitment
            If Not r.IscommitmentNull Then
                retStr.Append("<commitment>" + numberConverter.CreateCDataSection(r.commitment.Replace("]]>", "]] >")).OuterXml + "</commitment>")
            End If
            'claim
            If Not r.IsclaimNull Then
                retStr.Append("<claim>" + numberConverter.CreateCDataSection(r.claim.Replace("]]>", "]] >")).OuterXml + "</claim>")
            End If
            'claim_date
            If Not r.Isclaim_dateNull Then
                ' CStr gives the current culture's date text.
                retStr.Append("<claim_date>" + numberConverter.CreateCDataSection(CStr(r.claim_date).Replace("]]>", "]] >")).OuterXml + "</claim_date>")
            End If
            'claim_summ
            If Not r.Isclaim_sumNull Then
                ' Inside CDATA the text "&#160;" is not turned into a character. It reaches
                ' the template as literal text in place of each space.
                retStr.Append("<claim_sum>" + numberConverter.CreateCDataSection(Util.FormatCurrency(Convert.ToDouble(r.claim_sum)).Replace(" ", "&#160;")).OuterXml + "</claim_sum>")
            End If
            'reason
            If Not r.IsreasonNull Then
                retStr.Append("<reason>" + numberConverter.CreateCDataSection(r.reason.Replace("]]>", "]] >")).OuterXml + "</reason>")
            End If
            'comment
            If Not r.IscommentNull Then
                retStr.Append("<comment>" + numberConverter.CreateCDataSection(r.comment.Replace("]]>", "]] >")).OuterXml + "</comment>")
            End If

            'новая информация о процентах
            Select Case param
                ' Only part 3 rows get details of the claim on which interest was charged.
                Case "REGISTRYNEW.THIRDQUEUECLAIMP3"
                    'Требование, по которому начислены проценты
                    Dim claiminfo As New CreditorRegistryDS
                    ' claim_ref_id is read as a claim id for ungrouped rows and as a claim group
                    ' id for grouped rows, and a different lookup is used for each.
                    If r.Isclaim_group_idNull() Then
                        Data.BO.CreditorClaimBO.GetById(r.claim_ref_id, claiminfo, Nothing, Nothing)
                    Else
                        claiminfo = Data.BO.CreditorClaimBO.GetByClaimGroupId(r.claim_ref_id, Nothing)
                    End If

                    ' A missing referenced claim stops the whole document with an exception rather
                    ' than writing a partial row.
                    If claiminfo.CreditorClaim.Count = 0 Then
                        Throw New Exception("Требование, на которое начислены проценты, не найдено")
                    End If

                    Dim claimRow As CreditorRegistryDS.CreditorClaimRow = claiminfo.CreditorClaim(0)

                    Dim additionalClaimPart As Integer
                    ' Part 1 maps to 2 and part 2 maps to 6. Any other part gives 0, which leaves
                    ' out the extra reference below.
                    Select Case claimRow._part
                        Case 1
                            additionalClaimPart = 2
                        Case 2
                            additionalClaimPart = 6
                        Case Else
                            additionalClaimPart = 0
                    End Select

                    retStr.Append("<claim_no_ref>")

                    'добавляем общую часть
                    If Not claimRow.Isclaim_noNull Then
                        ' Example: claim number 12 in part 1 gives "№12Т, №1Ч, №2Т".
                        retStr.Append("№" & claimRow.claim_no & "Т, ")
                    End If

                    'добавляем частную часть                        
                    retStr.Append("№" & claimRow._part & "Ч")

                    If additionalClaimPart <> 0 Then
                        retStr.Append(", №" & additionalClaimPart & "Т")
                    End If

                    retStr.Append("</claim_no_ref>")

                    'сумма требования, по которому начислены проценты
                    retStr.Append("<claim_sum_ref>" + numberConverter.CreateCDataSection(Util.FormatCurrency(Convert.ToDouble(claimRow.claim_sum)).Replace(" ", "&#160;")).OuterXml + "</claim_sum_ref>")

                    'claim creditors no ref
                    Dim creditorNo As String = String.Empty
                    ' Adds one "№nК, " per claim in the referenced set, so a grouped claim lists
                    ' every member creditor. With creditors 3 and 7 in part 2, the element reads
                    ' "№3К, №7К, №2Ч, №5Т", because one is subtracted from the extra value here.
                    creditorNo = String.Concat(claiminfo.CreditorClaim.Select(Function(x) "№" & x._creditor_no.ToString() & "К, ").ToArray)

                    'добавляем частную часть
                    retStr.Append("<creditor_no_ref>")
                    retStr.Append(creditorNo)
                    retStr.Append("№" & claimRow._part & "Ч")

                    If additionalClaimPart <> 0 Then
                        retStr.Append(", №" & (additionalClaimPart - 1) & "Т")
                    End If

                    retStr.Append("</creditor_no_ref>")
                    claimRow = Nothing

                    If Not r.Isperc_periodNull Then
                        retStr.Append("<perc_period>" + numberConverter.CreateCDataSection(r.perc_period.Replace("]]>", "]] >")).OuterXml + "</perc_period>")
                    End If

                    If Not r.Isperc_rateNull Then
                        ' The "P" format multiplies by 100 and uses the culture's percent pattern;
                        ' with two percent digits, 0.085 prints as 8.50 followed by the culture's
                        ' percent sign.
                        retStr.Append("<perc_rate>" + numberConverter.CreateCDataSection(r.perc_rate.ToString("P")).OuterXml + "</perc_rate>")
                    End If


            End Select

            'note
            If Not r.IsnoteNull Then
                ' The note is written for every part, after any interest details.
                retStr.AppendFormat("<note>{0}</note>", numberConverter.CreateCDataSection(r.note.Replace("]]>", "]] >")).OuterXml)
            End If

            retStr.Append("</row>")
        Next

        Return retStr.ToString
    End Function

    ''' <summary>
    ''' Prepares the registry new queue claim pawn.
    ''' </summary>
    ''' <param name="param">The param.</param>
    ''' <param name="manager_id">The manager_id.</param>
    ''' <param name="procedure_id">The procedure_id.</param>
    ''' <param name="deptor_id">The deptor_id.</param>
    ''' <param name="dateRegistry">The date registry.</param>
    ''' <returns></returns>
    Public Function PrepareRegistryNewQueueClaimPawn(ByVal param As String, ByVal manager_id As Guid, ByVal procedure_id As Guid, ByVal deptor_id As Guid, ByVal dateRegistry As Date) As String
        Dim retStr As New StringBuilder()
        Dim numberConverter As New XmlDocument
        Dim totals As New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)
        Dim creditorClaimPawnList As IEnumerable(Of CreditorRegistryDS.CreditorClaimPawnRow) = Nothing
        ' Rows are written in the order the facade returns them; nothing is re-sorted here.
        creditorClaimPawnList = RegistryFacade.GetCreditorClaimPawnListByQueue(totals, dateRegistry, 50)

        For Each r As CreditorRegistryDS.CreditorClaimPawnRow In creditorClaimPawnList
            retStr.Append("<row>")

            If Not r.Isnumber_lineNull() Then
                retStr.Append("<pp>" & r.number_line & "</pp>")
            End If

            'Дата принятия заявления
            If Not r.Isdate_inNull Then
                retStr.Append("<date_in>" & r.date_in & "</date_in>")
            End If

            If Not r.Is_contact_idNull Then
                retStr.AppendFormat("<creditor_id>{0}</creditor_id>", r._contact_id)
            End If

            'creditor_no
            If Not r.Is_creditor_noNull Then
                retStr.Append("<creditor_no>" & r._creditor_no & "</creditor_no>")
            End If
            'claims_no
            If Not r.Is_claim_noNull Then
                retStr.Append("<claim_no>" & r._claim_no & "</claim_no>")
            End If
            'contract
            If Not r.IscontractNull Then
                retStr.Append("<contract>" & numberConverter.CreateCDataSection(r.contract.Replace("]]>", "]] >")).OuterXml & "</contract>")
            End If

            'pawn_summ
            If Not r.Ispawn_sumNull Then
                retStr.Append("<pawn_sum>" & numberConverter.CreateCDataSection(Util.FormatCurrency(Convert.ToDouble(r.pawn_sum)).Replace(" ", "&#160;")).OuterXml & "</pawn_sum>")
            End If
            'Заполнение процентного соотношения и суммы непогашенных требований
            If r.Is_percentNull Then
                retStr.Append("<percent_ratio>" & numberConverter.CreateCDataSection("—").OuterXml & "</percent_ratio>")
            Else
                retStr.Append("<percent_ratio>" & numberConverter.CreateCDataSection(r._percent.ToString("P")).OuterXml & "</percent_ratio>")
            End If
            'note
            If Not r.IsnoteNull Then
                retStr.Append("<note>" & numberConverter.CreateCDataSection(r.note.Replace("]]>", "]] >")).OuterXml & "</note>")
            End If
            retStr.Append("</row>")
        Next

        Return retStr.ToString
    End Function

    ''' <summary>
    ''' Prepare Regustry Info 
    ''' </summary>
    Public Function PrepareRegistryNewQueueClaimHist(ByVal param As String, ByVal manager_id As Guid, ByVal procedure_id As Guid, ByVal deptor_id As Guid, ByVal dateRegistry As Date) As String
        Dim queueClaimNumber As Byte = 0, claimPartNumber As Byte = 0
        ConvertQueuePart(param, queueClaimNumber, claimPartNumber)

        Dim totals0 As New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)
        ' The HISTP3 name switches the history query to pledge mode and also adds creditor_no_ref
        ' to each row.
        Dim byClaimPawn As Boolean = (param = "REGISTRYNEW.THIRDQUEUECLAIMHISTP3")

        ' Date.MaxValue fetches the part's claims regardless of date; the registry date is applied
        ' by the history query that follows.
        Dim claimsList As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow) = RegistryFacade.GetCreditorClaimListByQueue(totals0, queueClaimNumber, claimPartNumber, Date.MaxValue, Nothing).ToList

        ' The Shared last-comments list loaded by the constructor is passed into the history
        ' query.
        Dim allHistories As List(Of CreditorRegistryDS.CreditorClaimHistoryRow) = CreditorClaimBO.GetCreditorClaimHistoryByQueue(totals0, queueClaimNumber, claimPartNumber, byClaimPawn, dateRegistry, claimsList, _rowsColcList, True, Nothing)

        Dim retStr As New StringBuilder()
        Dim numberConverter As New XmlDocument

        ' The identity key with HistoryComparer lets the comparer decide the whole row order.
        allHistories = allHistories.OrderBy(Of CreditorRegistryDS.CreditorClaimHistoryRow)(Function(p) p, New HistoryComparer).ToList

        Dim decimalPointsCount As Integer = 2
        Dim percentFormat As String = "{0:P2}"
        ' When the flag is set and rows exist, every row's percentage uses the number of decimals
        ' StringUtils.GetSignsCount returns for the smallest percent times 100; if it returns 3,
        ' the format becomes "{0:P3}". The Count check keeps Min from running on an empty list,
        ' and without the flag the format stays at P2.
        If _checkSignCountForPercent AndAlso allHistories.Count > 0 Then
            decimalPointsCount = StringUtils.GetSignsCount(allHistories.Min(Function(p) p.percent) * 100)
            percentFormat = "{0:P" & decimalPointsCount & "}"
        End If
        '-----
        '----- Binding
        '-----
        For Each r As CreditorRegistryDS.CreditorClaimHistoryRow In allHistories
            retStr.Append("<row>")

            'pp
            If Not r.Isnumber_lineNull Then
                retStr.Append("<pp>" & r.number_line & "</pp>")
            End If

            'date_in
            If Not r.Isdate_inNull AndAlso Not r.hist_id = Guid.Empty Then
                retStr.Append("<date_in>" & r.date_in & "</date_in>")
            End If

            'creditor id
            If Not r.Is_contact_idNull Then
                retStr.AppendFormat("<creditor_id>{0}</creditor_id>", r._contact_id)
            End If

            'creditor_no
            Dim rowClaim As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.GetById(r.claim_id, Nothing)
            If Not rowClaim Is Nothing AndAlso Not rowClaim.Isclaim_group_idNull Then
                retStr.Append("<creditor_no>" & GetCreditorNoString(rowClaim) & "</creditor_no>")
            ElseIf Not r.Is_creditor_noNull Then
                retStr.Append("<creditor_no>" & r._creditor_no & "</creditor_no>")
            End If

            'claim_no
            If Not r.Is_claim_noNull Then
                retStr.Append("<claim_no>" & r._claim_no & "</claim_no>")
            End If

            'comment
            If Not r.IscommentNull Then
                retStr.Append("<comment>" & numberConverter.CreateCDataSection(r.comment.Replace("]]>", "]] >")).OuterXml & "</comment>")
            End If

            'sum_paid
            If Not r.Issum_paidNull Then
                retStr.Append("<sum_paid>" & numberConverter.CreateCDataSection(Util.FormatCurrency(Convert.ToDouble(r.sum_paid)).Replace(" ", "&#160;")).OuterXml & "</sum_paid>")
            End If

            'creditor_no_ref
            If byClaimPawn Then
                retStr.Append("<creditor_no_ref>").Append(r._creditor_ref).Append("</creditor_no_ref>")
            End If

            'процентное соотношение
            Dim stringPercent As String = "—"
            ' A zero percentage prints as an em dash instead of a formatted zero.
            If r.percent <> 0 Then
                stringPercent = String.Format(percentFormat, r.percent)
            End If
            retStr.Append("<percent_ratio>" & numberConverter.CreateCDataSection(stringPercent).OuterXml & "</percent_ratio>")

            'nepogasheno
            If Not r.hist_id = Guid.Empty Then
                retStr.Append("<nepogasheno>" & numberConverter.CreateCDataSection(Util.FormatCurrency(r.sum_rest).Replace(" ", "&#160;")).OuterXml & "</nepogasheno>")
            End If

            'date_paid
            If Not r.Isdate_paidNull AndAlso Not r.hist_id = Guid.Empty Then
                retStr.Append("<date_paid>" & numberConverter.CreateCDataSection(r.date_paid).OuterXml & "</date_paid>")
            End If

            'exclude_date
            If Not r.Is_exclude_dateNull Then
                retStr.Append("<exclude_date>" & numberConverter.CreateCDataSection(r._exclude_date).OuterXml & "</exclude_date>")
            End If

            'exclude_reason
            If Not r.Is_exclude_reasonNull Then
                retStr.Append("<exclude_reason>" & numberConverter.CreateCDataSection(r._exclude_reason.Replace("]]>", "]] >")).OuterXml & "</exclude_reason>")
            End If

            If Not r.IsnoteNull Then
                retStr.Append("<note>" & numberConverter.CreateCDataSection(r.note.Replace("]]>", "]] >")).OuterXml & "</note>")
            End If

            If Not r.Islink_to_nextNull Then
                retStr.Append("<link_to_next>" & numberConverter.CreateCDataSection(r.link_to_next.Replace("]]>", "]] >")).OuterXml & "</link_to_next>")
            End If

            retStr.Append("</row>")
        Next

        Return retStr.ToString
    End Function

    ''' <summary>
    ''' Builds one summary block for a part of queue 50: counts, the total claimed, the pledge-based
    ''' paid total and its ratio to the whole queue's claims.
    ''' </summary>
    Public Function PrepareRegistryNewQueueSummary(ByVal param As String, ByVal ManagerID As Guid, ByVal ProcedureID As Guid _
                , ByVal DeptorID As Guid, ByVal dateRegistry As Date) As String
        'Выбор очереди
        Dim _args As New RegistryTotalsArgs(ManagerID, ProcedureID, DeptorID)

        Dim queueClaimNumber As Byte
        Dim claimPartNumber As Byte
        Dim percentValue As Double
        Dim retStr As New StringBuilder()
        Dim numberConverter As New XmlDocument

        Dim _quantityCreditors As String = String.Empty,
      _quantityClaims As String = String.Empty,
      _quantityExcludeClaims As String = String.Empty

        'Считаем требования по очередям
        Dim _calculator As New RegistryTotalsCalculator(_args)

        ' SUMMARY31 to SUMMARY34 select parts 1 to 4; any other name leaves part 0.
        queueClaimNumber = 50

        Select Case param
            Case "REGISTRYNEW.SUMMARY31"
                claimPartNumber = 1
            Case "REGISTRYNEW.SUMMARY32"
                claimPartNumber = 2
            Case "REGISTRYNEW.SUMMARY33"
                claimPartNumber = 3
            Case "REGISTRYNEW.SUMMARY34"
                claimPartNumber = 4
        End Select

        ' The counts are written as plain numbers, outside CDATA.
        _quantityCreditors = _calculator.CountCreditors(queueClaimNumber, claimPartNumber, dateRegistry, False).ToString()
        _quantityClaims = _calculator.CountInClaims(queueClaimNumber, claimPartNumber, dateRegistry, False).ToString()
        _quantityExcludeClaims = _calculator.CountExClaims(queueClaimNumber, claimPartNumber, dateRegistry).ToString()

        Dim _totalClaimed As Double = Convert.ToDouble(_calculator.TotalSumClaim(queueClaimNumber, claimPartNumber, dateRegistry, False))
        Dim _totalPaid As Double = _calculator.TotalSumPaid(queueClaimNumber, claimPartNumber, dateRegistry, False)
        Dim claimsList As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)

        ' The query is given the converted part, and its result is then narrowed to rows whose raw
        ' _queue and _part equal 50 and the selected part number.
        claimsList = CreditorClaimHistoryBO.GetListByQueue(_args, queueClaimNumber, CreditorClaimBO.ConvertClaimPart(queueClaimNumber, claimPartNumber), dateRegistry, False).Where(Function(s) s._queue = queueClaimNumber AndAlso s._part = claimPartNumber).ToList

        ' This pledge-impact total replaces the earlier paid amount, and it is the value used both
        ' for pogashennaya_summa and for the ratio.
        _totalPaid = RegistryFacade.TotalSumImpactOfPledge(_args, queueClaimNumber, claimPartNumber, dateRegistry, claimsList, _rowsColcList)

        ' The denominator is the total for the whole queue (parts 0, 0), not for the part. For
        ' example, 250000 paid against a 1000000 queue total gives 0.25, shown as 25.00 % with two
        ' percent digits.
        Dim allTotalClaim As Double = Convert.ToDouble(_calculator.TotalSumClaimQueue(queueClaimNumber, dateRegistry, False, 0, 0))
        Try
            ' Double division by zero returns Infinity or NaN instead of throwing, and the check
            ' below prints those as an em dash.
            percentValue = _totalPaid / allTotalClaim
        Catch
            percentValue = 0
        End Try
        'Заполняем параметры и добавляем к документу
        retStr.Append("<vsego_kreditorov>" + _quantityCreditors + "</vsego_kreditorov>")
        retStr.Append("<vsego_trebovaniy>" + _quantityClaims + "</vsego_trebovaniy>")
        retStr.Append("<obshaya_summa>" + numberConverter.CreateCDataSection(Util.FormatCurrency(_totalClaimed).Replace(" ", "&#160;").Replace("]]>", "]] >")).OuterXml + "</obshaya_summa>")
        retStr.Append("<pogashennaya_summa>" + numberConverter.CreateCDataSection(Util.FormatCurrency(_totalPaid).Replace(" ", "&#160;").Replace("]]>", "]] >")).OuterXml + "</pogashennaya_summa>")
        If (Double.IsInfinity(percentValue) OrElse Double.IsNaN(percentValue)) Then
            retStr.Append("<percent_ratio>" + numberConverter.CreateCDataSection("—").OuterXml + "</percent_ratio>")
        Else
            retStr.Append("<percent_ratio>" + numberConverter.CreateCDataSection(percentValue.ToString("P")).OuterXml + "</percent_ratio>")
        End If
        retStr.Append("<isklucheno_trebovaniy>" + _quantityExcludeClaims + "</isklucheno_trebovaniy>")
        Return retStr.ToString
    End Function

    ''' <summary>
    ''' Shared by the claim and history methods. It always sets queue 50, maps suffixes 1 to 4 of
    ''' both name families through CreditorClaimBO.ConvertClaimPart, and leaves claimPartNumber as
    ''' the caller passed it for any other name.
    ''' </summary>
    Private Sub ConvertQueuePart(ByVal param As String, ByRef queueClaimNumber As Byte, ByRef claimPartNumber As Byte)
        queueClaimNumber = 50
        Select Case param
            Case "REGISTRYNEW.THIRDQUEUECLAIMP1", "REGISTRYNEW.THIRDQUEUECLAIMHISTP1"
                claimPartNumber = CreditorClaimBO.ConvertClaimPart(queueClaimNumber, 1)
            Case "REGISTRYNEW.THIRDQUEUECLAIMP2", "REGISTRYNEW.THIRDQUEUECLAIMHISTP2"
                claimPartNumber = CreditorClaimBO.ConvertClaimPart(queueClaimNumber, 2)
            Case "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.THIRDQUEUECLAIMHISTP3"
                claimPartNumber = CreditorClaimBO.ConvertClaimPart(queueClaimNumber, 3)
            Case "REGISTRYNEW.THIRDQUEUECLAIMP4", "REGISTRYNEW.THIRDQUEUECLAIMHISTP4"
                claimPartNumber = CreditorClaimBO.ConvertClaimPart(queueClaimNumber, 4)
        End Select
    End Sub

    ''' <summary>
    ''' Wraps the text in CDATA after breaking up "]]&gt;"; used for the creditor info fields.
    ''' </summary>
    Private Function PrepareString(ByVal source As String, ByVal conv As XmlDocument) As String
        Return conv.CreateCDataSection(source.Replace("]]>", "]] >")).OuterXml
    End Function

    ''' <summary>
    '''     Возвращает строку : №{---}, №{---}, №{---}... для требования, состоящего из нескольких частей, в противном случае пустую строку("")
    ''' </summary>
    ''' <param name="claim">Требование, для которого формируется информация </param>
    ''' <returns>Строка с информацией</returns>
    Private Function GetCreditorNoString(ByVal claim As CreditorRegistryDS.CreditorClaimRow) As String
        ' Re-reads the claim's group, orders it by creditor number and joins the numbers with ";
        ' ", skipping nulls; creditors 7 and 3 give "3; 7". An empty group returns an empty
        ' string.
        Dim retStr As String = String.Empty

        Dim group As CreditorRegistryDS.CreditorClaimDataTable = CreditorClaimBO.GetByClaimGroupId(claim.claim_group_id, Nothing).CreditorClaim

        If group.Count > 0 Then
            Dim orderedGroup As IList(Of CreditorRegistryDS.CreditorClaimRow) = group.OrderBy(Function(row) row._creditor_no).ToList()

            For Each row As CreditorRegistryDS.CreditorClaimRow In orderedGroup
                If Not row.Is_creditor_noNull Then
                    If Not String.IsNullOrEmpty(retStr) Then
                        retStr += "; "
                    End If
                    retStr += row._creditor_no.ToString()
                End If
            Next
        End If

        Return retStr
    End Function
End Class
