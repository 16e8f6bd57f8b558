' Builds one control-person document for a prosecution and opens it. GenerateControlDocument
' requires exactly one control person. It gets a prepared DocumentGenerator from
' CreateDocumentGenerator and fills up to three of its parameters, found by fixed ids: the
' person's name, the postal address, and an XML-like fragment from GetCommentViolationTable. It
' then commits those edits and generates the document. The same Guid that GenerateControlDocument
' receives as actId is passed to both helpers as man_proc_id and is used to look up the manager
' procedure. GetCommentViolationTable nests the control-period list from GetControlTypesString and
' adds one item per violation.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports GARTARO.Subsidiary.Data.BO

Namespace CreditorClaims
Public Class ControlDocumentBuilder

#Region "Закрытые методы"
    ''' <summary>
    ''' Throws ArgumentException unless ControlPersons holds exactly one entry, and every later read
    ''' takes ControlPersons(0). The generated file is opened only when GenerateDocument returns a
    ''' non-empty id.
    ''' </summary>
    Public Sub GenerateControlDocument(ByVal actId As Guid, ByVal prosecution As GARTARO.Subsidiary.Data.ProsecutionFull, ByVal required_notice As Boolean, ByVal owner As IWin32Window)
        If prosecution.ControlPersons.Count <> 1 Then
            Throw New ArgumentException("Привлечение должно быть связано с одним КДЛ, для формирования документа.")
        End If

        Dim docGen As OBVEVO.Reports.DocumentGenerator = CreateDocumentGenerator(actId)

        Dim ContactNameParamId As Guid = New Guid("000002df-0000-0000-0000-000000000000")
        ' A parameter the template lacks is skipped silently, so the other parameters are still
        ' filled and generation goes ahead.
        Dim prp As OBVEVO.Data.InternalDS.PropsRow = System.Linq.Enumerable.FirstOrDefault(docGen.Params, Function(p) p.param_id = ContactNameParamId)
        If prp IsNot Nothing Then
            prp.value = prosecution.ControlPersons(0).Contact.FullName
        End If

        Dim AddressParamId As Guid = New Guid("000002e0-0000-0000-0000-000000000000")
        Dim prpe As OBVEVO.Data.InternalDS.PropsRow = System.Linq.Enumerable.FirstOrDefault(docGen.Params, Function(p) p.param_id = AddressParamId)
        If prpe IsNot Nothing Then
            Dim s As String = prosecution.ControlPersons(0).Contact.AddressPostal.FullAddress
            ' An empty or missing postal address is written as "-" instead of a blank value.
            If String.IsNullOrEmpty(s) Then
                s = "-"
            End If
            prpe.value = s
        End If

        Dim ControlXmlParamId As Guid = New Guid("000002e2-0000-0000-0000-000000000000")
        Dim prpn As OBVEVO.Data.InternalDS.PropsRow = System.Linq.Enumerable.FirstOrDefault(docGen.Params, Function(p) p.param_id = ControlXmlParamId)
        If prpn IsNot Nothing Then
            ' The value is the whole fragment built from the prosecution's control person and
            ' violations, not a single field.
            prpn.value = GetCommentViolationTable(prosecution, actId)
        End If

        ' Marks the edited parameter rows as unchanged before the table is handed to
        ' GenerateDocument together with the generator.
        docGen.Params.AcceptChanges()

        ' The document name is the person's full name with spaces turned into underscores, e.g. "A
        ' B C" becomes "A_B_C".
        Dim dogovName As String = prosecution.ControlPersons(0).Contact.FullName.Replace(" ", "_")

        ' The document date is the current local time, and the action, document and author ids all
        ' come from the generator built for this procedure.
        Dim res As Guid = OBVEVO.Reports.BO.GenerationBO.GenerateDocument(docGen.ActionID, docGen.DocumentID, docGen, DateTime.Now, docGen.Params, required_notice, docGen.AuthorID, dogovName, False, "").Value

        If res <> Guid.Empty Then
            OBVEVO.Reports.BO.GenerationBO.OpenDocument(res, False, False, False, "", docGen.AuthorID)
        End If

    End Sub

    ''' <summary>
    ''' Loads the manager procedure by id and throws ApplicationException when no row exists. From
    ''' the first row, deptor_id goes into proc_id, procedure_id into dif and manager_id into
    ''' manag_id, and these are passed to the generator in that order. The procedure type's Guid
    ''' then selects the action for the fixed docID. A second ApplicationException is thrown when no
    ''' such action exists.
    ''' </summary>
    Private Function CreateDocumentGenerator(ByVal man_proc_id As Guid) As OBVEVO.Reports.DocumentGenerator
        Dim dt As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(man_proc_id)
        Dim docGen As OBVEVO.Reports.DocumentGenerator

        Dim dif As Guid = Guid.Empty
        Dim proc_id As Guid = Guid.Empty
        Dim manag_id As Guid = Guid.Empty
        Dim act_id As Guid = Guid.Empty

        ' Fixed document id, used both for the action lookup and as the generator's document id.
        Dim docID As New Guid("{00002961-0000-0000-0000-000000000000}")

        If dt.ManagerProcedure.Count = 0 Then
            Throw New ApplicationException("Процедура банкротства с заданным идентификатором не найдена")
        Else
            With dt.ManagerProcedure(0)
                proc_id = .deptor_id
                dif = .procedure_id
                manag_id = .manager_id

                Dim cpt As OBVEVO.Data.DBCommon.ManagerProcedureType = OBVEVO.Data.DBCommon.GetProcedureType(.procedure_id, Nothing)

                Dim ProcedureId As Guid = OBVEVO.Data.DBCommon.GetGuid(cpt)
                ' Rows are filtered again on the procedure Guid, and any row marked custom is
                ' dropped, so only standard actions can be chosen.
                Dim actions As IEnumerable(Of OBVEVO.Data.ActionDocumentDS.ActionDocumentRow) = OBVEVO.Data.BO.ActionDocumentBO.GetByDocumentAndProcedure(ProcedureId, docID).ActionDocument.Where(Function(actionDoc) actionDoc.procedure_id = ProcedureId AndAlso actionDoc.custom = False)
                If actions.Count >= 1 Then
                    ' When several actions match, the first one in the returned order is taken.
                    act_id = actions.First.action_id
                    Dim userId As Guid = Guid.Empty
                    ' With no current user, Guid.Empty is passed as the user id.
                    If WorkspaceState.CurrentUser IsNot Nothing Then
                        userId = WorkspaceState.CurrentUser.Id
                    End If
                    docGen = New OBVEVO.Reports.DocumentGenerator(docID, man_proc_id, manag_id, dif, proc_id, act_id, userId, False, False)
                    ' Parameters are prepared before the generator is returned, so the caller can
                    ' search and edit docGen.Params right away.
                    docGen.PrepareParameters(docID)

                Else
                    Throw New ApplicationException("Мероприятия по указанному документу не найдены")
                End If

            End With
        End If

        Return docGen
    End Function


    ''' <summary>
    ''' Returns sibling tags with no single root element. Debtor and judge names stay empty when the
    ''' procedure row, or the debtor row, is missing. Name text goes through SecurityElement.Escape
    ''' so characters such as &amp; or &lt; survive inside the tags. Boolean values are written by
    ''' Append as "True" or "False".
    ''' </summary>
    Private Function GetCommentViolationTable(prosecution As GARTARO.Subsidiary.Data.ProsecutionFull, ByVal man_proc_id As Guid) As String
        Dim sb As New System.Text.StringBuilder
        Dim deptor As String = ""
        Dim judgeName As String = ""
        Dim dt As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(man_proc_id)
        Dim dmp As OBVEVO.Data.DeptorDS = Nothing
        If dt.ManagerProcedure.Any Then
            dmp = OBVEVO.Data.BO.DeptorBO.GetById(dt.ManagerProcedure(0).deptor_id)
            If dmp.Deptor.Any Then
                deptor = dmp.Deptor(0).name
            End If
            judgeName = dt.ManagerProcedure(0).judge_name
        End If

        Dim contactFullName As String = prosecution.ControlPersons(0).Contact.FullName
        Dim ContactInfos As GARTARO.Subsidiary.Data.ControlPerson = prosecution.ControlPersons(0)


        ' The full name is declined into the genitive, accusative and ablative cases, matching the
        ' _rp, _vp and _tp tags below.
        Dim contactName_Rp As String = System.Security.SecurityElement.Escape(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactFullName, OBVEVO.Domain.Declension.Padezh.Genitive))
        Dim contactName_Vp As String = System.Security.SecurityElement.Escape(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactFullName, OBVEVO.Domain.Declension.Padezh.Accusative))
        Dim contactName_Tp As String = System.Security.SecurityElement.Escape(GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactFullName, OBVEVO.Domain.Declension.Padezh.Ablative))


        sb.Append("<contactname_rp>").Append(contactName_Rp).AppendLine("</contactname_rp>")
        sb.Append("<contactname_vp>").Append(contactName_Vp).AppendLine("</contactname_vp>")
        sb.Append("<contactname_tp>").Append(contactName_Tp).AppendLine("</contactname_tp>")
        sb.Append("<contactinn>").Append(ContactInfos.Contact.Inn).AppendLine("</contactinn>")

        ' is_female is the negation of GetGenderByMiddleName for the contact's middle name.
        Dim is_female As Boolean = Not StringUtils.GetGenderByMiddleName(ContactInfos.Contact.Middlename)
        sb.Append("<is_female>").Append(is_female).AppendLine("</is_female>")

        Dim isShowText As Boolean = False


        ' is143 starts False and becomes True after the first violation whose TypeId is not 1.
        ' isNotKDL is never changed here, so it is always written as False.
        Dim is143 As Boolean = False
        Dim isNotKDL As Boolean = False

        sb.Append("<isNotKDL>").Append(isNotKDL).AppendLine("</isNotKDL>")
        sb.Append("<controltype>").Append(ContactInfos.ControlType).Append("</controltype>")
        sb.AppendFormat("<start_control_date>{0:dd.MM.yyyy}</start_control_date>", ContactInfos.StartControlDate).AppendLine()
        If ContactInfos.FinishControlDate.HasValue Then
            sb.AppendFormat("<finish_control_date>{0:dd.MM.yyyy}</finish_control_date>", ContactInfos.FinishControlDate.Value).AppendLine()
        Else
            ' An open-ended control period prints a blank date placeholder in place of a date.
            sb.AppendLine("<finish_control_date>__.__.____ г.</finish_control_date>")
        End If
        Dim ch As New ControlPersonBO(OBVEVO.Data.DB.g_Connection, man_proc_id)
        ' ControlPersonBO turns the person's change log into one entry per control period, and
        ' GetControlTypesString renders those entries as a controls_array block.
        Dim lst As List(Of OBVEVO.Domain.ControlPerson.ControlPersonChangeLogInfo) = ch.GetControlPersonControlsInfo(ContactInfos.ControlChangeLog)
        sb.AppendLine(GetControlTypesString(lst))


        ' isShowText is True only for the first violation whose TypeId is not 1. Type 1 entries,
        ' and every later non-1 entry, get False. For example, types 1, 2, 3, 1 give False, True,
        ' False, False.
        For Each vio In prosecution.Violations
            If vio.TypeId = 1 Then
                isShowText = False
            ElseIf vio.TypeId <> 1 AndAlso is143 Then
                isShowText = False
            ElseIf vio.TypeId <> 1 AndAlso Not is143 Then
                isShowText = True
            End If
            If vio.TypeId <> 1 Then
                is143 = True
            End If

            ' Each item repeats the header's names, judge, debtor and gender, so the template can
            ' use them inside each item.
            sb.AppendFormat("<item>")
            sb.Append("<violation>").Append(vio.TypeId).AppendLine("</violation>")
            sb.Append("<numberItem>").Append(vio.NumberLine).AppendLine("</numberItem>")
            sb.Append("<isShowText>").Append(isShowText).AppendLine("</isShowText>")
            sb.Append("<contactname>").Append(System.Security.SecurityElement.Escape(contactFullName)).AppendLine("</contactname>")
            sb.Append("<judgename>").Append(System.Security.SecurityElement.Escape(judgeName)).AppendLine("</judgename>")
            sb.Append("<deptorname>").Append(System.Security.SecurityElement.Escape(deptor)).AppendLine("</deptorname>")


            sb.Append("<contactname_rp>").Append(contactName_Rp).AppendLine("</contactname_rp>")
            sb.Append("<contactname_vp>").Append(contactName_Vp).AppendLine("</contactname_vp>")
            sb.Append("<contactname_tp>").Append(contactName_Tp).AppendLine("</contactname_tp>")
            sb.Append("<is_female>").Append(is_female).AppendLine("</is_female>")

            sb.AppendLine("</item>")
        Next

        Return sb.ToString
    End Function

