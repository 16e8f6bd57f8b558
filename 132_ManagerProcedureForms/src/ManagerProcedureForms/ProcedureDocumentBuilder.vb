' Builds and opens a generated document for a prosecution that is tied to exactly one control
' person within a manager procedure. GenerateControlPersonDocument first calls PrepareGenerator.
' That method loads the procedure, finds the non-custom action for a fixed document id and
' procedure type, and returns a DocumentGenerator whose parameters are already filled.
' GenerateControlPersonDocument then overwrites three of those parameter rows: the person's full
' name, the postal address, and an XML fragment built by BuildContactXml, which uses
' _listControlPersonsXml for the control change log. Finally it commits the parameter edits,
' generates the document under a file name taken from the person's name, and opens it when
' generation returns an id.
Imports System.Text
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Domain
Imports OBVEVO.Domain.ControlPerson
Imports OBVEVO.Domain.DebtorFamily
Imports OBVEVO.Domain.Declension
Imports GARTARO.Subsidiary.Data.BO

Namespace ManagerProcedureForms
''' <summary>
''' Keeps no state between calls: each call reloads the procedure by manProcId, so PrepareGenerator
''' and BuildContactXml each query it separately.
''' </summary>
Public Class ProcedureDocumentBuilder

    ''' <summary>
    ''' Every later step reads ControlPersons(0), so this needs exactly one control person.
    ''' isShowResults is passed to generation as the preview flag.
    ''' </summary>
    Public Sub GenerateControlPersonDocument(manProcId As Guid, prosecution As GARTARO.Subsidiary.Data.ProsecutionFull, isShowResults As Boolean, owner As IWin32Window)
        ' Zero or several control persons both fail here, before any database access happens.
        If Not prosecution.ControlPersons.Count = 1 Then
            Throw New ArgumentException("Привлечение должно быть связано с одним КДЛ, для формирования документа.")
        End If

        Dim reportGenerator As DocumentGenerator = PrepareGenerator(manProcId)
        Dim prev As InternalDS.PropsRow

        ' Each parameter row is looked up by param_id. When the prepared generator has no such
        ' row, that value is left unset and generation still goes ahead.
        Dim FullNameParamId As Guid = New Guid("000002df-0000-0000-0000-000000000000")
        prev = (From row As InternalDS.PropsRow In reportGenerator.Params _
                            Where row.param_id = FullNameParamId).FirstOrDefault()
        If prev IsNot Nothing Then
            prev.value = prosecution.ControlPersons(0).Contact.FullName
        End If

        Dim AddressParamId As Guid = New Guid("000002e0-0000-0000-0000-000000000000")
        prev = (From row As InternalDS.PropsRow In reportGenerator.Params _
           Where row.param_id = AddressParamId).FirstOrDefault()
        If prev IsNot Nothing Then
            Dim address As String = prosecution.ControlPersons(0).Contact.AddressPostal.FullAddress
            ' An empty or missing postal address is written as a dash rather than left blank.
            If String.IsNullOrEmpty(address) Then address = "-"
            prev.value = address
        End If
        Dim ContactXmlParamId As Guid = New Guid("000002e2-0000-0000-0000-000000000000")
        prev = (From row As InternalDS.PropsRow In reportGenerator.Params _
            Where row.param_id = ContactXmlParamId).FirstOrDefault()
        If prev IsNot Nothing Then
            ' The value stored here is a multi-element XML fragment, not a single text field.
            prev.value = BuildContactXml(prosecution, manProcId)
        End If
        ' AcceptChanges commits the edited rows of the Params table, so their row state is
        ' Unchanged before the table is passed to generation.
        reportGenerator.Params.AcceptChanges()

        ' настраиваем наименование файла с ответом
        Dim administrationDocName As String = prosecution.ControlPersons(0).Contact.FullName.Replace(" ", "_")

        ' генерация документа
        Dim isPreview As Boolean = isShowResults
        ' Spaces in the full name become underscores to form the document name, e.g. "A B C" gives
        ' "A_B_C". The document is dated with the current time.
        Dim r As Guid = GenerationBO.GenerateDocument(reportGenerator.ActionID, _
                reportGenerator.DocumentID, reportGenerator, DateTime.Now(), reportGenerator.Params, isPreview, reportGenerator.AuthorID, administrationDocName, False, "").Value
        ' A Guid.Empty result means no document was produced, so nothing is opened.
        If r <> Guid.Empty Then
            GenerationBO.OpenDocument(r, False, False, False, "", reportGenerator.AuthorID)
        End If
    End Sub

    ''' <summary>
    ''' Loads the procedure row and resolves its procedure type. It then takes the first non-custom
    ''' action document for the fixed id probateDocId and returns a generator whose parameters
    ''' PrepareParameters has already filled.
    ''' </summary>
    Private Function PrepareGenerator(manProcId As Guid) As DocumentGenerator
        Dim p As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId)
        Dim debtorId As Guid = Guid.Empty
        Dim procId As Guid = Guid.Empty
        Dim managerId As Guid = Guid.Empty
        Dim actionId As Guid = Guid.Empty


        ' An unknown manProcId raises ApplicationException instead of returning a generator with
        ' empty ids.
        If p.ManagerProcedure.Count = 0 Then
            Throw New ApplicationException("Процедура банкротства с заданным идентификатором не найдена")
        End If
        Dim row As ManagerProcedureDS.ManagerProcedureRow = p.ManagerProcedure(0)
        debtorId = row.deptor_id
        procId = row.procedure_id
        managerId = row.manager_id
        ' The procedure type is converted to a Guid so it can be compared with the procedure_id of
        ' action document rows.
        Dim MtType As ManagerProcedureType = DBCommon.GetProcedureType(row.procedure_id, Nothing)
        Dim ProcedureTypeId As Guid = DBCommon.GetGuid(MtType)

        Dim probateDocId As Guid = New Guid("{00002961-0000-0000-0000-000000000000}")
        ' The query result is filtered again in memory: only rows with the same procedure type and
        ' custom = False are kept.
        Dim filterActionDocs = ActionDocumentBO.GetByDocumentAndProcedure(ProcedureTypeId, probateDocId).ActionDocument.Where(Function(d) d.procedure_id = ProcedureTypeId AndAlso Not d.custom)
        ' When several rows match, the first row's action_id is used; when none match,
        ' ApplicationException is raised.
        If filterActionDocs.Count >= 1 Then
            actionId = filterActionDocs.First.action_id

            Dim oldDocId As Guid = Guid.Empty

            ' oldDocId stays Guid.Empty when WorkspaceState has no current user.
            If WorkspaceState.CurrentUser IsNot Nothing Then
                oldDocId = WorkspaceState.CurrentUser.Id
            End If

            ' вызов генератора
            Dim report As New DocumentGenerator(probateDocId, manProcId, managerId, procId, debtorId, actionId, oldDocId, False, False)
            ' PrepareParameters must run before the caller searches Params, because the caller
            ' only updates rows that already exist.
            report.PrepareParameters(probateDocId) ' заполняем параметры значениями 
            Return report
        Else
            Throw New ApplicationException("Мероприятия по указанному документу не найдены")
        End If
    End Function

    ''' <summary>
    ''' Returns an XML fragment with no single root element: top-level fields about the control
    ''' person, then a controls_array, then one item element per violation. The debtor and judge
    ''' names stay empty strings when the procedure is not found. The debtor name also stays empty
    ''' when the debtor has no row.
    ''' </summary>
    Private Function BuildContactXml(prosecution As GARTARO.Subsidiary.Data.ProsecutionFull, manProcId As Guid) As String
        Dim content As New System.Text.StringBuilder()

        'Поиск названия должника и ФИО Судьи
        Dim debtorName As String = ""
        Dim judgeName As String = ""
        Dim p As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId)
        Dim debtor As OBVEVO.Data.DeptorDS = Nothing
        Dim manPr = p.ManagerProcedure.Any
        If manPr Then
            debtor = DeptorBO.GetById(p.ManagerProcedure(0).deptor_id)
            If debtor.Deptor.Any Then
                debtorName = debtor.Deptor(0).name
            End If
            judgeName = p.ManagerProcedure(0).judge_name

        End If
        Dim contactname As String = prosecution.ControlPersons(0).Contact.FullName 'ФИО КДЛ
        Dim controlprs As GARTARO.Subsidiary.Data.ControlPerson = prosecution.ControlPersons(0) 'Все контрольные лица
        ' The full name is declined into the genitive, accusative and ablative cases and
        ' XML-escaped once. The same escaped strings are reused at top level and inside every
        ' item.
        Dim contactname_rp As String = System.Security.SecurityElement.Escape(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactname, Padezh.Genitive)) 'ФИО КДЛ в Родительном падеже
        Dim contactname_vp As String = System.Security.SecurityElement.Escape(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactname, Padezh.Accusative)) 'ФИО КДЛ в Винительном падеже(кого?)
        Dim contactname_tp As String = System.Security.SecurityElement.Escape(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactname, Padezh.Ablative)) 'ФИО КДЛ в Творительном падеже(кем?)

        content.Append("<contactname_rp>").Append(contactname_rp).AppendLine("</contactname_rp>") 'ФИО КДЛ в Родительном падеже
        content.Append("<contactname_vp>").Append(contactname_vp).AppendLine("</contactname_vp>") 'ФИО КДЛ в Винительном падеже
        content.Append("<contactname_tp>").Append(contactname_tp).AppendLine("</contactname_tp>") 'ФИО КДЛ в Творительном падеже
        content.Append("<contactinn>").Append(controlprs.Contact.Inn).AppendLine("</contactinn>") 'ИНН
        ' is_female is the negation of what GetGenderByMiddleName returns for the middle name.
        Dim is_female As Boolean = Not StringUtils.GetGenderByMiddleName(controlprs.Contact.Middlename)
        content.Append("<is_female>").Append(is_female).AppendLine("</is_female>") 'Пол       

        Dim isNotKDL As Boolean = False
        content.Append("<isNotKDL>").Append(isNotKDL).AppendLine("</isNotKDL>") 'Если нет ошибок типов K, R или T

        content.Append("<controltype>").Append(controlprs.ControlType).Append("</controltype>") 'Тип контроля: К,Р,Т

        ' Dates are written as day.month.year, e.g. 05.03.2020. A missing finish date becomes an
        ' underscored blank to be filled in by hand.
        content.AppendFormat("<start_control_date>{0:dd.MM.yyyy}</start_control_date>", controlprs.StartControlDate).AppendLine() 'Дата начала контроля
        If controlprs.FinishControlDate.HasValue Then
            content.AppendFormat("<finish_control_date>{0:dd.MM.yyyy}</finish_control_date>", controlprs.FinishControlDate.Value).AppendLine() 'Дата окончания контроля
        Else
            content.AppendLine("<finish_control_date>__.__.____ г.</finish_control_date>") 'Дата окончания контроля
        End If
        ' ControlPersonBO, bound to the current connection and this procedure, expands the change
        ' log into per-period entries.
        Dim instanceCP As New GARTARO.Subsidiary.Data.BO.ControlPersonBO(DB.g_Connection, manProcId)
        Dim arrControlPersons As List(Of ControlPersonChangeLogInfo) = instanceCP.GetControlPersonControlsInfo(controlprs.ControlChangeLog)
        content.AppendLine(_listControlPersonsXml(arrControlPersons))

        Dim isShowText As Boolean = False
        Dim contains As Boolean = False

        ' isShowText is True only for the first violation whose TypeId is not 1, because contains
        ' turns True after that item and blocks later ones. For TypeIds 1, 2, 3, 1 the flags are
        ' False, True, False, False.
        For Each item In prosecution.Violations
            If item.TypeId = 1 Then
                isShowText = False
            ElseIf item.TypeId <> 1 AndAlso contains <> False Then
                isShowText = False
            ElseIf item.TypeId <> 1 AndAlso contains = False Then
                isShowText = True
            End If

            If item.TypeId <> 1 Then
                contains = True
            End If

            content.AppendFormat("<item>") 'начало
            content.Append("<violation>").Append(item.TypeId).AppendLine("</violation>") 'Тип
            content.Append("<numberItem>").Append(item.NumberLine).AppendLine("</numberItem>") 'Значение пункта
            content.Append("<isShowText>").Append(isShowText).AppendLine("</isShowText>") 'Текст для сообщения
            ' Each item carries its own copy of the name forms, judge, debtor and gender values,
            ' alongside the violation type and number.
            content.Append("<contactname>").Append(System.Security.SecurityElement.Escape(contactname)).AppendLine("</contactname>") 'ФИО КДЛ
            content.Append("<judgename>").Append(System.Security.SecurityElement.Escape(judgeName)).AppendLine("</judgename>") 'Фамилия Судьи Арбитражного суда
            content.Append("<deptorname>").Append(System.Security.SecurityElement.Escape(debtorName)).AppendLine("</deptorname>") 'Наименование должника
            content.Append("<contactname_rp>").Append(contactname_rp).AppendLine("</contactname_rp>") 'ФИО КДЛ в Родительном падеже
            content.Append("<contactname_vp>").Append(contactname_vp).AppendLine("</contactname_vp>") 'ФИО КДЛ в Винительном падеже
            content.Append("<contactname_tp>").Append(contactname_tp).AppendLine("</contactname_tp>") 'ФИО КДЛ в Творительном падеже
            content.Append("<is_female>").Append(is_female).AppendLine("</is_female>") 'Пол
            content.AppendLine("</item>") 'конец
        Next
        Return content.ToString
    End Function

    ''' <summary>
    ''' Wraps one item per change log entry inside controls_array. An empty list gives only the
    ''' opening and closing tags.
    ''' </summary>
    Private Function _listControlPersonsXml(controlPersonsInfo As List(Of ControlPersonChangeLogInfo)) As String
        Dim sb As New System.Text.StringBuilder()
        sb.Append("<controls_array>")

        For Each controlPersonChangeLogInfo As ControlPersonChangeLogInfo In controlPersonsInfo
            sb.Append("<item>")

            sb.AppendFormat("<start_control_date>{0}</start_control_date>", controlPersonChangeLogInfo.StartControlDate.ToString("dd.MM.yyyy"))

            ' An open-ended period produces an empty finish_control_date element, unlike the
            ' underscored blank that BuildContactXml writes at top level.
            If Not controlPersonChangeLogInfo.FinishControlDate Is Nothing Then
                sb.AppendFormat("<finish_control_date>{0}</finish_control_date>", CDate(controlPersonChangeLogInfo.FinishControlDate).ToString("dd.MM.yyyy"))
            Else
                sb.Append("<finish_control_date></finish_control_date>")
            End If
            Dim controlTypeNameTP As String = String.Empty
            ' The control type name is lowercased, and a null or empty name becomes an empty
            ' element.
            If Not String.IsNullOrEmpty(controlPersonChangeLogInfo.ControlTypeNameTP) Then
                controlTypeNameTP = controlPersonChangeLogInfo.ControlTypeNameTP.ToLower()
            End If
            sb.AppendFormat("<controltype>{0}</controltype>", controlTypeNameTP)

            sb.Append("</item>")
        Next

        sb.Append("</controls_array>")

        Return sb.ToString
    End Function
End Class
End Namespace
