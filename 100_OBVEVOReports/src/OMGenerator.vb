' Produces the text of a creditors' meeting report for one action in a bankruptcy case.
' GetActionReport either returns the document body already saved with the action's status or calls
' GenerateActionReport. GenerateActionReport finds the action's XSLT-based document and applies
' its template file to the XML that CreateActionReportXml builds. That XML gathers stored
' parameter values, case, manager and debtor data, debt totals, queue percentages and the meeting
' agenda. All members are Shared; only the constructor uses the BaseGenerator state.
Imports System.IO
Imports System.Text
Imports System.Xml

Imports OBVEVO.Common


'<summary>
' Класс для создания отчета по Собранию кредиторов
'</summary>
''' <summary>
''' Builds the creditors' meeting report: it returns a saved document body or fills an XSLT template
''' with parameters collected from the case.
''' </summary>
Public Class OMGenerator
    Inherits BaseGenerator


    ''' <summary>
    ''' Builds the generator for one document within one case, with fixed values for the remaining
    ''' base options.
    ''' </summary>
    Public Sub New(ByVal ADocumentID As Guid, _
                   ByVal AManProcID As Guid, _
                   ByVal AManagerID As Guid, _
                   ByVal AProcedureID As Guid, _
                   ByVal ADeptorID As Guid)

        ' The base receives the debtor id before the procedure id, the reverse of this
        ' constructor's parameter order.
        MyBase.New(ADocumentID, AManProcID, AManagerID, ADeptorID, AProcedureID, False, Date.MinValue, False)

    End Sub


