' Builds the XML text that fills each parameter of a creditors' claims registry document.
' PreparePreconstructedParameterEx matches the upper-cased data name, computes the text, and
' stores it as one props row, passing unknown names to the base generator. REGISTRYNEW names go to
' Shared Prepare functions, which read claims, histories and pledges through RegistryFacade and
' the BO classes and emit <row> elements with CDATA text. REGISTRY names build per-date debt and
' paid columns from claim histories. Shared fields carry state across calls and instances: the
' constructor sets the extract contact id and the percent precision flag, and
' PrepareRegistryNewQueueInfo stores rows per queue and part that PrepareRegistryNewQueueSummary
' later counts.
Imports System.Collections.Generic
Imports System.Text
Imports System.Xml
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

''' <summary>
''' Each instance holds the options of one registry print, which the parameter dispatch reads. The
''' Shared Prepare functions take ids and the date as arguments and, besides those, read only the
''' Shared fields.
''' </summary>
Public Class RegistryGenerator
    Inherits BaseGenerator

    ''' <summary>
    ''' Chooses which queues the REGISTRY.TOTAL parameter adds up: a single queue from 1 to 4, or
    ''' All for the four together.
    ''' </summary>
    Public Enum CreditorRegistryOption
        All = 0
        Queue1
        Queue2
        Queue3
        Queue4
    End Enum

    Public Enum CreditorRegistryFormat
        Old = 0
        [New] = 1
        Extract = 2
    End Enum

    ''' <summary>
    ''' Bit flags combined in _queue and tested with And in REGISTRY.SHOWQUEUE. Each is a distinct
    ''' power of two, so 1 Or 4 = 5 selects the first and third queues.
    ''' </summary>
    Public Const Queue1 As Byte = 1
    Public Const Queue2 As Byte = 2
    Public Const Queue3 As Byte = 4
    Public Const Queue4 As Byte = 8
    ''' <summary>
    ''' The QueueB bit shows its block only when the debtor is also a builder.
    ''' </summary>
    Public Const QueueB As Byte = 16

