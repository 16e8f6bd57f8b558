' Builds the recipient block of a bankruptcy-procedure document as text. Sections come in a fixed
' order: the court with the applicant, then the debtor, agencies and user recipients, then
' creditors, then the case number and judge. The constructor loads the manager-procedure, manager,
' debtor and procedure rows once, and the private helpers read those rows while Generate walks the
' recipient list. Text is built with "<br/>" breaks and <b> tags; unless the source is "system",
' FormatRecipients turns the breaks into CRLF and Bold emits begin/end markers instead. Parsing or
' generation errors are logged and yield an empty string.
Imports System.Text
Imports Newtonsoft.Json
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports GARTARO.NameDeclension.Core

Namespace CreditorClaims
''' <summary>
''' Each instance is bound to one manager procedure, and the constructor settings fix the markup
''' style, the case of the address label and whether the applicant block appears.
''' </summary>
Public Class RecipientTextBuilder
    ''' <summary>
    ''' Helpers always emit this separator; in non-system mode FormatRecipients replaces it with
    ''' CRLF after generation.
    ''' </summary>
    Private Const LineBreak As String = "<br/>"

    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RecipientTextBuilder))

    Private Property _isExtendXSLT As Boolean
    Private Property _hideInfoAboutAU As Boolean
    Private Property _isPhysical As Boolean
    Private Property _procType As DBCommon.ManagerProcedureType
    Private Property _procedureRow As ProcedureDS.ProcedureRow
    Private Property _manProcRow As ManagerProcedureDS.ManagerProcedureRow
    Private Property _debtorRow As DeptorDS.DeptorRow
    Private Property _managerRow As ManagerDS.ManagerRow
    Private Property _isReportAU As Boolean
    Private Property _textAddress As String = "Адрес: "
    ''' <summary>
    ''' Instance-level flag that keeps the creditors header to one occurrence per Generate call.
    ''' </summary>
    Private Property isAddTextForCreditors As Boolean = False

    Public Sub New(ByVal manProcId As Guid, source As String, _
                   Optional ByVal hideInfoAboutAU As Boolean = False, _
                   Optional ByVal isReportAU As Boolean = False)
        ' Each lookup takes the first row. When a row is absent its field stays Nothing and the
        ' helpers that read it return empty text; without a procedure row, _isPhysical stays False
        ' and _procType keeps the enum's zero value.
        Dim manProcData As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(manProcId)
        If manProcData.ManagerProcedure.Count > 0 Then
            _manProcRow = manProcData.ManagerProcedure(0)
            Dim managerData As ManagerDS = BO.ManagerBO.GetById(_manProcRow.manager_id)
            If managerData.Manager.Count > 0 Then
                _managerRow = managerData.Manager(0)
            End If
            Dim debtorData As DeptorDS = BO.DeptorBO.GetById(_manProcRow.deptor_id)
            If debtorData.Deptor.Count > 0 Then
                _debtorRow = debtorData.Deptor(0)
            End If
            Dim procedureData As ProcedureDS = BO.ProcedureBO.GetById(_manProcRow.procedure_id, Nothing)
            If procedureData.Procedure.Count > 0 Then
                _procedureRow = procedureData.Procedure(0)

                _isPhysical = DBCommon.ProcedureForPhysical(_procedureRow.procedure_id)
                _procType = DBCommon.GetProcedureType(_procedureRow.procedure_id, Nothing)
            End If
        End If

        ' The comparison is exact and case-sensitive, so only "system" selects tag-based output.
        _isExtendXSLT = source = "system"
        _hideInfoAboutAU = hideInfoAboutAU
        _isReportAU = isReportAU
        ' The lowercased label also feeds every address line built later, including the manager
        ' and debtor addresses.
        If _isReportAU Then
            _textAddress = _textAddress.ToLower
        End If
    End Sub

    Public Function RecipientsFromJson(json As String) As String
        Try
            ' Expects a JSON array of RecipientsModel objects; malformed input is logged and
            ' produces an empty result rather than an exception.
            Dim recipients As RecipientsSerialization.RecipientsModel() = JsonConvert.DeserializeObject(Of RecipientsSerialization.RecipientsModel())(json)
            Return FormatRecipients(recipients)
        Catch ex As Exception
            log.Error("Произошла ошибка при формировании получателей отчета из json", ex)
            Return String.Empty
        End Try
    End Function

    Public Function FormatRecipients(recipients As IEnumerable) As String
        Try
            ' Any collection of RecipientsModel is accepted. Nothing, or other element types,
            ' throws here or in Generate, and the caller gets an empty string.
            Dim text As String = Generate(recipients.Cast(Of RecipientsSerialization.RecipientsModel)().ToArray())
            ' Example: with source "web", Bold("X") & LineBreak ends up as "beginbold X endbold"
            ' followed by CRLF.
            If Not _isExtendXSLT Then
                text = text.Replace(LineBreak, vbCrLf)
            End If

            Return text
        Catch ex As Exception
            log.Error("Произошла ошибка при формировании получателей отчета", ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' One-shot helper: it constructs a builder and formats immediately, so the database lookups
    ''' run again on every call.
    ''' </summary>
    Public Shared Function BuildRecipientText(manProcId As Guid, source As String, recipients As IEnumerable(Of RecipientsSerialization.RecipientsModel), _
                                              Optional ByVal hideInfoAboutAU As Boolean = False, _
                                              Optional ByVal isReportAU As Boolean = False) As String
        Return New RecipientTextBuilder(manProcId, source, hideInfoAboutAU, isReportAU).FormatRecipients(recipients)
    End Function

    ''' <summary>
    ''' In non-system mode the markers replace tags, which matches the CRLF text that
    ''' FormatRecipients produces.
    ''' </summary>
    Private Function Bold(text As String) As String
        If _isExtendXSLT Then
            text = String.Format("<b>{0}</b>", text)
        Else
            text = String.Format("beginbold {0} endbold", text)
        End If

        Return text
    End Function

    Private Function Generate(recipients As RecipientsSerialization.RecipientsModel()) As String
        Dim sb As New StringBuilder
        Dim recipient As New RecipientsSerialization.RecipientsModel

        ' Only the first entry titled "Суд" counts, and any further court entries are ignored; the
        ' applicant block and the closing case and judge lines depend on it.
        Dim court = recipients.FirstOrDefault(Function(r) r.Title = "Суд")
        Dim creditorsHeaderAdded As Boolean
        If court IsNot Nothing Then
            Dim courtName As String = String.Empty
            If Not _isReportAU Then
                courtName &= "В "
            End If
            courtName &= court.SenderName
            sb.Append(Bold(courtName) & LineBreak)
            ' An empty court address prints as a line of underscores.
            Dim courtAddress As String = "_________________"
            If Not String.IsNullOrEmpty(court.Address) Then
                courtAddress = court.Address
            End If

            sb.AppendFormat("{0}{1}{2}", _textAddress, courtAddress, LineBreak)

            If Not _hideInfoAboutAU Then
                sb.Append(LineBreak & ApplicantText())
            End If
        End If

        ' Only the presence of a debtor entry matters; DebtorText reads the debtor row loaded in
        ' the constructor, not this entry's fields.
        Dim debtor = recipients.FirstOrDefault(Function(r) r.Title = "Должник")
        If debtor IsNot Nothing Then
            ' A break is added only after earlier text, so the first section never starts with an
            ' empty line.
            If sb.Length > 0 Then
                sb.Append(LineBreak)
            End If

            sb.Append(DebtorText())
        End If

        ' Agencies and user recipients print in list order, each with its name and address; their
        ' address is printed as given, without the underscore line used for the court and
        ' creditors.
        For Each recipient In recipients.
            Where(Function(r) r.Title = "СРО" OrElse r.Title = "Росреестр" OrElse r.Title = "ФНС" OrElse r.Title = "user")
            If sb.Length > 0 Then
                sb.Append(LineBreak)
            End If

            sb.Append(Bold(recipient.SenderName) & LineBreak)
            sb.AppendFormat("{0}{1}{2}", _textAddress, recipient.Address, LineBreak)
        Next

        creditorsHeaderAdded = False
        isAddTextForCreditors = False

        For Each recipient In recipients.
            Where(Function(r) r.Title = "includeCreditors" OrElse r.Title = "excludeCreditors")
            ' Reset for every creditor, so only the creditor right after the header skips the
            ' separating break, because the header already ends in one.
            creditorsHeaderAdded = False

            If (recipient.Title = "includeCreditors" OrElse recipient.Title = "excludeCreditors") Then
                ' isAddTextForCreditors is reset at the start of each Generate call. In AU reports
                ' the header is never printed.
                If Not isAddTextForCreditors AndAlso Not _isReportAU Then
                    If sb.Length > 0 Then
                        sb.Append(LineBreak)
                    End If

                    sb.Append(Bold(String.Format("Кредиторы:{0}", LineBreak)))
                    isAddTextForCreditors = True
                    creditorsHeaderAdded = True
                End If
            End If

            ' Example: the first creditor follows the header's own "<br/>" with no extra break,
            ' and the second creditor gets one, which leaves a blank line between entries.
            If sb.Length > 0 AndAlso Not creditorsHeaderAdded Then
                sb.Append(LineBreak)
            End If

            sb.Append(Bold(recipient.SenderName) & LineBreak)

            Dim address As String = recipient.Address
            If String.IsNullOrEmpty(address) Then
                address = "_________________"
            End If

            sb.AppendFormat("{0}{1}{2}", _textAddress, address, LineBreak)
        Next

        ' The case number and judge appear only when a court entry exists and the output is not an
        ' AU report.
        If Not _isReportAU AndAlso court IsNot Nothing Then
            If sb.Length > 0 Then
                sb.Append(LineBreak)
            End If

            ' Bold wraps the format string first, so the value is filled in inside the tags or
            ' markers.
            sb.AppendFormat(Bold("Дело № {0}"), _manProcRow.verdict_id)
            sb.AppendFormat(Bold("{0}Судья: {1}"), LineBreak, _manProcRow.judge_name)
        End If

        Return sb.ToString()

    End Function

    Private Function ApplicantText() As String
        Dim sb As New StringBuilder

        Dim text As String = "Заявитель: " & ManagerTitle() & LineBreak

        ' For these procedure types the applicant text also names the debtor in the genitive,
        ' between the manager title and the manager's name.
        If _procType = DBCommon.ManagerProcedureType.DebtRestructuring OrElse _procType = DBCommon.ManagerProcedureType.AbsentDebtorNew OrElse _
            _procType = DBCommon.ManagerProcedureType.ExternalManagementNew OrElse _procType = DBCommon.ManagerProcedureType.PropertyRealization OrElse _
            _procType = DBCommon.ManagerProcedureType.CompetitiveProceedingsNew OrElse _procType = DBCommon.ManagerProcedureType.DeceasedDebtor Then
            text = text & DebtorName(True) & LineBreak
        End If

        text &= ManagerName()
        sb.Append(Bold(text) & LineBreak)

        sb.Append(ManagerAddress() & LineBreak)

        Return sb.ToString()
    End Function

    Private Function DebtorText() As String
        Dim sb As New StringBuilder

        sb.Append(Bold(String.Format("Должник: {0}", DebtorName(False))))
        sb.Append(LineBreak)
        sb.Append(DebtorAddress() & LineBreak)

        Return sb.ToString()
    End Function

    Private Function ManagerTitle() As String
        If Not _procedureRow Is Nothing Then
            Return _procedureRow.managertitle
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' When _isPhysical is set the name is built from the person fields, in the genitive if
    ''' requested; otherwise the row's name field is used as stored.
    ''' </summary>
    Private Function DebtorName(ByVal genitive As Boolean) As String
        Dim name As String = String.Empty

        If Not _debtorRow Is Nothing Then
            If _isPhysical Then
                name = PersonName(genitive)
            Else 'юрики
                name = _debtorRow.name
            End If
        End If

        Return name
    End Function

    Private Function DebtorAddress() As String
        Dim sb As New StringBuilder

        If Not _debtorRow Is Nothing Then
            ' The second set of address fields is used only when all four primary fields are
            ' empty.
            Dim noRegistration As Boolean = String.IsNullOrEmpty(_debtorRow.post_index) AndAlso _
                        String.IsNullOrEmpty(_debtorRow.region1) AndAlso _
                        String.IsNullOrEmpty(_debtorRow.city) AndAlso _
                        String.IsNullOrEmpty(_debtorRow.a_address)

            If _isPhysical Then
                'только для физиков
                If _isReportAU Then
                    ' For _isPhysical debtors in AU reports, the label depends on which address
                    ' set is printed, in place of the generic address label.
                    sb.Append(IIf(noRegistration, "фактическое место жительства: ", "регистрация по месту жительства: "))
                Else
                    sb.Append(_textAddress)
                End If
            Else
                sb.Append(_textAddress)
            End If

            Dim address As String = String.Empty

            If noRegistration Then
                address = StringUtils.Address(_debtorRow.post_index2, _debtorRow.region2, _debtorRow.city2, _debtorRow.a_address2, StringUtils.AddressForm.Full)
            Else
                address = StringUtils.Address(_debtorRow.post_index, _debtorRow.region1, _debtorRow.city, _debtorRow.a_address, StringUtils.AddressForm.Full)
            End If

            ' An empty composed address prints as underscores, the same as for the court.
            If String.IsNullOrEmpty(address) Then
                address = "_________________"
            End If

            sb.Append(address)
        End If

        Return sb.ToString
    End Function

    Private Function PersonName(ByVal genitive As Boolean) As String
        Dim fullName As String = StringUtils.FullName(_debtorRow.first_name, _debtorRow.middle_name, _debtorRow.last_name)
        Dim result As String

        ' The genitive form comes from BO.DebtorDeclension and DeclensionUtils for the whole row;
        ' fullName is used only for the plain form.
        If genitive Then
            Dim declensions = BO.DebtorDeclension.GetNameDeclension(_debtorRow)
            result = DeclensionUtils.GetFullName(declensions, Domain.Declension.Padezh.Genitive)
        Else
            result = fullName
        End If

        Return result
    End Function

    Private Function ManagerName() As String
        Dim name As String = String.Empty
        If Not _managerRow Is Nothing Then
            ' The order is last name, first name, then the middle name, which is omitted when the
            ' column is DB null.
            name = _managerRow.lastname & " " & _managerRow.firstname
            If Not _managerRow.IsmiddlenameNull Then
                name &= " " & _managerRow.middlename
            End If
        End If

        Return name
    End Function

    Private Function ManagerAddress() As String
        If Not _managerRow Is Nothing Then
            ' A filled c_address is used verbatim; otherwise the address is composed from the a_
            ' fields without the postal index. Assigning to the function name sets the return
            ' value.
            If Not String.IsNullOrEmpty(_managerRow.c_address) Then
                ManagerAddress = _textAddress & _managerRow.c_address
            Else
                ManagerAddress = _textAddress & StringUtils.Address(_managerRow.a_index, _managerRow.a_region, _managerRow.a_city, _managerRow.a_address, StringUtils.AddressForm.WithoutIndex)
            End If
        Else
            ManagerAddress = String.Empty
        End If
    End Function

End Class
End Namespace
