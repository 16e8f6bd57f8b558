' Builds the addressee block of a report letter from a list of recipient models. The constructor
' loads the manager procedure and its manager, debtor and procedure rows once, and every later
' call renders text from that cached state. FormatRecipientsJson deserializes a JSON array and
' passes it to FormatRecipients, while the shared BuildRecipients constructs an instance and
' formats in one step; on any exception FormatRecipients and FormatRecipientsJson log it and
' return an empty string. getRecipientsText lays sections out in a fixed order: court with
' applicant details, debtor, agency and user recipients, creditors, and finally the case number
' and judge. Line breaks are written as a "<br/>" marker, and bold text becomes either HTML tags
' or plain-text markers depending on the report type.
Imports System.Data
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Declension
Imports OBVEVO.RecipientsSerialization

Namespace ManagerProcedureForms

    Public Class RecipientsLetterBuilder

        Private Shared log As ILog = LogManager.GetLogger(GetType(RecipientsLetterBuilder))

        ''' <summary>
        ''' Line-break marker used in every section; for reports that are not "system",
        ''' FormatRecipients replaces each occurrence with CRLF once the text is built.
        ''' </summary>
        Private Const minTabs As String = "<br/>"
        ''' <summary>
        ''' True only when reportType is exactly "system"; it keeps the &lt;br/&gt; markers and
        ''' makes BoldText emit HTML tags.
        ''' </summary>
        Private Property _isExtendXSLT As Boolean
        Private Property _hideInfoAboutAU As Boolean
        Private Property _isPhysical As Boolean
        Private Property _procType As DBCommon.ManagerProcedureType
        Private Property _procedureRow As ProcedureDS.ProcedureRow
        Private Property _manProcRow As ManagerProcedureDS.ManagerProcedureRow
        Private Property _debtorRow As DeptorDS.DeptorRow
        Private Property _managerRow As ManagerDS.ManagerRow
        Private Property _isReportAU As Boolean
        ''' <summary>
        ''' Prefix written before each address; the constructor lower-cases it for AU reports, so it
        ''' reads "адрес: ".
        ''' </summary>
        Private Property _textAddress As String = "Адрес: "
        ''' <summary>
        ''' Instance-level flag that is never reset, so the creditors heading is written at most
        ''' once per builder, even across repeated FormatRecipients calls.
        ''' </summary>
        Private Property isAddTextForCreditors As Boolean = False

        Public Sub New(manProcId As Guid, reportType As String,
                       Optional hideInfoAboutAu As Boolean = False,
                       Optional isReportAu As Boolean = False
                       )
            ' Each lookup keeps only the first row; when a lookup returns no rows, that field
            ' stays Nothing and the getters below fall back to empty text.
            Dim manProcDS As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
            If manProcDS.ManagerProcedure.Count > 0 Then
                _manProcRow = manProcDS.ManagerProcedure(0)
                Dim manDS As ManagerDS = ManagerBO.GetById(_manProcRow.manager_id)
                If manDS.Manager.Count > 0 Then
                    _managerRow = manDS.Manager(0)
                End If

                Dim debtors As DeptorDS = DeptorBO.GetById(_manProcRow.deptor_id)
                If debtors.Deptor.Count > 0 Then
                    _debtorRow = debtors.Deptor(0)
                End If

                Dim procedureDS As ProcedureDS = ProcedureBO.GetById(_manProcRow.procedure_id)
                If procedureDS.Procedure.Count > 0 Then
                    _procedureRow = procedureDS.Procedure(0)
                    ' Set only when the procedure row exists; otherwise _isPhysical stays False
                    ' and _procType keeps its default, so the debtor is treated as a legal entity.
                    _isPhysical = DBCommon.ProcedureForPhysical(_procedureRow.procedure_id)
                    _procType = DBCommon.GetProcedureType(_procedureRow.procedure_id)

                End If
            End If

            _isExtendXSLT = (reportType = "system")
            _hideInfoAboutAU = hideInfoAboutAu
            _isReportAU = isReportAu
            If _isReportAU Then
                _textAddress = _textAddress.ToLower
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty string when the JSON cannot be deserialized or formatting fails, after
        ''' logging the error.
        ''' </summary>
        Public Function FormatRecipientsJson(addressees As String) As String
            Try
                Dim recipients As RecipientsModel() = JsonConvert.DeserializeObject(Of RecipientsModel())(addressees)
                Return FormatRecipients(recipients)
            Catch ex As Exception
                log.Error("Произошла ошибка при формировании получателей отчета из json", ex)
                Return String.Empty
            End Try
        End Function

        Public Function FormatRecipients(recipients As IEnumerable) As String
            Try
                ' Cast throws if any element is not a RecipientsModel; the catch below turns that
                ' into an empty result.
                Dim result As String = getRecipientsText(recipients.Cast(Of RecipientsModel)().ToArray())
                If Not _isExtendXSLT Then
                    result = result.Replace(minTabs, vbCrLf)
                End If
                Return result
            Catch ex As Exception
                log.Error("Произошла ошибка при формировании получателей отчета", ex)
                Return String.Empty
            End Try
        End Function

        Public Shared Function BuildRecipients(
            manProcId As Guid,
            reportType As String,
            recipients As IEnumerable(Of RecipientsModel),
            Optional hideInfoAboutAu As Boolean = False,
            Optional isReportAu As Boolean = False) As String

            Return New RecipientsLetterBuilder(manProcId, reportType, hideInfoAboutAu, isReportAu).FormatRecipients(recipients)
        End Function

        ''' <summary>
        ''' In plain-text mode the text is wrapped in word markers, so "X" becomes "beginbold X
        ''' endbold"; in system mode it becomes "&lt;b&gt;X&lt;/b&gt;".
        ''' </summary>
        Private Function BoldText(text As String) As String
            If _isExtendXSLT Then
                text = String.Format("<b>{0}</b>", text)
            Else
                text = String.Format("beginbold {0} endbold", text)
            End If
            Return text
        End Function

        Private Function getRecipientsText(recipients As RecipientsModel()) As String
            Dim result As New Text.StringBuilder
            Dim recipient As RecipientsModel = New RecipientsModel
            ' Only the first recipient titled "Суд" is used; its presence also enables the case
            ' and judge lines at the end.
            Dim court As RecipientsModel = recipients.FirstOrDefault(Function(x) x.Title = "Суд")
            Dim addTextForCreditors As Boolean
            Dim resTitle As String

            If court IsNot Nothing Then
                resTitle = String.Empty
                ' AU reports drop the leading "В ", so a court named X prints as "X" rather than
                ' "В X".
                If Not _isReportAU Then
                    resTitle = resTitle & "В "
                End If
                resTitle = resTitle & court.SenderName
                result.Append(BoldText(resTitle) & minTabs)
                ' Underscores give a fill-in blank when the court has no address.
                Dim addres As String = "_________________"
                If Not String.IsNullOrEmpty(court.Address) Then
                    addres = court.Address
                End If
                result.AppendFormat("{0}{1}{2}", _textAddress, addres, minTabs)
                ' The applicant block follows only a court entry and always starts after an extra
                ' break, leaving a blank line.
                If Not _hideInfoAboutAU Then
                    result.Append(minTabs & getInfoAboutAU())
                End If
            End If

            ' The recipient entry only switches the debtor section on; the text comes from the
            ' loaded debtor row, and duplicate entries still render it once.
            Dim hasDebitors = recipients.FirstOrDefault(Function(x) x.Title = "Должник") IsNot Nothing
            If hasDebitors Then
                ' Each section adds a separating break only when something precedes it, so the
                ' output never starts with an empty line.
                If result.Length > 0 Then
                    result.Append(minTabs)
                End If
                result.Append(getInfoAboutDebtor())
            End If

            ' These recipients print in input order with their own name and address; unlike the
            ' court and creditors, an empty address is printed as is, without the underscore
            ' placeholder.
            For Each recipient In recipients.Where(Function(x) x.Title = "СРО" OrElse x.Title = "Росреестр" OrElse x.Title = "ФНС" OrElse x.Title = "user")
                If result.Length > 0 Then
                    result.Append(minTabs)
                End If
                result.Append(BoldText(recipient.SenderName) & minTabs)
                result.AppendFormat("{0}{1}{2}", _textAddress, recipient.Address, minTabs)
            Next

            addTextForCreditors = False
            ' addTextForCreditors is reset for each creditor and records whether this iteration
            ' just wrote the heading; the heading already ends in a break, so the separator is
            ' skipped. For creditors A and B after the debtor section, the output is: break, bold
            ' "Кредиторы:", A's name and address, break, B's name and address.
            For Each recipient In recipients.Where(Function(x) x.Title = "includeCreditors" OrElse x.Title = "excludeCreditors")
                addTextForCreditors = False
                If recipient.Title = "includeCreditors" OrElse recipient.Title = "excludeCreditors" Then
                    ' AU reports never get the creditors heading; their creditors are simply
                    ' separated by breaks.
                    If Not isAddTextForCreditors AndAlso Not _isReportAU Then
                        If result.Length > 0 Then
                            result.Append(minTabs)
                        End If
                        result.Append(BoldText(String.Format("Кредиторы:{0}", minTabs)))
                        isAddTextForCreditors = True
                        addTextForCreditors = True
                    End If
                End If
                If result.Length > 0 AndAlso Not addTextForCreditors Then
                    result.Append(minTabs)
                End If
                result.Append(BoldText(recipient.SenderName) & minTabs)
                Dim addressCreditor As String = recipient.Address
                If String.IsNullOrEmpty(addressCreditor) Then
                    addressCreditor = "_________________"
                End If
                result.AppendFormat("{0}{1}{2}", _textAddress, addressCreditor, minTabs)
            Next

            ' The case number and judge come from the manager procedure row, not from the court
            ' entry, and appear only when a court exists and this is not an AU report.
            If Not _isReportAU AndAlso court IsNot Nothing Then
                If result.Length > 0 Then
                    result.Append(minTabs)
                End If
                ' The placeholder sits inside the bolded format string, so the inserted value is
                ' bold as well.
                result.AppendFormat(BoldText("Дело № {0}"), _manProcRow.verdict_id)
                result.AppendFormat(BoldText("{0}Судья: {1}"), minTabs, _manProcRow.judge_name)
            End If
            Return result.ToString()
        End Function

        ''' <summary>
        ''' Applicant block: the manager title, then the debtor name for the listed procedure types,
        ''' then the manager's full name, all bolded together, followed by the manager address.
        ''' </summary>
        Private Function getInfoAboutAU() As String
            Dim result As New Text.StringBuilder
            Dim applicantText As String = "Заявитель: " & getManagerTitle() & minTabs
            If _procType = DBCommon.ManagerProcedureType.DebtRestructuring OrElse
                    _procType = DBCommon.ManagerProcedureType.AbsentDebtorNew OrElse
                    _procType = DBCommon.ManagerProcedureType.ExternalManagementNew OrElse
                    _procType = DBCommon.ManagerProcedureType.PropertyRealization OrElse
                    _procType = DBCommon.ManagerProcedureType.CompetitiveProceedingsNew OrElse
                    _procType = DBCommon.ManagerProcedureType.DeceasedDebtor Then
                ' getDeptorName(True) declines the name only for individuals; a legal entity's
                ' stored name is used unchanged.
                applicantText = applicantText & getDeptorName(True) & minTabs
            End If
            applicantText = applicantText & GetManagerName()

            result.Append(BoldText(applicantText) & minTabs)
            result.Append(GetManagerAddress() & minTabs)

            Return result.ToString
        End Function
        Private Function getInfoAboutDebtor() As String
            Dim result As New Text.StringBuilder
            result.Append(BoldText(String.Format("Должник: {0}", getDeptorName(False))))
            result.Append(minTabs)
            result.Append(getAddress() & minTabs)

            Return result.ToString
        End Function
        Private Function getManagerTitle() As String
            If _procedureRow Is Nothing Then
                Return String.Empty
            Else
                Return _procedureRow.managertitle

            End If

        End Function
        ''' <summary>
        ''' Returns an empty string when no debtor row was loaded; an individual's name is built
        ''' from its parts, while an organisation uses the name column.
        ''' </summary>
        Private Function getDeptorName(addDeclension As Boolean) As String
            Dim debtorName As String = String.Empty
            If _debtorRow IsNot Nothing Then
                If _isPhysical Then
                    debtorName = getIndividualName(addDeclension)
                Else
                    debtorName = _debtorRow.name
                End If
            End If
            Return debtorName
        End Function
        Private Function getAddress() As String
            Dim result As New Text.StringBuilder
            If _debtorRow IsNot Nothing Then
                ' The address counts as simple when all four primary fields are empty; the
                ' secondary set ending in 2 is then used instead.
                Dim simnpleAddress As Boolean = String.IsNullOrEmpty(_debtorRow.post_index) AndAlso
                                                String.IsNullOrEmpty(_debtorRow.region1) AndAlso
                                                String.IsNullOrEmpty(_debtorRow.city) AndAlso
                                                String.IsNullOrEmpty(_debtorRow.a_address)


                If _isPhysical Then
                    ' For individuals in AU reports the label names the address type instead of
                    ' the generic prefix: actual residence when the primary fields are empty,
                    ' registered residence otherwise.
                    If _isReportAU Then
                        result.Append(IIf(simnpleAddress, "фактическое место жительства: ", "регистрация по месту жительства: "))
                    Else
                        result.Append(_textAddress)
                    End If
                Else
                    result.Append(_textAddress)
                End If
                Dim strAddress As String = String.Empty
                If simnpleAddress Then
                    strAddress = StringUtils.Address(_debtorRow.post_index2, _debtorRow.region2, _debtorRow.city2, _debtorRow.a_address2)
                Else
                    strAddress = StringUtils.Address(_debtorRow.post_index, _debtorRow.region1, _debtorRow.city, _debtorRow.a_address)
                End If

                ' If even the chosen field set yields nothing, a blank line of underscores is
                ' printed after the label.
                If String.IsNullOrEmpty(strAddress) Then
                    strAddress = "_________________"
                End If

                result.Append(strAddress)
            End If
            Return result.ToString
        End Function
        Private Function getIndividualName(Optional asDeclension As Boolean = True) As String
            Dim result As String
            ' The simple form passes first, middle and last name to StringUtils.FullName; the
            ' declension form asks the declension helper for the nominative case.
            Dim simpleName As String = StringUtils.FullName(_debtorRow.first_name, _debtorRow.middle_name, _debtorRow.last_name)
            If asDeclension Then
                result = Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(DebtorDeclension.GetNameDeclension(_debtorRow), Padezh.Nominative)
            Else
                result = simpleName
            End If
            Return result
        End Function
        Private Function GetManagerName() As String
            Dim result As String = String.Empty

            If _managerRow IsNot Nothing Then
                ' Last name comes first, then first name, then the middle name only when it is not
                ' null, e.g. "Lastname Firstname Middlename".
                result = _managerRow.lastname & " " & _managerRow.firstname
                If Not _managerRow.IsmiddlenameNull Then
                    result = result & " " & _managerRow.middlename
                End If
            End If

            Return result
        End Function
        Private Function GetManagerAddress() As String
            Dim result As String
            If _managerRow IsNot Nothing Then
                ' A non-empty c_address takes precedence; otherwise the address is assembled from
                ' the a_ fields in report form, with the same prefix in both cases.
                If Not String.IsNullOrEmpty(_managerRow.c_address) Then
                    result = _textAddress & _managerRow.c_address
                Else
                    result = _textAddress & StringUtils.Address(_managerRow.a_index, _managerRow.a_region, _managerRow.a_city, _managerRow.a_address, StringUtils.AddressForm.Report)
                End If
            Else
                result = String.Empty
            End If
            Return result
        End Function

    End Class
End Namespace