#Region "Методы класса"

    ''' <summary>
    ''' When isLoad is True, only the stored body is read and nothing is generated. The result is
    ''' empty if the action has no status row. When isLoad is False, a non-null stored body is still
    ''' preferred, and generation happens only if there is none.
    ''' </summary>
    Public Shared Function GetActionReport(isLoad As Boolean, manproc_id As Guid, action_id As Guid) As String
        Dim act_report As String = String.Empty
        ' The status is looked up by the case id and the action id. Only the first returned row is
        ' used.
        Dim act_status As Data.ActionStatusDS = Data.BO.ActionStatusBO.GetByID(manproc_id, action_id, Nothing)
        If (isLoad) Then
            If act_status.ActionStatus.Count > 0 Then
                act_report = act_status.ActionStatus(0).document_body
            End If
        Else
            If act_status.ActionStatus.Count > 0 AndAlso Not act_status.ActionStatus(0).Isdocument_bodyNull() Then
                act_report = act_status.ActionStatus(0).document_body
            Else
                act_report = GenerateActionReport(manproc_id, action_id)
            End If

        End If

        ' Saved and generated text alike get &quot; turned back into a plain double quote.
        Return act_report.Replace("&quot;", """")
    End Function

    ''' <summary>
    ''' Генерация отчета по выполнению действия.
    ''' </summary>
    ''' <param name="manproc_id">Идентификатор банкротного дела.</param>
    ''' <param name="action_id">Идентификатор действия.</param>
    ''' <returns>Сгенерированный документ.</returns>
    Public Shared Function GenerateActionReport(manproc_id As Guid, action_id As Guid) As String
        ' The procedure id comes from the case's first ManagerProcedure row, and the action's
        ' documents are looked up under that procedure.
        Dim procedureid As Guid = Data.BO.ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure(0).procedure_id
        Dim act_doc_ds As Data.ActionDocumentDS = Data.BO.ActionDocumentBO.GetByAction(procedureid, action_id)

        ' This stays empty and is returned only when no linked document qualifies, because the
        ' first one that does returns from inside the loop.
        Dim res As String = String.Empty
        For Each act_doc_row As Data.ActionDocumentDS.ActionDocumentRow In act_doc_ds.ActionDocument
            If Not act_doc_row.Isdocument_idNull() Then
                Dim ds As Data.DocumentDS = Data.BO.DocumentBO.GetById(act_doc_row.document_id)
                If ds.Document.Count > 0 Then
                    ' Only documents of type 3 are rendered here. Rows of other types, and rows
                    ' without a document id, are skipped, and the loop moves to the next linked
                    ' document.
                    If ds.Document(0).type = 3 Then
                        Dim xlt As New Xml.Xsl.XslCompiledTransform
                        Dim mem_stream As MemoryStream = New MemoryStream()

                        ' The document whose id converts from 447 is never rendered here. It falls
                        ' through to the next linked document.
                        If ds.Document(0).document_id <> Util.ConvertLongToGuid(447) Then
                            ' Template file names are taken relative to the configured XSLT
                            ' template root folder.
                            Dim file_path As String = System.IO.Path.Combine(Settings.Instance.AXsltTemplateRoot, ds.Document(0).template)
                            ' A missing template produces a user warning and then an exception, so
                            ' the caller gets no partial text.
                            If Not File.Exists(file_path) Then
                                Alert.Warning(Nothing, "Не удалось найти шаблон документа: " & file_path & Environment.NewLine & _
                                                       "Проверьте правильность настроек пути каталога шаблонов документов.")
                                Throw New FileNotFoundGenerationException("Не удалось найти шаблон документа: " & file_path)
                            End If
                            ' UserXmlResolver resolves any includes or imports that the stylesheet
                            ' makes while it loads.
                            xlt.Load(file_path, Nothing, New OBVEVO.Reports.BO.UserXmlResolver())

                            ' The parameter XML is built fresh for each transform, with the linked
                            ' document's own id. That id selects which parameters are collected.
                            xlt.Transform(CreateActionReportXml(manproc_id, action_id, ds.Document(0).document_id), Nothing, mem_stream)

                            ' GetBuffer returns the whole internal array, which can be longer than
                            ' the bytes the transform wrote. The unused tail is zero bytes.
                            Dim buf() As Byte = mem_stream.GetBuffer()
                            Dim chars As String = Encoding.UTF8.GetString(buf)
                            If Not String.IsNullOrEmpty(chars) Then
                                If chars.Length > 1 Then
                                    ' Drops the first decoded character, such as a byte order mark
                                    ' at the start of the output. A one-character result is kept
                                    ' as it is.
                                    chars = chars.Substring(1)
                                End If
                                ' Removes the U+0000 characters that the zero-filled tail of the
                                ' buffer decodes to.
                                chars = chars.Replace(ChrW(&H0), String.Empty)
                            End If
                            Return chars
                        End If
                    End If
                End If
            End If
        Next

        Return res
    End Function

    ''' <summary>
    ''' Формирует отчет по документу в XML.
    ''' </summary>
    ''' <param name="manproc_id">Идентификатор банкротного дела.</param>
    ''' <param name="action_id">Идентификатор действия.</param>
    ''' <param name="document_id">Идентификатор документа.</param>
    ''' <returns>XmlDocument.</returns>
    Public Shared Function CreateActionReportXml(ByVal manproc_id As Guid, ByVal action_id As Guid, ByVal document_id As Guid) As Xml.XmlDocument
        ' Builds a flat document: an XML declaration, then a single parameters root. Each child
        ' element is named source.name and holds one text value, for the template to read.
        Dim xml_dom As New Xml.XmlDocument
        ''''''''''''''''''''''''''''''''''
        ' Добавляем заголовок документа
        ''''''''''''''''''''''''''''''''''
        xml_dom.AppendChild(xml_dom.CreateXmlDeclaration("1.0", "UTF-8", vbNullString))

        ''''''''''''''''''''''''''''''''''
        ' Добавляем корневой элемент
        ''''''''''''''''''''''''''''''''''
        Dim par_node As Xml.XmlNode
        par_node = xml_dom.CreateElement("parameters")
        xml_dom.AppendChild(par_node)
        ''''''''''''''''''''''''''''''''''
        ' Добавляем вставляемые поля
        ''''''''''''''''''''''''''''''''''

        Dim params_ds As Data.ParamsDS = Data.BO.ParamBO.GetById(document_id)

        ' The first row for the case supplies the manager, debtor, procedure, dates and assembly
        ' ids used below.
        Dim man_proc_obj As Data.ManagerProcedureDS.ManagerProcedureRow = Data.BO.ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure(0)

        ' One dataset is passed to every GetByParam call below, so the values for all parameters
        ' end up together in it.
        Dim d_param_values As Data.DocumentParamValuesDS = New Data.DocumentParamValuesDS
        For Each params_row As Data.ParamsDS.ParamsRow In params_ds.Params
            ' Parameters without both a param_id and a parent_id are ignored.
            If Not params_row.Isparam_idNull() AndAlso Not params_row.Isparent_idNull() Then
                Dim parent_action_id As Guid = action_id
                ' A parameter bound to a specific earlier action reads its value from that action.
                ' A null or empty parent_action_id falls back to the current action.
                If Not params_row.Isparent_action_idNull() AndAlso params_row.parent_action_id <> Guid.Empty Then
                    parent_action_id = params_row.parent_action_id
                End If
                Data.BO.DocumentParamValuesBO.GetByParam(man_proc_obj.manproc_id, parent_action_id, params_row.parent_id, params_row.param_id, d_param_values)

            End If
        Next

        Dim man_ds As Data.ManagerDS

        If d_param_values.DocumentParamValues.Count > 0 Then

            ' Sorting newest first means that, when the same source.name appears more than once,
            ' the most recent value comes first among the duplicate elements.
            d_param_values.DocumentParamValues.DefaultView.Sort = "generation_date DESC"
            For Each d_param_values_view As DataRowView In d_param_values.DocumentParamValues.DefaultView
                Dim d_param_values_row As Data.DocumentParamValuesDS.DocumentParamValuesRow = _
                    CType(d_param_values_view.Row, Data.DocumentParamValuesDS.DocumentParamValuesRow)
                par_node.AppendChild(
                    XmlUtils.GetElementWithTextNode(xml_dom,
                                                    d_param_values_row._datasource & "." & d_param_values_row._dataname,
                                                    d_param_values_row.param_value))
            Next
        End If

        'Далее идут конструируемые поля

        If Not man_proc_obj.Ispublication_dateNull() Then
            ' The publication date and the registry close date are written only when a publication
            ' date exists. The close date is also left out when it comes back as Date.MinValue.
            par_node.AppendChild(
                XmlUtils.GetElementWithTextNode(xml_dom,
                             "managerprocedure.publication_date",
                             Util.GetDate(man_proc_obj.publication_date, Util.DateFormat.FullMonthDD)))
            Dim d_closed As Date = Data.BO.ManagerProcedureBO.GetRegistryDateClosed(man_proc_obj)
            If Not Date.Equals(d_closed, Date.MinValue) Then
                par_node.AppendChild(
                    XmlUtils.GetElementWithTextNode(xml_dom,
                             "managerprocedure.registry_close_date",
                             Util.GetDate(d_closed, Util.DateFormat.FullMonthDD)))
            End If
        End If

        man_ds = Data.BO.ManagerBO.GetById(man_proc_obj.manager_id)

        ' The membership element is written only when the manager row exists and its field is not
        ' null.
        If man_ds.Manager.Count > 0 AndAlso Not man_ds.Manager(0).IsmemberofNull() Then
            par_node.AppendChild(
                XmlUtils.GetElementWithTextNode(xml_dom,
                                    "manager.memberof",
                                    man_ds.Manager(0).memberof))
        End If


        par_node.AppendChild(
            XmlUtils.GetElementWithTextNode(xml_dom,
                        "preconstructed.managername",
                        Data.BO.ManagerBO.GetManagerName(man_proc_obj.manager_id, True, Nothing, False, Nothing)))

        par_node.AppendChild(
            XmlUtils.GetElementWithTextNode(xml_dom,
                        "preconstructed.manageraddress",
                        Data.BO.ManagerBO.GetManagerAddress(man_proc_obj.manager_id, Nothing)))

        ' The debtor name is passed through SecurityElement.Escape, which turns characters such as
        ' the ampersand, angle brackets and quotes into XML entities.
        par_node.AppendChild(
            XmlUtils.GetElementWithTextNode(xml_dom,
                        "deptor.name",
                        Security.SecurityElement.Escape(Data.BO.DeptorBO.GetDeptorName(man_proc_obj.deptor_id,
                                                                             Nothing, Nothing))))

        Dim o_deptor_ds As Data.DeptorDS = Data.BO.DeptorBO.GetById(man_proc_obj.deptor_id)

        If o_deptor_ds.Deptor.Count > 0 AndAlso Not o_deptor_ds.Deptor(0).IsemployerNull() Then
            par_node.AppendChild(
                XmlUtils.GetElementWithTextNode(xml_dom,
                        "deptor.employer",
                        o_deptor_ds.Deptor(0).employer.ToString()))
        End If


        ' The full previous-names wording is added only when the debtor has a non-empty
        ' previous_fio_list.
        If o_deptor_ds.Deptor.Count > 0 AndAlso Not String.IsNullOrEmpty(o_deptor_ds.Deptor(0).previous_fio_list) Then
            Dim prev As String = Data.BO.Deptor.PreviousFIOFormulation.GetFullFormulation(o_deptor_ds.Deptor(0), False)
            par_node.AppendChild(
                XmlUtils.GetElementWithTextNode(xml_dom,
                        "preconstructed.physical.previous_fio_list.full",
                        prev))
        End If
        'Вычисляем размер задолженности перед гражданко-кредиторами и ээ...
        Dim deptordebts_ds As Data.DeptorsDebtDS
        ' Debts are collected as of today's date. Rows with a null ExactSumm add nothing to the
        ' total.
        deptordebts_ds = Data.BO.DeptorDebtsBO.GetDebtsCollection(manproc_id, TimeProvider.Now.Date)
        Dim debt_summ As Double = 0.0
        For Each deb_row As Data.DeptorsDebtDS.DeptorsDebtRow In deptordebts_ds.DeptorsDebt
            If Not deb_row.IsExactSummNull Then
                debt_summ += deb_row.ExactSumm
            End If
        Next
        ' The "0.00" format uses the current culture, so the decimal separator follows the
        ' thread's culture settings.
        par_node.AppendChild(
            XmlUtils.GetElementWithTextNode(xml_dom,
                "deptordebts.exactsum",
                debt_summ.ToString("0.00")))

        'Добавляем проценты удовлетворения требований по очереди

        Dim percent As Double = 100.0
        ' Each queue's balance below is its total claims as of this date minus the total paid to
        ' it, for queues 1, 2 and 3.
        Dim current_date As Date = DateTime.Now.Date

        Dim DTC As New Data.RegistryTotalsCalculator(New Data.RegistryTotalsArgs(manproc_id, Nothing))
        Dim sum_01 As Double = CDbl(DTC.TotalSumClaimQueue(1, current_date, False, 0, 0)) - DTC.TotalSumPaidQueue(1, current_date, 0, 0, True)
        Dim sum_02 As Double = CDbl(DTC.TotalSumClaimQueue(2, current_date, False, 0, 0)) - DTC.TotalSumPaidQueue(2, current_date, 0, 0, True)
        Dim sum_03 As Double = CDbl(DTC.TotalSumClaimQueue(3, current_date, False, 0, 0)) - DTC.TotalSumPaidQueue(3, current_date, 0, 0, True)

        ' The debt total is spent on the queues in order. A queue the remainder fully covers gets
        ' 100 and reduces the remainder; otherwise it gets the covered share and the remainder
        ' becomes 0. Example: debt 150, balances 100, 200 and 80 give 100.00, 25.00 and 0.00.
        If debt_summ < sum_01 Then
            ' Rounded to two decimals. Here sum_01 is greater than debt_summ, so it is positive
            ' whenever debt_summ is not negative.
            percent = Math.Round(debt_summ / sum_01 * 100, 2)
            debt_summ = 0
        ElseIf debt_summ > 0 Then
            debt_summ -= sum_01
        End If
        par_node.AppendChild(
            XmlUtils.GetElementWithTextNode(xml_dom,
                "preconstructed.first_queue_percent",
                percent.ToString("0.00")))

        ' Resets to 100 so that a queue whose balance is already covered reports full
        ' satisfaction.
        percent = 100.0
        If debt_summ < sum_02 Then
            percent = Math.Round(debt_summ / sum_02 * 100, 2)
            debt_summ = 0
        ElseIf debt_summ > 0 Then
            debt_summ -= sum_02
        End If
        par_node.AppendChild(
            XmlUtils.GetElementWithTextNode(xml_dom,
                "preconstructed.second_queue_percent",
                percent.ToString("0.00")))

        ' The same step is applied to the third queue using whatever remains after the first two.
        percent = 100.0
        If debt_summ < sum_03 Then
            percent = Math.Round(debt_summ / sum_03 * 100, 2)
            debt_summ = 0
        ElseIf debt_summ > 0 Then
            debt_summ -= sum_03
        End If
        par_node.AppendChild(
            XmlUtils.GetElementWithTextNode(xml_dom,
                "preconstructed.third_queue_percent",
                percent.ToString("0.00")))


        ' The court title is found from the manager, procedure and debtor ids of the case.
        par_node.AppendChild(
            XmlUtils.GetElementWithTextNode(xml_dom,
                        "preconstructed.judgename",
                        Data.BO.ManagerProcedureBO.GetCourtTitle(man_proc_obj.manager_id,
                                                                 man_proc_obj.procedure_id,
                                                                 man_proc_obj.deptor_id,
                                                                 Nothing)))

        ''''''''''''''''''''''''''
        'Вытаскиваем повестку собрания
        ''''''''''''''''''''''''''
        Dim agenda_text_sb As New System.Text.StringBuilder
        ' The agenda is built only when the case has an assembly date later than Util.MinDate.
        ' Otherwise agenda_items is written as empty text.
        If (Not man_proc_obj.Isassembly_dateNull) AndAlso (man_proc_obj.assembly_date > Util.MinDate) Then
            Dim doc_group_value As Data.DocumentGroupValuesDS.DocumentGroupValuesRow
            Dim assembly_type As Data.BO.AssemblyType
            doc_group_value = Data.BO.DocumentGroupValuesBO.GetRowByDocumentId(document_id)
            ' The document's group decides the meeting type. The checks run in sequence, so a
            ' group found in several lists ends as the last match. Without a group row,
            ' assembly_type keeps its enum default.
            If (Not doc_group_value Is Nothing) Then
                If Data.BO.DocumentGroupBO.DocumentsOnCommCreditors.Contains(doc_group_value.documentgroup_id) Then
                    assembly_type = Data.BO.AssemblyType.Committee
                End If
                If Data.BO.DocumentGroupBO.DocumentOnAssembly.Contains(doc_group_value.documentgroup_id) Then assembly_type = Data.BO.AssemblyType.Creditors
                If Data.BO.DocumentGroupBO.DocumentsOnBuildings.Contains(doc_group_value.documentgroup_id) Then assembly_type = Data.BO.AssemblyType.BuilderCreditors
            End If
            ' The assemblies of the chosen type are loaded for the case. The case's committee
            ' assembly id or general assembly id then selects one of them.
            Dim assemblyds As Data.AssemblyDS = Data.BO.AssemblyBO.GetByManProcIDByType(man_proc_obj.manproc_id, assembly_type)

            If assemblyds.Assembly.Count > 0 Then
                ' This stays Guid.Empty when the case has no assembly id of the needed kind, or
                ' when that id is not among the loaded assemblies. The agenda is still requested
                ' with it.
                Dim assembly_id As Guid = Guid.Empty
                If assembly_type.Equals(Data.BO.AssemblyType.Committee) Then
                    If Not man_proc_obj.Iscomm_assembly_idNull Then
                        Dim assembly_row As Data.AssemblyDS.AssemblyRow = _
                            assemblyds.Assembly.FirstOrDefault(Function(x) x.assembly_id = man_proc_obj.comm_assembly_id)
                        If (Not assembly_row Is Nothing) Then
                            assembly_id = assembly_row.assembly_id
                        End If
                    End If
                Else
                    If Not man_proc_obj.Isassembly_idNull Then
                        Dim assembly_row As Data.AssemblyDS.AssemblyRow = _
                            assemblyds.Assembly.FirstOrDefault(Function(x) x.assembly_id = man_proc_obj.assembly_id)
                        If (Not assembly_row Is Nothing) Then
                            assembly_id = assembly_row.assembly_id
                        End If
                    End If
                End If

                ' A null agenda array leaves the text empty.
                Dim agendaArr() As Data.BO.AssemblyBO.AgendaItem = New Global.OBVEVO.Model.Assembly.AssemblyDocService().GetAgendaArray(assembly_id, False)

                If Not agendaArr Is Nothing Then
                    ' Items are numbered from 1. Each item adds a line break, its number and
                    ' title, and then a line with its decision.
                    Dim i_ As Int64 = 1
                    For Each agendaItem As Data.BO.AssemblyBO.AgendaItem In agendaArr
                        agenda_text_sb.Append(vbNewLine + i_.ToString() + ". " + agendaItem.Title + vbNewLine)
                        agenda_text_sb.Append("Решение: " + agendaItem.Result + vbNewLine)
                        i_ += 1
                    Next
                End If

            End If
        End If


        ' This element is always added last, even when it is empty.
        par_node.AppendChild(
            XmlUtils.GetElementWithTextNode(xml_dom,
                        "preconstructed.agenda_items",
                        agenda_text_sb.ToString))
        Return xml_dom

    End Function

#End Region


End Class