#End Region 'Закрытые методы

    ''' <summary>
    ''' Wraps one item per change-log entry in controls_array; an empty list yields just the opening
    ''' and closing tags. Dates use dd.MM.yyyy. A missing finish date gives an empty tag, unlike the
    ''' placeholder used in the header. A missing control type name gives an empty tag, and a
    ''' present one is lower-cased.
    ''' </summary>
    Private Function GetControlTypesString(ByVal arbmanControls As List(Of OBVEVO.Domain.ControlPerson.ControlPersonChangeLogInfo)) As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("<controls_array>")

        For Each control In arbmanControls
            sb.Append("<item>")
            sb.AppendFormat("<start_control_date>{0}</start_control_date>", control.StartControlDate.ToString("dd.MM.yyyy"))

            If control.FinishControlDate.HasValue Then
                sb.AppendFormat("<finish_control_date>{0}</finish_control_date>", control.FinishControlDate.Value.ToString("dd.MM.yyyy"))
            Else
                sb.Append("<finish_control_date></finish_control_date>")
            End If

            Dim controlTypeName As String = String.Empty
            If Not String.IsNullOrEmpty(control.ControlTypeNameTP) Then
                controlTypeName = control.ControlTypeNameTP.ToLower
            End If
            sb.AppendFormat("<controltype>{0}</controltype>", controlTypeName)
            sb.Append("</item>")
        Next
        sb.Append("</controls_array>")
        Return sb.ToString
    End Function

End Class
End Namespace