#Region "Переменные личного пользования"
    ''' <summary>
    ''' Tag names that PrepareRegistryNewQueueInfo matches by index to the first six entries
    ''' returned by CreditorBO.GetCreditorInfo. Reordering either side changes which value lands in
    ''' which element.
    ''' </summary>
    Private Shared _parts() As String = {"creditor_fio", "creditor_rekv", "creditor_adr1", "creditor_adr2", "director", "bank_rekv"}

    Private _registryFormat As CreditorRegistryFormat
    Private _option As CreditorRegistryOption
    ''' <summary>
    ''' Registry dates. _Date(0) feeds every REGISTRYNEW parameter, every date gives a column in the
    ''' REGISTRY parameters, and the last date gives the long date in REGISTRY.DATES.
    ''' </summary>
    Private _Date() As DateTime
    Private _sendingManagerName As String
    ''' <summary>
    ''' A combination of the Queue1 to QueueB bits.
    ''' </summary>
    Private _queue As Byte
    Private _verdictName As String
    Private _closeDate As Date
    ''' <summary>
    ''' This field is Shared, so the value written by the most recently constructed generator is the
    ''' one every Shared function sees. Empty means all creditors; otherwise
    ''' PrepareRegistryNewQueueClaim parses it as a Guid.
    ''' </summary>
    Private Shared _CreditorContactID As String = String.Empty
    ''' <summary>
    ''' Registry rows per queue and part, saved by PrepareRegistryNewQueueInfo and read by
    ''' DebtorClaimsCount. It is Nothing until an info call finds rows or SetNewRegistryListForTest
    ''' runs.
    ''' </summary>
    Private Shared _newRegistryList As List(Of CreditorRegistryWithNote)
    ''' <summary>
    ''' One list shared by all calls. It is passed to both GetCreditorClaimHistoryByQueue and
    ''' TotalSumImpactOfPledge and is never replaced in this class.
    ''' </summary>
    Private Shared _paymentItems As New List(Of ManagerProcedureLastComment)

    ''' <summary>
    ''' Printed by REGISTRYNEW.CREDITOR_NAME; it is set by the caller after construction.
    ''' </summary>
    Public CreditorName As String

    'true если часть дат из истории имеет заполненное поле "Примечание"
    Public ShowComments As Boolean = False
    'Кол-во знаков после запятой для отображения процентных долей
    Private Shared _histPercentPrecision As Boolean

#End Region

    ''' <summary>
    ''' The registry of the creditors' claims (template 206) of the procedure as of the dates: in the
    ''' format and of the queues chosen, sent by the manager named (Nothing: no sender block), for one
    ''' creditor's extract (its contact id) or all (empty).
    ''' </summary>
    Public Sub New(ByVal procId As LongMgrProcID, ByVal registryFormat As CreditorRegistryFormat, ByVal registryOption As CreditorRegistryOption,
                   ByVal dates As Date(), ByVal sendingManagerName As String, ByVal queue As Byte, ByVal creditorContactId As String,
                   ByVal verdictName As String, ByVal closeDate As Date, ByVal histPercentPrecision As Boolean)
        ' The template id 206 is converted to the Guid form the base class takes; the procedure
        ' ids come from procId.
        MyBase.New(Util.ConvertLongToGuid(206), procId.ManProcID, procId.ManagerID, procId.DeptorID, procId.ProcedureID)
        _registryFormat = registryFormat
        _option = registryOption
        _Date = dates
        _sendingManagerName = sendingManagerName
        _queue = queue
        ' This line and the precision flag below write Shared fields, so constructing another
        ' generator changes the extract contact and percent precision for any instance still
        ' preparing parameters.
        _CreditorContactID = creditorContactId
        _verdictName = verdictName
        _closeDate = closeDate
        _histPercentPrecision = histPercentPrecision
    End Sub

    ''' <summary>
    ''' Called once per template parameter. Each handled case leaves its text in s and reaches the
    ''' single AddPropsRow at the end. REGISTRYNEW.LINK and the base-class fallback add or delegate
    ''' their own row and exit early, so no second row is added.
    ''' </summary>
    Protected Overrides Sub PreparePreconstructedParameterEx(ByVal ADocumentID As System.Guid, _
        ByVal PreparedParameters As InternalDS.PropsDataTable, _
        ByVal row As ParamsDS.ParamsRow)
        Dim s As String = String.Empty
        ' Names are compared upper-cased, so the case of a template's data names does not matter.
        Select Case row.dataname.ToUpper
            Case "REGISTRYNEW.SHOWCLOSEDATEBLOCK"
                ' Only this exact verdict name shows the close-date block. Any other value,
                ' including Nothing (which compares as an empty string), gives <false/>.
                If _verdictName = "Конкурсное производство" Then
                    s = "<ok/>"
                Else
                    s = "<false/>"
                End If
            Case "REGISTRYNEW.SENDINGMANAGERNAME"
                Dim xmlDoc As New XmlDocument
                ' Nothing gives <empty/>, an empty string gives <blankline/>, and any other value
                ' gives <ok/> followed by the name.
                If _sendingManagerName Is Nothing Then
                    s = "<empty/>"
                ElseIf _sendingManagerName = "" Then
                    s = "<blankline/>"
                Else
                    ' A ]]> inside the text would close the CDATA section early, so it is split
                    ' with a space. Every CDATA write in this class does the same.
                    s = "<ok/><name>" _
                        & xmlDoc.CreateCDataSection(_sendingManagerName.Replace("]]>", "]] >")).OuterXml _
                        & "</name>"
                End If
            Case "REGISTRYNEW.CLOSEDATE"
                Dim xmlDoc As New XmlDocument
                Dim managerProcType As DBCommon.ManagerProcedureType = OBVEVO.Data.DBCommon.GetProcedureType(Me.ProcedureID)
                Select Case managerProcType
                    Case DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DeceasedDebtor, _
                        DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, DBCommon.ManagerProcedureType.CompetitiveProceedings, _
                        DBCommon.ManagerProcedureType.AbsentDebtorNew, DBCommon.ManagerProcedureType.AbsentDebtor
                        ' For the listed procedure types the close date is read for the first
                        ' cached manager procedure. Date.MinValue means no close date is set; Exit
                        ' Select then leaves s empty, so the parameter is stored blank. Other
                        ' procedure types get a blank date pattern instead.
                        Dim aa As Date = OBVEVO.Data.BO.ManagerProcedureBO.GetRegistryDateClosed(ManagerProcedureCache.ManagerProcedure(0))
                        If aa = Date.MinValue Then Exit Select
                        s = xmlDoc.CreateCDataSection((aa.ToShortDateString & " г.").Replace("]]>", "]] >")).OuterXml
                    Case Else
                        s = xmlDoc.CreateCDataSection("__.__.____ г.".Replace("]]>", "]] >")).OuterXml
                End Select
            Case "REGISTRYNEW.DATE"
                Dim xmlDoc As New XmlDocument
                ' Uses the first date only. An empty dates array throws IndexOutOfRangeException
                ' here and in every other case that reads _Date(0).
                s = xmlDoc.CreateCDataSection(_Date(0).ToLongDateString.Replace("]]>", "]] >")).OuterXml
            Case "REGISTRYNEW.SUMMARY1", "REGISTRYNEW.SUMMARY2", "REGISTRYNEW.SUMMARY31", "REGISTRYNEW.SUMMARY32", "REGISTRYNEW.SUMMARY33", "REGISTRYNEW.SUMMARY34", _
                 "REGISTRYNEW.SUMMARYB1", "REGISTRYNEW.SUMMARYB2", "REGISTRYNEW.SUMMARYB3", "REGISTRYNEW.SUMMARYB4"
                ' Each group of names goes to its Shared builder together with the upper-cased
                ' name, which the builder maps to a queue and part.
                s = PrepareRegistryNewQueueSummary(row.dataname.ToUpper, ManagerID, ProcedureID, DeptorID, _Date(0))
            Case "REGISTRYNEW.FIRSTQUEUEINFO", "REGISTRYNEW.SECONDQUEUEINFO", "REGISTRYNEW.THIRDQUEUEINFOP1", "REGISTRYNEW.THIRDQUEUEINFOP2", "REGISTRYNEW.THIRDQUEUEINFOP4", _
                "REGISTRYNEW.BQUEUEINFOP1", "REGISTRYNEW.BQUEUEINFOP2", "REGISTRYNEW.BQUEUEINFOP4"
                ' Besides returning XML, info calls store their rows in _newRegistryList for the
                ' SUMMARY call of the same queue and part.
                s = PrepareRegistryNewQueueInfo(row.dataname.ToUpper, ManagerID, ProcedureID, DeptorID, _Date(0))
            Case "REGISTRYNEW.FIRSTQUEUECLAIM", "REGISTRYNEW.SECONDQUEUECLAIM", "REGISTRYNEW.THIRDQUEUECLAIMP1", "REGISTRYNEW.THIRDQUEUECLAIMP2", "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.THIRDQUEUECLAIMP4", _
                "REGISTRYNEW.BQUEUECLAIMP1", "REGISTRYNEW.BQUEUECLAIMP2", "REGISTRYNEW.BQUEUECLAIMP3", "REGISTRYNEW.BQUEUECLAIMP4"
                s = PrepareRegistryNewQueueClaim(row.dataname.ToUpper, ManagerID, ProcedureID, DeptorID, _Date(0))
            Case "REGISTRYNEW.FIRSTQUEUECLAIMHIST", "REGISTRYNEW.SECONDQUEUECLAIMHIST", "REGISTRYNEW.THIRDQUEUECLAIMHISTP1", "REGISTRYNEW.THIRDQUEUECLAIMHISTP2", "REGISTRYNEW.THIRDQUEUECLAIMHISTP3", "REGISTRYNEW.THIRDQUEUECLAIMHISTP4", _
             "REGISTRYNEW.BQUEUECLAIMHISTP1", "REGISTRYNEW.BQUEUECLAIMHISTP2", "REGISTRYNEW.BQUEUECLAIMHISTP3", "REGISTRYNEW.BQUEUECLAIMHISTP4"
                s = PrepareRegistryNewQueueClaimHist(row.dataname.ToUpper, ManagerID, ProcedureID, DeptorID, _Date(0))
            Case "REGISTRYNEW.THIRDQUEUECLAIMPAWN", "REGISTRYNEW.BQUEUECLAIMPAWN"
                s = PrepareRegistryNewQueueClaimPawn(row.dataname.ToUpper, ManagerID, ProcedureID, DeptorID, _Date(0))
            Case "REGISTRYNEW.CREDITOR_NAME"
                Dim xmlDoc As New XmlDocument
                s += xmlDoc.CreateCDataSection(CreditorName.Replace("]]>", "]] >")).OuterXml
            Case "REGISTRYNEW.CREDITOR_ID"
                ' The raw contact id string, written without CDATA; it is empty when the registry
                ' covers all creditors.
                s += _CreditorContactID
            Case "REGISTRYNEW.IS_BUILDINGS"
                s += CStr(OBVEVO.Data.BO.DeptorBO.IsBuilder(DeptorID))
            Case "REGISTRY.SHOWQUEUE"
                ' _queue And Queue1 yields a Byte, and a nonzero Byte converts to True. For
                ' example, _queue = 5 gives <queue1/><queue3/>.
                If _queue And Queue1 Then
                    s += "<queue1/>"
                End If
                If _queue And Queue2 Then
                    s += "<queue2/>"
                End If
                If _queue And Queue3 Then
                    s += "<queue3/>"
                End If
                If _queue And Queue4 Then
                    s += "<queue4/>"
                End If
                ' The B block also requires a builder debtor, so the QueueB bit alone shows
                ' nothing.
                If (_queue And QueueB) <> 0 AndAlso OBVEVO.Data.BO.DeptorBO.IsBuilder(DeptorID) Then
                    s += "<queueB/>"
                End If

            Case "REGISTRYNEW.LINK"
                ' This row passes True as the eighth AddPropsRow argument, unlike the common path
                ' at the end, and Exit Sub skips that common path.
                s = "<link rel=""File-List"" href=""" & SupportFolderName & "\filelist.xml"">"
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, _
                    row.type, s, row.param_id, True, row.visible)
                Exit Sub

            Case "REGISTRY.DATES"
                Dim item As Date
                ' Writes one <registry_date> per date in array order, then the last date in long
                ' format inside CDATA.
                For Each item In _Date
                    s &= "<registry_date>" & item.ToShortDateString() & "</registry_date>"
                Next
                Dim xmlDoc As New XmlDocument
                s &= "<date>" & xmlDoc.CreateCDataSection(CDate(_Date.GetValue(_Date.Length - 1)).ToLongDateString).OuterXml & "</date>"

            Case "REGISTRY.COLNUM"
                Dim i As Integer
                ' There are five fixed columns plus one per date. For example, three dates give
                ' <n>1</n> through <n>8</n>.
                For i = 1 To 5 + _Date.Length
                    s &= "<n>" & i & "</n>"
                Next
            ' Computes totals for the queues chosen by _option, per registry date. They start as
            ' claims minus payments from the totals calculator and are then adjusted for excluded
            ' claims and their history rows.
            Case "REGISTRY.TOTAL"
                Dim sb As New StringBuilder
                ' Keys are Date values. A missing key yields Nothing, which CDbl turns into 0, so
                ' the first addition for a date starts from zero.
                Dim debtHash As New Hashtable
                Dim paidHash As New Hashtable
                Dim totalcalc As New RegistryTotalsCalculator(New RegistryTotalsArgs(ManagerID, ProcedureID, DeptorID))
                Dim creditorclaim As CreditorRegistryDS
                Select Case Me._option
                    Case CreditorRegistryOption.Queue1
                        For Each d In _Date
                            ' Queues 1 and 2 pass True as the third argument of TotalSumClaimQueue
                            ' and queues 3 and 4 pass nothing there, while All passes True for all
                            ' four.
                            debtHash(d) = CDbl(debtHash(d)) + totalcalc.TotalSumClaimQueue(1, d, True)
                            paidHash(d) = CDbl(paidHash(d)) + totalcalc.TotalSumPaidQueue(1, d, 0, 0, True)
                        Next
                    Case CreditorRegistryOption.Queue2
                        For Each d In _Date
                            debtHash(d) = CDbl(debtHash(d)) + totalcalc.TotalSumClaimQueue(2, d, True)
                            paidHash(d) = CDbl(paidHash(d)) + totalcalc.TotalSumPaidQueue(2, d, 0, 0, True)
                        Next
                    Case CreditorRegistryOption.Queue3
                        For Each d In _Date
                            debtHash(d) = CDbl(debtHash(d)) + totalcalc.TotalSumClaimQueue(3, d)
                            paidHash(d) = CDbl(paidHash(d)) + totalcalc.TotalSumPaidQueue(3, d, 0, 0, True)
                        Next
                    Case CreditorRegistryOption.Queue4
                        For Each d In _Date
                            debtHash(d) = CDbl(debtHash(d)) + totalcalc.TotalSumClaimQueue(4, d)
                            paidHash(d) = CDbl(paidHash(d)) + totalcalc.TotalSumPaidQueue(4, d, 0, 0, True)
                        Next
                    Case CreditorRegistryOption.All

                        For Each d In _Date
                            debtHash(d) = CDbl(debtHash(d)) + totalcalc.TotalSumClaimQueue(1, d, True)
                            debtHash(d) = CDbl(debtHash(d)) + totalcalc.TotalSumClaimQueue(2, d, True)
                            debtHash(d) = CDbl(debtHash(d)) + totalcalc.TotalSumClaimQueue(3, d, True)
                            debtHash(d) = CDbl(debtHash(d)) + totalcalc.TotalSumClaimQueue(4, d, True)

                            paidHash(d) = CDbl(paidHash(d)) + totalcalc.TotalSumPaidQueue(1, d, 0, 0, True)
                            paidHash(d) = CDbl(paidHash(d)) + totalcalc.TotalSumPaidQueue(2, d, 0, 0, True)
                            paidHash(d) = CDbl(paidHash(d)) + totalcalc.TotalSumPaidQueue(3, d, 0, 0, True)
                            paidHash(d) = CDbl(paidHash(d)) + totalcalc.TotalSumPaidQueue(4, d, 0, 0, True)
                        Next
                End Select
                ' Loads all claims of the procedure. Its CreditorClaimHistory table is filled
                ' below only for claims excluded before a date.
                creditorclaim = OBVEVO.Data.BO.CreditorClaimBO.GetAllByManProcId(ManProcID)

                For Each d In _Date
                    ' From here debtHash holds claims less payments. For example, claims of 1000
                    ' with 300 paid on a date leave a debt of 700.
                    debtHash(d) = CDbl(debtHash(d)) - CDbl(paidHash(d))
                Next

                sb.Append("<itogo>")
                For Each d In _Date
                    If debtHash(d) Is Nothing Then
                        debtHash(d) = 0
                        paidHash(d) = 0
                    End If
                    For Each drClaim In creditorclaim.CreditorClaim
                        ' A claim excluded before the date has its sum taken off that date's debt,
                        ' and its history rows are loaded into the same dataset.
                        If Not drClaim.Isexclude_dateNull AndAlso drClaim.exclude_date < d Then
                            debtHash(d) = CDbl(debtHash(d)) - drClaim.claim_sum
                            OBVEVO.Data.BO.CreditorClaimHistoryBO.GetListByClaimID(drClaim.claim_id, _closeDate, creditorclaim)
                        End If
                    Next
                    ' Every history row in the dataset at this point moves its sum_paid from paid
                    ' back to debt. Rows loaded for an earlier date stay in the table and are
                    ' applied again for later dates.
                    For Each drHistory In creditorclaim.CreditorClaimHistory
                        paidHash(d) = CDbl(paidHash(d)) - drHistory.sum_paid
                        debtHash(d) = CDbl(debtHash(d)) + drHistory.sum_paid
                    Next
                    ' Spaces in amounts become &#160; so each formatted figure stays unbroken. The
                    ' date attribute uses the default string form of the Date.
                    sb.Append("<sum date=""" & d & """>" _
                        & "<debt>" & Util.FormatCurrency(CDbl(debtHash(d))).Replace(" ", "&#160;") & "</debt>" _
                        & "<paid>" & Util.FormatCurrency(CDbl(paidHash(d))).Replace(" ", "&#160;") & "</paid>" _
                        & "</sum>")
                Next
                sb.Append("</itogo>")
                s = sb.ToString
            ' Builds the per-claim tables of the old registry format. GetListByQueue fills
            ' creditorclaim with the claims of one queue, and its third argument (0 to 3, as
            ' below) selects a subset within that queue. THIRDQUEUETOTAL emits no claim elements,
            ' only the <itogo> totals.
            Case "REGISTRY.FIRSTQUEUE", "REGISTRY.SECONDQUEUE", "REGISTRY.THIRDQUEUE", "REGISTRY.THIRDQUEUESHTRAF", "REGISTRY.THIRDQUEUETOTAL", "REGISTRY.QUEUE4"
                Dim creditorclaim As New CreditorRegistryDS
                Dim sb As New StringBuilder
                Dim xmlDoc As New XmlDocument
                Select Case row.dataname.ToUpper
                    Case "REGISTRY.FIRSTQUEUE"
                        OBVEVO.Data.BO.CreditorClaimBO.GetListByQueue(ManProcID, 1, 0, _closeDate, creditorclaim)
                    Case "REGISTRY.SECONDQUEUE"
                        OBVEVO.Data.BO.CreditorClaimBO.GetListByQueue(ManProcID, 2, 0, _closeDate, creditorclaim)
                    Case "REGISTRY.THIRDQUEUE"
                        OBVEVO.Data.BO.CreditorClaimBO.GetListByQueue(ManProcID, 3, 1, _closeDate, creditorclaim)
                    Case "REGISTRY.THIRDQUEUESHTRAF"
                        OBVEVO.Data.BO.CreditorClaimBO.GetListByQueue(ManProcID, 3, 2, _closeDate, creditorclaim)
                    Case "REGISTRY.THIRDQUEUETOTAL"
                        OBVEVO.Data.BO.CreditorClaimBO.GetListByQueue(ManProcID, 3, 3, _closeDate, creditorclaim)
                    Case "REGISTRY.QUEUE4"
                        OBVEVO.Data.BO.CreditorClaimBO.GetListByQueue(ManProcID, 4, 0, _closeDate, creditorclaim)
                End Select
                ' Running number printed in <n>. It also advances for THIRDQUEUETOTAL, where it is
                ' not printed.
                Dim counter As Integer = 1

                Dim debtHash As New Hashtable
                Dim paidHash As New Hashtable


                For Each row2 As CreditorRegistryDS.CreditorClaimRow In creditorclaim.CreditorClaim.Rows
                    'Очищаем таблицу истории требований
                    creditorclaim.CreditorClaimHistory.Clear()
                    ' Only the current claim's history is loaded, so the per-date sums below see
                    ' just that claim.
                    OBVEVO.Data.BO.CreditorClaimHistoryBO.GetListByClaimID(row2.claim_id, _closeDate, creditorclaim)
                    ' The empty Then branches skip claim markup for THIRDQUEUETOTAL, while the
                    ' totals are still accumulated.
                    If row.dataname.ToUpper = "REGISTRY.THIRDQUEUETOTAL" Then
                    Else
                        sb.Append("<claim>")
                        sb.Append("<n>" & counter & "</n>")
                        ' Address parts each go into their own CDATA section, and absent parts are
                        ' skipped. Every part after the postal index gets a leading comma whether
                        ' or not the index was written.
                        If Not IsDBNull(row2("_name")) Then
                            sb.Append("<creditor>" & xmlDoc.CreateCDataSection(CType(row2("_name"), String).Replace("]]>", "]] >")).OuterXml & "</creditor>")
                        End If
                        sb.Append("<address>")
                        If Not IsDBNull(row2("_post_index")) Then
                            sb.Append(xmlDoc.CreateCDataSection(CType(row2("_post_index"), String).Replace("]]>", "]] >")).OuterXml)
                        End If
                        If Not IsDBNull(row2("_region1")) Then
                            sb.Append(", " & xmlDoc.CreateCDataSection(CType(row2("_region1"), String).Replace("]]>", "]] >")).OuterXml)
                        End If
                        If Not IsDBNull(row2("_city")) Then
                            sb.Append(", " & xmlDoc.CreateCDataSection(CType(row2("_city"), String).Replace("]]>", "]] >")).OuterXml)
                        End If
                        If Not IsDBNull(row2("_a_address")) Then
                            sb.Append(", " & xmlDoc.CreateCDataSection(CType(row2("_a_address"), String).Replace("]]>", "]] >")).OuterXml)
                        End If
                        sb.Append("</address>")
                        If Not row2.IsnoteNull Then
                            sb.Append("<note>" & xmlDoc.CreateCDataSection(row2.note.Replace("]]>", "]] >")).OuterXml & "</note>")
                        End If
                        If Not row2.IscommitmentNull Then
                            sb.Append("<commitment>" & xmlDoc.CreateCDataSection(row2.commitment.Replace("]]>", "]] >")).OuterXml & "</commitment>")
                        End If
                        If Not row2.IsclaimNull Then
                            sb.Append("<data_i_nomer>" & xmlDoc.CreateCDataSection(row2.claim.Replace("]]>", "]] >")).OuterXml & "</data_i_nomer>")
                        End If
                    End If

                    ' The exclusion text follows the note, and when a note exists a CDATA <br> is
                    ' written before it.
                    If Not row2.Isexclude_dateNull Then
                        sb.Append("<exclude_date>")
                        If Not row2.IsnoteNull Then
                            sb.Append(xmlDoc.CreateCDataSection("<br>").OuterXml)
                        End If
                        sb.Append("Исключён из реестра " & row2.exclude_date.ToShortDateString)
                        sb.Append("</exclude_date>")
                    End If

                    ' Writes one <date> column per registry date, each adding to debtHash and
                    ' paidHash under that date.
                    For Each staticDate In _Date
                        Dim hasPaidDate As Boolean = False
                        Dim sumpaidstr As String
                        Dim SumDebt As Double
                        Dim SumClaim As Object


                        If row.dataname.ToUpper = "REGISTRY.THIRDQUEUETOTAL" Then
                        Else
                            sb.Append("<date date=""" & staticDate & """>")
                        End If
                        ' Paid so far is the sum_paid of this claim's history rows that were paid
                        ' on or before the date and whose hist_id equals root_id. For example,
                        ' rows of 200 and 100 paid before the date give 300.
                        SumClaim = creditorclaim.CreditorClaimHistory.Where(Function(d) d.claim_id = row2.claim_id AndAlso d.date_paid <= staticDate AndAlso d.hist_id = d.root_id).Sum(Function(d) d.sum_paid)

                        'Если сегодня вычитаем требование из-за исключения
                        If Not row2.Isexclude_dateNull AndAlso row2.exclude_date > staticDate AndAlso row2.date_in <= staticDate Then
                            'То строкой "Оплачено" рисуем наличие
                            If IsDBNull(SumClaim) Then
                                sumpaidstr = Util.FormatCurrency(0)
                                paidHash(staticDate) = CDbl(paidHash(staticDate)) + 0
                            Else
                                sumpaidstr = Util.FormatCurrency(CDbl(SumClaim)).Replace(" ", "&#160;")
                                paidHash(staticDate) = CDbl(paidHash(staticDate)) + CDbl(SumClaim)
                            End If
                            'А сумму убираем
                            If IsDBNull(SumClaim) Then
                                ' A claim entered by the date and excluded after it is still
                                ' listed. For example, a claim_sum of 1000 with 300 paid prints a
                                ' debt of 700 and paid 300.
                                SumDebt = row2.claim_sum
                            Else
                                SumDebt = row2.claim_sum - CDbl(SumClaim)
                            End If
                            debtHash(staticDate) = CDbl(debtHash(staticDate)) + SumDebt
                        ElseIf row2.Isexclude_dateNull AndAlso row2.date_in <= staticDate Then
                            If IsDBNull(SumClaim) Then
                                sumpaidstr = Util.FormatCurrency(0)
                                paidHash(staticDate) = CDbl(paidHash(staticDate)) + 0
                            Else
                                sumpaidstr = Util.FormatCurrency(CDbl(SumClaim)).Replace(" ", "&#160;")
                                paidHash(staticDate) = CDbl(paidHash(staticDate)) + CDbl(SumClaim)
                            End If
                            If IsDBNull(SumClaim) Then
                                If Not row2.Isclaim_sumNull Then
                                    SumDebt = row2.claim_sum
                                Else
                                    SumDebt = 0
                                End If

                            Else
                                If Not row2.Isclaim_sumNull Then
                                    SumDebt = row2.claim_sum - CDbl(SumClaim)
                                Else
                                    SumDebt = 0
                                End If
                            End If
                            debtHash(staticDate) = CDbl(debtHash(staticDate)) + SumDebt
                        Else
                            ' Any other case (a claim not yet entered, or one excluded on or
                            ' before the date) prints dashes and adds nothing to either total.
                            hasPaidDate = True
                            SumDebt = 0
                            debtHash(staticDate) = CDbl(debtHash(staticDate)) + SumDebt
                            sumpaidstr = "—"
                            paidHash(staticDate) = CDbl(paidHash(staticDate)) + 0
                        End If
                        If row.dataname.ToUpper = "REGISTRY.THIRDQUEUETOTAL" Then
                        Else
                            If hasPaidDate Then
                                sb.Append("<debt>—</debt>")
                                sb.Append("<paid>—</paid>")
                            Else
                                sb.Append("<debt>" & Util.FormatCurrency(SumDebt).Replace(" ", "&#160;") & "</debt>")
                                sb.Append("<paid>" & sumpaidstr & "</paid>")
                            End If
                        End If
                        If row.dataname.ToUpper = "REGISTRY.THIRDQUEUETOTAL" Then
                        Else
                            sb.Append("</date>")
                        End If
                    Next
                    If row.dataname.ToUpper = "REGISTRY.THIRDQUEUETOTAL" Then
                    Else
                        sb.Append("</claim>")
                    End If
                    counter += 1
                Next
                ' Totals per date over all claims read above; a date with no claims gets 0 for
                ' both.
                sb.Append("<itogo>")
                For Each staticDate In _Date
                    If debtHash(staticDate) Is Nothing Then
                        debtHash(staticDate) = 0
                        paidHash(staticDate) = 0
                    End If
                    sb.Append("<sum date=""" & staticDate & """>" _
                        & "<debt>" & Util.FormatCurrency(CDbl(debtHash(staticDate))).Replace(" ", "&#160;") & "</debt>" _
                        & "<paid>" & Util.FormatCurrency(CDbl(paidHash(staticDate))).Replace(" ", "&#160;") & "</paid>" _
                        & "</sum>")
                Next


                sb.Append("</itogo>")
                s = sb.ToString
            Case "REGISTRYNEW.SHOW_COMMENTS"
                ' The flag is printed in its string form, True or False.
                s = CStr(Me.ShowComments)

            Case Else
                ' The base generator handles unlisted names and adds its own row; Exit Sub avoids
                ' a second row.
                MyBase.PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)

                Exit Sub
        End Select

        ' Common exit for every handled case. s may be empty, as when the close date is unset.
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, _
                        row.type, s, row.param_id, False, row.visible)

    End Sub

#Region "Подготовка параметров для новых реестров кредиторов"

    ''' <summary>
    ''' Первая вспомогательная функция
    ''' </summary>
    Private Shared Function Escape(ByVal value As String, ByVal doc As XmlDocument) As String
        ' Applies the same CDATA escaping as the inline calls; it is used for the creditor info
        ' elements.
        Return doc.CreateCDataSection(value.Replace("]]>", "]] >")).OuterXml
    End Function

    ''' <summary>
    ''' Очередь Реестра
    ''' </summary>
    Public Shared Function PrepareRegistryNewQueueInfo( _
        ByVal param As String, _
        ByVal manager_id As Guid, _
        ByVal procedure_id As Guid, _
        ByVal deptor_id As Guid, _
        ByVal dateRegistry As Date _
    ) As String
        ' The name selects a queue and a raw part, with B names using queue 10. An unknown name
        ' leaves both at 0.
        Dim queue As Byte = 0
        Dim part As Byte = 0
        Select Case param
            Case "REGISTRYNEW.FIRSTQUEUEINFO"
                queue = 1
                part = 1
            Case "REGISTRYNEW.SECONDQUEUEINFO"
                queue = 2
                part = 1
            Case "REGISTRYNEW.THIRDQUEUEINFOP1"
                queue = 3
                part = 1
            Case "REGISTRYNEW.THIRDQUEUEINFOP2"
                queue = 3
                part = 2
            Case "REGISTRYNEW.THIRDQUEUEINFOP4"
                queue = 3
                part = 4
            Case "REGISTRYNEW.BQUEUEINFOP1"
                queue = 10
                part = 1
            Case "REGISTRYNEW.BQUEUEINFOP2"
                queue = 10
                part = 2
            Case "REGISTRYNEW.BQUEUEINFOP4"
                queue = 10
                part = 4
        End Select

        ' Drops any earlier list for this queue and part, so preparing the same parameter again
        ' keeps a single entry for DebtorClaimsCount.
        If _newRegistryList IsNot Nothing Then
            _newRegistryList.RemoveAll(Function(r) r.queue = queue AndAlso r.part = part)
        End If

        Dim sb As New StringBuilder
        Dim doc As New XmlDocument
        Dim data As IList(Of String) = Nothing
        Dim args As RegistryTotalsArgs = New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)
        ' Reads the registry rows of the queue and part as of the date.
        Dim list As IList(Of CreditorRegistryDS.CreditorRegistryRow) = RegistryFacade.GetCreditorRegistryListByQueue( _
            args, queue, part, dateRegistry)

        Dim clGuids As Generic.List(Of Guid)

        'Намерено исправление зациклевания при печати реестров очереди с объединенными кредиторами
        Dim clist As IList(Of CreditorRegistryDS.CreditorClaimRow) = RegistryFacade.GetCreditorClaimListByQueue( _
            args, queue, CreditorClaimBO.ConvertClaimPart(queue, part), dateRegistry)
        ' Claims of the queue may point at registry rows missing from the list. Each such distinct
        ' registry_id is loaded by id and appended, and ids that return Nothing are skipped.
        If clist.Count > 0 Then
            Dim droc As Generic.List(Of Guid) = (From c In clist Select c.registry_id).Distinct.ToList
            Dim registryIds As Generic.List(Of Guid) = list.Select(Function(o) o.registry_id).ToList
            clGuids = droc.Where(Function(r) (Not registryIds.Contains(r))).ToList
            If clGuids.Count > 0 Then
                For Each it As Guid In clGuids
                    Dim NewRegistryRow As CreditorRegistryDS.CreditorRegistryRow = OBVEVO.Data.BO.CreditorRegistryBO.GetRegistryRowById(it)
                    If Not NewRegistryRow Is Nothing Then list.Add(NewRegistryRow)
                Next
            End If
        End If
        ' An empty list returns an empty string and stores nothing, so the pair's earlier entry,
        ' removed above, stays removed.
        If list.Count > 0 Then
            ' The first manager procedure row for these ids supplies the manproc id used to load
            ' all claims, plus the verdict id and manager name that GetNote takes.
            Dim mananager As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = OBVEVO.Data.BO.ManagerProcedureBO.GetById(manager_id, procedure_id, deptor_id).ManagerProcedure(0)
            Dim creditorClaim As CreditorRegistryDS = OBVEVO.Data.BO.CreditorClaimBO.GetAllByManProcId(mananager.manproc_id)
            Dim sendingManager As String = OBVEVO.Data.BO.ManagerBO.GetManagerName(mananager.manager_id, True)

            'Делаем выборку из требований кредиторов

            Dim newList As List(Of CreditorRegistryDS.CreditorRegistryRow) = (From n In list _
                Where Not n.Isnumber_lineNull AndAlso n.is_moved = False _
                Order By n.number_line _
                Select n).ToList()
            Dim l1 As IList(Of CreditorRegistryDS.CreditorRegistryRow) = list

            Dim l2 As IList(Of CreditorRegistryDS.CreditorRegistryRow) = (From n In l1 _
                Where n.is_moved = True Select n).ToList()
            ' newList holds the rows that have a line number and are not moved, ordered by
            ' number_line, followed by every moved row in list order. Rows that are not moved and
            ' have no line number are in neither part, so they are neither printed nor stored for
            ' the count.
            newList.AddRange(l2)

            Dim row As CreditorRegistryDS.CreditorRegistryRow
            For Each row In newList
                sb.Append("<row>")
                If Not row.Isnumber_lineNull Then
                    sb.AppendFormat("<pp>{0}</pp>", row.number_line)
                End If
                If Not row.Isdate_inNull Then
                    sb.Append("<date_in>" & row.date_in & "</date_in>")
                End If
                If Not row.Iscontact_idNull Then
                    sb.AppendFormat("<creditor_id>{0}</creditor_id>", row.contact_id)
                End If
                If Not row.Iscreditor_noNull Then
                    sb.Append("<creditor_no>" & row.creditor_no & "</creditor_no>")
                End If

                'Выборка аттрибутов по списку с сортировкой
                data = OBVEVO.Data.BO.CreditorBO.GetCreditorInfo(row)
                ' Requires GetCreditorInfo to return at least six entries. Empty entries are
                ' skipped; the others are written under the _parts tag with the same index.
                For i As Integer = 0 To 5 Step 1
                    If Not data(i) = String.Empty Then
                        sb.AppendFormat("<{0}>{1}</{0}>", _parts(i), Escape(data(i), doc))
                    End If
                Next

                sb.Append("<note>")

                ' The note is also written back into row.note, and DebtorClaimsCount later leaves
                ' out rows whose note is not empty.
                Dim str As String = OBVEVO.Data.BO.CreditorRegistryBO.GetNote(row, creditorClaim, mananager.verdict_def_id, sendingManager, queue, part)
                If Not String.IsNullOrEmpty(str) Then
                    row.note = str
                    sb.Append(doc.CreateCDataSection(str.Replace("]]>", "]] >")).OuterXml)
                End If


                sb.Append("</note>")
                sb.Append("</row>")
            Next

            'добавляем новый реестр кредиторов в общий список новых реестров
            Dim newRegistry As New CreditorRegistryWithNote(queue, part, newList)
            If _newRegistryList Is Nothing Then
                _newRegistryList = New List(Of CreditorRegistryWithNote)
            End If
            _newRegistryList.Add(newRegistry)
        End If

        Return sb.ToString
    End Function


    ''' <summary>
    ''' Получение данных для очереди/части реестра
    ''' </summary>
    Public Shared Function PrepareRegistryNewQueueClaim( _
        ByVal param As String, _
        ByVal manager_id As Guid, _
        ByVal procedure_id As Guid, _
        ByVal deptor_id As Guid, _
        ByVal dateRegistry As Date _
    ) As String

        ' ParseQueueOrPart turns the name into a queue and part. For queues 3 and 10 the part is
        ' already converted by ConvertClaimPart, unlike the raw part PrepareRegistryNewQueueInfo
        ' passes to the facade.
        Dim queue As Byte = 0
        Dim part As Byte = 0
        ParseQueueOrPart(param, queue, part)
        Dim sb As New StringBuilder
        Dim doc As New XmlDocument

        Dim list As IList(Of CreditorRegistryDS.CreditorClaimRow) = RegistryFacade.GetCreditorClaimListByQueue( _
                  New RegistryTotalsArgs(manager_id, procedure_id, deptor_id), queue, part, dateRegistry)

        'Объединяем 
        Dim newlist As New List(Of CreditorRegistryDS.CreditorClaimRow)

        ' Grouped claims come first, ordered by group and then by creditor number, so each group
        ' forms one consecutive run led by its lowest creditor number. Ungrouped claims follow in
        ' list order.
        newlist.AddRange((From j In list _
                Where (Not j.Isclaim_group_idNull) _
                Order By j.claim_group_id, j._creditor_no _
                Select j))
        newlist.AddRange(From j1 In list Where (j1.Isclaim_group_idNull))


        Dim newlist2 As New List(Of CreditorRegistryDS.CreditorClaimRow)

        If newlist.Count > 0 Then
            Dim contact_guid_user As Guid = Guid.Empty

            If Not _CreditorContactID = String.Empty Then
                ' A non-empty contact id must be in Guid format, or this constructor throws
                ' FormatException.
                contact_guid_user = New Guid(_CreditorContactID)
            End If

            ' The loop merges consecutive rows that share claim_group_id into the first row of
            ' that run. Ungrouped rows come last in newlist, and each is kept as its own row.
            Dim oldff As Guid = If(newlist.Item(0).Isclaim_group_idNull, Guid.Empty, newlist.Item(0).claim_group_id)
            Dim oldclaim As CreditorRegistryDS.CreditorClaimRow = newlist.Item(0)
            Dim str As String = String.Empty

            ' For example, rows of group G with creditor numbers 3 and 5, followed by an ungrouped
            ' row 7, give two rows: the row for 3 with _creditor_numbers "3; 5", and row 7 with
            ' "7".
            For Each claim As CreditorRegistryDS.CreditorClaimRow In newlist
                If Not claim Is oldclaim AndAlso (claim.Isclaim_group_idNull OrElse Not claim.claim_group_id = oldff) Then
                    ' The merged values are written into the first row of the run itself, so the
                    ' DataRow returned by the facade is changed.
                    oldclaim._creditor_numbers = str
                    newlist2.Add(oldclaim)
                    oldff = If(claim.Isclaim_group_idNull, Guid.Empty, claim.claim_group_id)
                    oldclaim = claim
                    str = String.Empty
                End If
                If Not String.IsNullOrEmpty(str) Then str &= "; "
                str &= claim._creditor_no.ToString
                ' When the extract's creditor belongs to a group, the kept row takes that
                ' creditor's contact id and registry id and therefore prints that creditor's id.
                ' With no extract set, the id compared is Guid.Empty.
                If claim._contact_id = contact_guid_user Then
                    oldclaim._contact_id = contact_guid_user
                    oldclaim.registry_id = claim.registry_id

                End If
            Next
            oldclaim._creditor_numbers = str
            newlist2.Add(oldclaim)
        End If

        'Сортируем 
        Dim newList3 As List(Of CreditorRegistryDS.CreditorClaimRow) = (From n In newlist2 _
                            Order By n._creditor_no, n.date_in Select n).ToList()

        ' newList3 orders the merged rows by their first creditor number, then by date_in.
        Dim row As CreditorRegistryDS.CreditorClaimRow
        For Each row In newList3
            sb.Append("<row>")
            If Not row.Isnumber_lineNull Then
                sb.Append("<pp>" & row.number_line & "</pp>")
            End If
            If Not row.Isdate_inNull Then
                sb.Append("<date_in>" & row.date_in & "</date_in>")
            End If
            If Not row.Is_contact_idNull Then
                sb.AppendFormat("<creditor_id>{0}</creditor_id>", row._contact_id)
            End If
            ' A merged row prints its joined numbers; any other row prints its own creditor
            ' number.
            If Not row.Is_creditor_numbersNull AndAlso Not String.IsNullOrEmpty(row._creditor_numbers) Then
                sb.Append("<creditor_no>" & row._creditor_numbers & "</creditor_no>")
            ElseIf Not row.Is_creditor_noNull Then
                sb.Append("<creditor_no>" & row._creditor_no & "</creditor_no>")
            End If

            If Not row.Isclaim_noNull Then
                sb.Append("<claim_no>" & row.claim_no & "</claim_no>")
            End If

            If Not row.IscommitmentNull Then
                sb.Append("<commitment>" & doc.CreateCDataSection(row.commitment.Replace("]]>", "]] >")).OuterXml & "</commitment>")
            End If
            'предмет требований
            If Not row.IsclaimNull Then
                sb.Append("<claim>" & doc.CreateCDataSection(row.claim.Replace("]]>", "]] >")).OuterXml & "</claim>")
            End If
            If Not row.Isclaim_dateNull Then
                sb.Append("<claim_date>" & doc.CreateCDataSection(CStr(row.claim_date).Replace("]]>", "]] >")).OuterXml & "</claim_date>")
            End If
            'сумма требования
            If Not row.Isclaim_sumNull Then
                sb.Append("<claim_sum>" & doc.CreateCDataSection(Util.FormatCurrency(CDbl(row.claim_sum)).Replace(" ", "&#160;")).OuterXml & "</claim_sum>")
            End If
            If Not row.IsreasonNull Then
                sb.Append("<reason>" & doc.CreateCDataSection(row.reason.Replace("]]>", "]] >")).OuterXml & "</reason>")
            End If
            If Not row.IscommentNull Then
                sb.Append("<comment>" & doc.CreateCDataSection(row.comment.Replace("]]>", "]] >")).OuterXml & "</comment>")
            End If
            'Для проценты добавляем период и ставку
            Select Case param
                ' Interest claims of part 3 also print references to the claim the interest was
                ' charged on.
                Case "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.BQUEUECLAIMP3"

                    'Вычисление ccылки на реквизиты требования под которым начисленны проценты
                    Dim creditor_claim As CreditorRegistryDS.CreditorClaimRow
                    Dim creditorClaimDS As New CreditorRegistryDS

                    ' claim_ref_id is read as a claim id for ungrouped rows and as a claim group
                    ' id for grouped rows. The first claim found supplies the numbers and sum, and
                    ' finding none throws.
                    If row.Isclaim_group_idNull Then
                        'Получение требования по ссылке на требование_ид
                        CreditorClaimBO.GetById(row.claim_ref_id, creditorClaimDS)
                    Else
                        'Получение требования по ссылке на требование_Группы_ид
                        creditorClaimDS = CreditorClaimBO.GetByClaimGroupId(row.claim_ref_id)
                    End If

                    If creditorClaimDS.CreditorClaim.Count = 0 Then
                        Throw New Exception("Требование, на которое начислены проценты, не найдено")
                    Else
                        creditor_claim = creditorClaimDS.CreditorClaim.Item(0)
                    End If

                    Dim cur_queue As Integer = creditor_claim._queue
                    Dim cur_part As Integer = creditor_claim._part
                    Dim cur_sub_part As Integer

                    'Получение флага строительного объекта/точки
                    Dim sign_builder As Boolean = OBVEVO.Data.BO.DeptorBO.IsBuilder(deptor_id)
                    'Флаг 4 части требования, которая появляется только 1 раз за все банкротство
                    Dim sign_part_4 As Boolean = ((cur_queue = 3) AndAlso (Not sign_builder)) OrElse (cur_queue = 10)

                    ' The sub-part number comes from the referenced claim's queue and part and is
                    ' computed before the queue is renumbered below. For example, a non-builder
                    ' debtor with a queue 3, part 2 claim gets 12, a builder with queue 3, part 1
                    ' gets 21, and any other case gets 0, which prints no sub-part.
                    If (cur_part = 1) AndAlso (sign_part_4) Then
                        cur_sub_part = 8
                    ElseIf (cur_part = 2) AndAlso (sign_part_4) Then
                        cur_sub_part = 12
                    ElseIf (cur_part = 1) AndAlso (sign_builder) AndAlso (cur_queue = 3) Then
                        cur_sub_part = 21
                    ElseIf (cur_part = 2) AndAlso (sign_builder) AndAlso (cur_queue = 3) Then
                        cur_sub_part = 25
                    Else
                        cur_sub_part = 0
                    End If

                    'Преобразование очереди в дату обычного банкротства
                    If (sign_builder) AndAlso (cur_queue = 3) Then
                        ' For builder debtors only, the printed queue is renumbered: 3 becomes 4
                        ' and 10 becomes 3. A 3 turned into 4 cannot then match 10, so each value
                        ' changes at most once.
                        cur_queue = 4
                    End If
                    'Преобразование очереди в шестую дата строительного банкротства
                    If (sign_builder) AndAlso (cur_queue = 10) Then
                        cur_queue = 3
                    End If


                    'Формируем ссылку на номер требования
                    sb.Append("<claim_no_ref>")

                    If Not creditor_claim.Isclaim_noNull Then
                        ' For example, claim 17 in queue 3, part 2 of a non-builder debtor gives
                        ' №17Т, №3Р, №2Ч, №12Т.
                        sb.Append("№" & creditor_claim.claim_no & "Т, ")
                    End If

                    sb.Append("№" & cur_queue & "Р, ")

                    sb.Append("№" & creditor_claim._part & "Ч")

                    If cur_sub_part <> 0 Then
                        sb.Append(", №" & cur_sub_part & "Т")
                    End If

                    sb.Append("</claim_no_ref>")

                    'Формируем ссылку на сумму
                    sb.Append("<claim_sum_ref>" & doc.CreateCDataSection(Util.FormatCurrency(CDbl(creditor_claim.claim_sum)).Replace(" ", "&#160;")).OuterXml & "</claim_sum_ref>")

                    'Формируем ссылку на номер кредитора
                    Dim cur_creditor_no As String = String.Empty
                    ' Writes one №…К entry per claim row in the referenced set, so a group
                    ' reference lists every member creditor before the queue and part.
                    cur_creditor_no = String.Concat(creditorClaimDS.CreditorClaim.Select(Function(x) "№" & x._creditor_no.ToString & "К, ").ToArray)

                    sb.Append("<creditor_no_ref>")
                    sb.Append(cur_creditor_no)

                    sb.Append("№" & cur_queue & "Р, ")

                    sb.Append("№" & creditor_claim._part & "Ч")

                    If cur_sub_part <> 0 Then
                        ' Subtraction binds tighter than &, so sub-part 12 prints here as №11Т.
                        sb.Append(", №" & cur_sub_part - 1 & "Т")
                    End If

                    sb.Append("</creditor_no_ref>")

                    creditor_claim = Nothing

                    If Not row.Isperc_periodNull Then
                        sb.Append("<perc_period>" & doc.CreateCDataSection(row.perc_period.Replace("]]>", "]] >")).OuterXml & "</perc_period>")
                    End If
                    If Not row.Isperc_rateNull Then
                        ' The P format multiplies by 100 and uses the current culture's percent
                        ' pattern.
                        sb.Append("<perc_rate>" & doc.CreateCDataSection(row.perc_rate.ToString("P")).OuterXml & "</perc_rate>")
                    End If
            End Select
            If Not row.IsnoteNull Then
                sb.AppendFormat("<note>{0}</note>", doc.CreateCDataSection(row.note.Replace("]]>", "]] >")).OuterXml)
            End If
            sb.Append("</row>")
        Next


        Return sb.ToString
    End Function

    ''' <summary>
    ''' Получение исторических данных для очереди/части реестра
    ''' </summary>
    Public Shared Function PrepareRegistryNewQueueClaimHist( _
        ByVal param As String, _
        ByVal manager_id As Guid, _
        ByVal procedure_id As Guid, _
        ByVal deptor_id As Guid, _
        ByVal dateRegistry As Date _
    ) As String
        ' Part 3 names mark interest claims, which additionally print a creditor reference.
        Dim isClaimToPercent As Boolean
        Dim queue As Byte = 0
        Dim part As Byte = 0
        ParseQueueOrPart(param, queue, part)
        'Добавляем выделение для процентов на штраф для третьей очереди
        isClaimToPercent = param = "REGISTRYNEW.THIRDQUEUECLAIMHISTP3" OrElse param = "REGISTRYNEW.BQUEUECLAIMHISTP3"

        Dim args As New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)

        ' Claims are read with Date.MaxValue, so none is excluded by date here; dateRegistry is
        ' applied by the history query instead.
        Dim claimRows = RegistryFacade.GetCreditorClaimListByQueue(args, queue, part, Date.MaxValue).ToList()
        ' The shared _paymentItems list goes into the query, and the result is cast to a List. It
        ' is then reordered with HistoryComparer before printing.
        Dim paymentList As List(Of CreditorRegistryDS.CreditorClaimHistoryRow) = CType(CreditorClaimBO.GetCreditorClaimHistoryByQueue(args, queue, part, isClaimToPercent, dateRegistry, claimRows, _paymentItems, True, Nothing), List(Of CreditorRegistryDS.CreditorClaimHistoryRow))

        Dim sb As StringBuilder = New StringBuilder()
        Dim doc As New XmlDocument()

        'Сортируем
        paymentList = paymentList.OrderBy(Function(cn) cn, New HistoryComparer()).ToList()

        'определяем кол-во знаков после запятой для отображения процентной доли
        Dim PercentPercision As Integer = 2
        Dim PercentFormat As String = "{0:P2}"

        ' With the precision flag set, the number of decimals comes from StringUtils.GetSignsCount
        ' applied to the smallest percent times 100. Otherwise, or for an empty list, two decimals
        ' are used.
        If _histPercentPrecision AndAlso paymentList.Count > 0 Then
            Dim maxpercent As Decimal = paymentList.Min(Function(h) h.percent) * 100
            PercentPercision = StringUtils.GetSignsCount(maxpercent)
            PercentFormat = "{0:P" & PercentPercision & "}"
        End If


        For Each Payment In paymentList
            sb.Append("<row>")

            If Not Payment.Isnumber_lineNull Then
                sb.Append("<pp>" & Payment.number_line & "</pp>")
            End If

            ' Rows with an empty hist_id print no entry date, unpaid rest or payment date.
            If Not Payment.Isdate_inNull AndAlso (Not Payment.hist_id = Guid.Empty) Then
                sb.Append("<date_in>" & Payment.date_in & "</date_in>")
            End If

            If Not Payment.Is_contact_idNull Then
                sb.AppendFormat("<creditor_id>{0}</creditor_id>", Payment._contact_id)
            End If

            ' Each row's claim is read by id, and a grouped claim prints all member creditor
            ' numbers from GetGroupCreditorNumbers instead of its own.
            Dim clClaim As CreditorRegistryDS.CreditorClaimRow = OBVEVO.Data.BO.CreditorClaimBO.GetById(Payment.claim_id)

            If Not clClaim Is Nothing AndAlso Not clClaim.Isclaim_group_idNull Then
                sb.Append("<creditor_no>" & GetGroupCreditorNumbers(clClaim) & "</creditor_no>")
            ElseIf Not Payment.Is_creditor_noNull Then
                sb.Append("<creditor_no>" & Payment._creditor_no & "</creditor_no>")
            End If


            If Not Payment.Is_claim_noNull Then
                sb.Append("<claim_no>" & Payment._claim_no & "</claim_no>")
            End If

            If Not Payment.IscommentNull Then
                sb.Append("<comment>" & doc.CreateCDataSection(Payment.comment.Replace("]]>", "]]" & " " & ">")).OuterXml & "</comment>")

            End If
            If Not Payment.Issum_paidNull Then
                sb.Append("<sum_paid>" & doc.CreateCDataSection(Util.FormatCurrency(CDbl(Payment.sum_paid)).Replace(" ", "&#160;")).OuterXml & "</sum_paid>")
            End If

            If isClaimToPercent Then
                sb.Append("<creditor_no_ref>").Append(Payment._creditor_ref).Append("</creditor_no_ref>")
            End If

            Dim m_percent As String = "—"
            ' A zero percent prints a dash instead of a formatted value.
            If Payment.percent <> 0 Then
                m_percent = String.Format(PercentFormat, Payment.percent)
            End If
            sb.Append("<percent_ratio>" & doc.CreateCDataSection(m_percent).OuterXml & "</percent_ratio>")

            If Not Payment.hist_id = Guid.Empty Then
                sb.Append("<nepogasheno>" & doc.CreateCDataSection(Util.FormatCurrency(Payment.sum_rest).Replace(" ", "&#160;")).OuterXml & "</nepogasheno>")
            End If
            If Not Payment.Isdate_paidNull AndAlso (Not Payment.hist_id = Guid.Empty) Then
                sb.Append("<date_paid>" & doc.CreateCDataSection(CStr(Payment.date_paid)).OuterXml & "</date_paid>")
            End If
            If Not Payment.Is_exclude_dateNull Then
                sb.Append("<exclude_date>" & doc.CreateCDataSection(CStr(Payment._exclude_date)).OuterXml & "</exclude_date>")

            End If
            If Not Payment.Is_exclude_reasonNull Then
                sb.Append("<exclude_reason>" & doc.CreateCDataSection(Payment._exclude_reason.Replace("]]>", "]]" & " " & ">")).OuterXml & "</exclude_reason>")
            End If
            If Not Payment.IsnoteNull Then
                sb.Append("<note>" & doc.CreateCDataSection(Payment.note.Replace("]]>", "]]" & " " & ">")).OuterXml & "</note>")
            End If
            If Not Payment.Islink_to_nextNull Then
                sb.Append("<link_to_next>" & doc.CreateCDataSection(Payment.link_to_next.Replace("]]>", "]]" & " " & ">")).OuterXml & "</link_to_next>")
            End If

            sb.Append("</row>")
        Next
        Return sb.ToString

    End Function

    ''' <summary>
    ''' Получение данных для очереди/части реестра о залоговом ИГ
    ''' </summary>
    Public Shared Function PrepareRegistryNewQueueClaimPawn( _
        ByVal param As String, _
        ByVal manager_id As Guid, _
        ByVal procedure_id As Guid, _
        ByVal deptor_id As Guid, _
        ByVal dateRegistry As Date _
    ) As String
        Dim sb As New StringBuilder
        Dim doc As New XmlDocument
        Dim args As New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)
        Dim list As IEnumerable(Of CreditorRegistryDS.CreditorClaimPawnRow) = Nothing

        'Добавляем получение перечня требований о залоге
        If param.Contains("REGISTRYNEW.BQUEUECLAIM") Then
            list = RegistryFacade.GetCreditorClaimPawnListByQueue(args, dateRegistry, 10)
        Else
            list = RegistryFacade.GetCreditorClaimPawnListByQueue(args, dateRegistry, 3)
        End If

        For Each row As CreditorRegistryDS.CreditorClaimPawnRow In list
            sb.Append("<row>")
            If Not row.Isnumber_lineNull Then
                sb.Append("<pp>" & row.number_line & "</pp>")
            End If
            If Not row.Isdate_inNull Then
                sb.Append("<date_in>" & row.date_in & "</date_in>")
            End If
            If Not row.Is_contact_idNull Then
                sb.AppendFormat("<creditor_id>{0}</creditor_id>", row._contact_id)
            End If
            If Not row.Is_creditor_noNull Then
                sb.Append("<creditor_no>" & row._creditor_no & "</creditor_no>")
            End If
            If Not row.Is_claim_noNull Then
                sb.Append("<claim_no>" & row._claim_no & "</claim_no>")
            End If
            If Not row.IscontractNull Then
                sb.Append("<contract>" & doc.CreateCDataSection(row.contract.Replace("]]>", "]] >")).OuterXml & "</contract>")
            End If
            If Not row.Ispawn_sumNull Then
                sb.Append("<pawn_sum>" & doc.CreateCDataSection(Util.FormatCurrency(CDbl(row.pawn_sum)).Replace(" ", "&#160;")).OuterXml & "</pawn_sum>")
            End If
            ' A null percent prints a dash; any other value uses the P format.
            If row.Is_percentNull Then
                sb.Append("<percent_ratio>" & doc.CreateCDataSection("—").OuterXml & "</percent_ratio>")
            Else
                sb.Append("<percent_ratio>" & doc.CreateCDataSection(row._percent.ToString("P")).OuterXml & "</percent_ratio>")
            End If
            If Not row.IsnoteNull Then
                sb.Append("<note>" & doc.CreateCDataSection(row.note.Replace("]]>", "]] >")).OuterXml & "</note>")
            End If
            sb.Append("</row>")
        Next

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Получение очереди, части очереди
    ''' </summary>
    Private Shared Sub ParseQueueOrPart(ByVal param As String, ByRef queue As Byte, ByRef part As Byte)
        ' Claim and history names share one mapping. Queues 1 and 2 use part 0, while the others
        ' convert the printed part number with ConvertClaimPart. Names not listed leave queue and
        ' part as the caller passed them.
        Select Case param
            Case "REGISTRYNEW.FIRSTQUEUECLAIM", "REGISTRYNEW.FIRSTQUEUECLAIMHIST"
                queue = 1
                part = 0
            Case "REGISTRYNEW.SECONDQUEUECLAIM", "REGISTRYNEW.SECONDQUEUECLAIMHIST"
                queue = 2
                part = 0
            Case "REGISTRYNEW.THIRDQUEUECLAIMP1", "REGISTRYNEW.THIRDQUEUECLAIMHISTP1"
                queue = 3
                part = CreditorClaimBO.ConvertClaimPart(queue, 1)
            Case "REGISTRYNEW.THIRDQUEUECLAIMP2", "REGISTRYNEW.THIRDQUEUECLAIMHISTP2"
                queue = 3
                part = CreditorClaimBO.ConvertClaimPart(queue, 2)
            Case "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.THIRDQUEUECLAIMHISTP3"
                queue = 3
                part = CreditorClaimBO.ConvertClaimPart(queue, 3)
            Case "REGISTRYNEW.THIRDQUEUECLAIMP4", "REGISTRYNEW.THIRDQUEUECLAIMHISTP4"
                queue = 3
                part = CreditorClaimBO.ConvertClaimPart(queue, 4)

            Case "REGISTRYNEW.BQUEUECLAIMP1", "REGISTRYNEW.BQUEUECLAIMHISTP1"
                queue = 10
                part = CreditorClaimBO.ConvertClaimPart(queue, 1)
            Case "REGISTRYNEW.BQUEUECLAIMP2", "REGISTRYNEW.BQUEUECLAIMHISTP2"
                queue = 10
                part = CreditorClaimBO.ConvertClaimPart(queue, 2)
            Case "REGISTRYNEW.BQUEUECLAIMP3", "REGISTRYNEW.BQUEUECLAIMHISTP3"
                queue = 10
                part = CreditorClaimBO.ConvertClaimPart(queue, 3)
            Case "REGISTRYNEW.BQUEUECLAIMP4", "REGISTRYNEW.BQUEUECLAIMHISTP4"
                queue = 10
                part = CreditorClaimBO.ConvertClaimPart(queue, 4)
        End Select
    End Sub

    ''' <summary>
    ''' Получение сводных данных для очереди реестра
    ''' </summary>
    Public Shared Function PrepareRegistryNewQueueSummary( _
        ByVal param As String, _
        ByVal ManagerID As Guid, _
        ByVal ProcedureID As Guid, _
        ByVal DeptorID As Guid, _
        ByVal dateRegistry As Date _
    ) As String
        Dim sb As New StringBuilder
        Dim doc As New XmlDocument
        Dim queue As Byte = 0
        Dim part As Byte = 0

        'Делаем свой XML-код

        Select Case param
            Case "REGISTRYNEW.SUMMARY1"
                queue = 1
                part = 1
            Case "REGISTRYNEW.SUMMARY2"
                queue = 2
                part = 1
            Case "REGISTRYNEW.SUMMARY31"
                queue = 3
                part = 1
            Case "REGISTRYNEW.SUMMARY32"
                queue = 3
                part = 2
            Case "REGISTRYNEW.SUMMARY33"
                queue = 3
                part = 3
            Case "REGISTRYNEW.SUMMARY34"
                queue = 3
                part = 4
            Case "REGISTRYNEW.SUMMARYB1"
                queue = 10
                part = 1
            Case "REGISTRYNEW.SUMMARYB2"
                queue = 10
                part = 2
            Case "REGISTRYNEW.SUMMARYB3"
                queue = 10
                part = 3
            Case "REGISTRYNEW.SUMMARYB4"
                queue = 10
                part = 4

        End Select

        Dim args As New RegistryTotalsArgs(ManagerID, ProcedureID, DeptorID)
        Dim _registryTotals As RegistryTotalsCalculator = New RegistryTotalsCalculator(args)
        Dim countCreditors As String

        ' Part 3 counts creditors through the calculator. Other parts count the rows stored by
        ' PrepareRegistryNewQueueInfo, which gives 0 until the matching info parameter has been
        ' prepared.
        If part = 3 Then
            countCreditors = _registryTotals.CountCreditors(queue, part, dateRegistry).ToString()
        Else
            countCreditors = DebtorClaimsCount(queue, part, dateRegistry).ToString()
        End If
        ' The counts and the part's claim sum use the raw part from the name, not the converted
        ' part.
        Dim countClaims As String = _registryTotals.CountInClaims(queue, part, dateRegistry).ToString()
        Dim countExcludedClaims As String = _registryTotals.CountExClaims(queue, part, dateRegistry).ToString()
        Dim totalSum As Double = _registryTotals.TotalSumClaim(queue, part, dateRegistry)
        Dim mycl As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow) = Nothing

        'Собираем список "исполнительных производств" от всего "Реестра" (+ия со сбросом суммы, а не процентов)
        mycl = CreditorClaimHistoryBO.GetListByQueue(args, _
                                   queue, _
                                   CreditorClaimBO.ConvertClaimPart(queue, part), dateRegistry, False) _
                                   .Where(Function(c) c._queue = queue AndAlso c._part = part).ToList

        ' Payments are computed from this queue and part's history rows as of the date (filtered
        ' again on the raw queue and part), passed with the shared _paymentItems to
        ' TotalSumImpactOfPledge.
        Dim PaymentList As Double = RegistryFacade.TotalSumImpactOfPledge(args, _
                                        queue, _
                                        part, dateRegistry, mycl, _paymentItems)

        Dim total As Double

        ' Only queues 3 and 10 fill total with the whole queue's claim sum; for other queues it
        ' stays 0.
        If queue = 3 OrElse queue = 10 Then
            total = _registryTotals.TotalSumClaimQueue(queue, dateRegistry)
        End If

        Dim percentRatio As Double

        Try
            Select Case param
                Case "REGISTRYNEW.SUMMARY1", "REGISTRYNEW.SUMMARY2"
                    ' Queues 1 and 2 divide by this part's claim sum; all others divide by the
                    ' whole queue's sum. A Double division by zero yields Infinity or NaN rather
                    ' than an exception. For example, 250 paid of 1000 gives 0.25, which the P
                    ' format prints as 25 percent with two decimals.
                    percentRatio = PaymentList / totalSum
                Case Else
                    percentRatio = PaymentList / total
            End Select
        Catch
            percentRatio = 0
        End Try

        sb.Append("<vsego_kreditorov>" & countCreditors & "</vsego_kreditorov>")
        sb.Append("<vsego_trebovaniy>" & countClaims & "</vsego_trebovaniy>")
        sb.Append("<obshaya_summa>" & doc.CreateCDataSection(Util.FormatCurrency(totalSum).Replace(" ", "&#160;").Replace("]]>", "]] >")).OuterXml & "</obshaya_summa>")
        sb.Append("<pogashennaya_summa>" & doc.CreateCDataSection(Util.FormatCurrency(PaymentList).Replace(" ", "&#160;").Replace("]]>", "]] >")).OuterXml & "</pogashennaya_summa>")

        ' Infinity or NaN, which come from a zero divisor, print a dash.
        If Double.IsInfinity(percentRatio) OrElse Double.IsNaN(percentRatio) Then
            sb.Append("<percent_ratio>" & doc.CreateCDataSection("—").OuterXml & "</percent_ratio>")
        Else
            sb.Append("<percent_ratio>" & doc.CreateCDataSection(percentRatio.ToString("P")).OuterXml & "</percent_ratio>")
        End If

        sb.Append("<isklucheno_trebovaniy>" & countExcludedClaims & "</isklucheno_trebovaniy>")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Получение количества кредиторов в очереди/части реестра
    ''' </summary>
    Private Shared Function DebtorClaimsCount(ByVal queue As Byte, ByVal part As Byte, ByVal dateRegistry As Date) As Integer
        ' Before any info call or reset there are no stored rows, so the count is 0.
        If _newRegistryList Is Nothing Then
            Return 0
        End If

        ' FirstOrDefault takes the list added for this queue and part. _newRegistryList is
        ' Shared, and PrepareRegistryNewQueueInfo replaces any earlier list for the same pair.
        Dim rl As List(Of CreditorRegistryDS.CreditorRegistryRow) = (From n In _newRegistryList _
                                    Where n.queue = queue AndAlso n.part = part _
                                    Select n.registryList).FirstOrDefault

        If rl Is Nothing Then
            Return 0
        End If

        Dim l As List(Of CreditorRegistryDS.CreditorRegistryRow) = New List(Of CreditorRegistryDS.CreditorRegistryRow)
        ' Counts stored rows with no note that are not moved and were entered on or before the
        ' date. For example, three stored rows entered by the date, one of them with a note, give
        ' 2.
        l.AddRange((From n In rl _
                     Where (n.IsnoteNull OrElse String.IsNullOrEmpty(n.note)) AndAlso Not n.is_moved AndAlso n.date_in <= dateRegistry).ToList)

        Return l.Count
    End Function

    Public Shared Sub SetNewRegistryListForTest()
        ' Replaces the list with an empty one, clearing the rows stored by earlier info calls.
        _newRegistryList = New List(Of CreditorRegistryWithNote)
    End Sub

    ''' <summary>
    ''' Формирование строки номеров кредиторов для требований объединенных по группам
    ''' </summary>
    Private Shared Function GetGroupCreditorNumbers(ByVal rowGroupId As CreditorRegistryDS.CreditorClaimRow) As String
        Dim result As String = String.Empty
        ' Reads all claims of the same group, ordered by creditor number, and skips null numbers.
        ' For example, members 5, 3 and one with no number give "3; 5"; an empty group gives an
        ' empty string.
        Dim cl As CreditorRegistryDS.CreditorClaimDataTable = OBVEVO.Data.BO.CreditorClaimBO.GetByClaimGroupId(rowGroupId.claim_group_id).CreditorClaim
        If cl.Count > 0 Then
            For Each row As CreditorRegistryDS.CreditorClaimRow In (From c In cl Order By c._creditor_no).ToList
                If Not row.Is_creditor_noNull Then
                    If Not String.IsNullOrEmpty(result) Then result &= "; "
                    result &= row._creditor_no.ToString
                End If
            Next
        End If
        Return result
    End Function

#End Region

End Class
