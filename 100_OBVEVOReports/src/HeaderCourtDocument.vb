' Builds the text of a standard court-document header: court and its address, applicant, manager,
' debtor, case number and judge. The constructor loads the procedure, manager, debtor,
' procedure-type and document rows. GetStandardHeaderForDocumentInBold composes the header from
' those rows and from further lookups. Line breaks and bold markers come from GetNewLineF and
' GetBoldTextF, which follow the format read from the document row's extend value. That format is
' "system", "openxml" or otherwise "word". The shared GetNewLine and GetBoldText accept an
' explicit format.
Imports System.Text
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common

Public Class HeaderCourtDocument

    ''' <summary>
    ''' Line break for the default "word" format; "system" and "openxml" use the HTML-like breaks
    ''' below.
    ''' </summary>
    Private Const NEW_LINE As String = ControlChars.CrLf
    Const NEW_LINE_SYSTEM As String = "<br/>"
    Const NEW_LINE_OPENXML As String = "<br>"
    ''' <summary>
    ''' Утолщение начало
    ''' </summary>
    ''' <remarks></remarks>
    Const BEGIN_BOLD As String = "beginbold"
    ''' <summary>
    ''' Утолщение начало - теги
    ''' </summary>
    ''' <remarks></remarks>
    Const BEGIN_TAG_BOLD As String = "<b>"
    ''' <summary>
    ''' Утолщение начало - теги для системного докуметнто
    ''' </summary>
    ''' <remarks></remarks>
    Const BEGIN_TAG_BOLD_For_SYSTEM_DOCUMENT As String = "<b>"
    Const END_TAG_BOLD_For_SYSTEM_DOCUMENT As String = "</b>"
    ''' <summary>
    ''' Утолщение конец 
    ''' </summary>
    ''' <remarks></remarks>
    Const END_BOLD As String = "endbold"
    ''' <summary>
    ''' Признак для определения конца шапки
    ''' </summary>
    ''' <remarks></remarks>
    Const END_TAG_BOLD As String = "</b>"
    ''' <summary>
    ''' Тип документа
    ''' </summary>
    ''' <remarks></remarks>
    Private _documentType As String

#Region "Properties"

    ''' <summary>
    ''' Поле данных текущей процедуры-должника
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property _manProcRow() As Data.ManagerProcedureDS.ManagerProcedureRow

    ''' <summary>
    ''' Поле данных текущего арбитражного управляющего
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property _managerRow() As Data.ManagerDS.ManagerRow

    ''' <summary>
    ''' Поле данных текущего должника
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property _debtorRow() As Data.DeptorDS.DeptorRow

    ''' <summary>
    ''' Поле данных текущей процедуры
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property _procedureRow() As Data.ProcedureDS.ProcedureRow

    ''' <summary>
    ''' Идентификатор документа 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property _documentId() As Guid

    ''' <summary>
    ''' Записть из таблицы документов
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property _documentRow() As Data.DocumentDS.DocumentRow

    ''' <summary>
    ''' With no document row or an empty extend, the result is an empty string and is not cached.
    ''' The helpers then fall to their default case, which is the word format. Example: an extend
    ''' ending "system" gives "system", one ending "openxml" gives "openxml", and anything else such
    ''' as "x.docx" gives "word".
    ''' </summary>
    Private ReadOnly Property GetDocType() As String
        Get
            If String.IsNullOrEmpty(_documentType) Then
                If _documentRow Is Nothing OrElse _documentRow.IsextendNull OrElse String.IsNullOrEmpty(_documentRow.extend) Then Return String.Empty
                'Название единственной структуры 
                Select Case _documentRow.extend.EndsWith("system")
                    Case True
                        _documentType = "system"
                    Case Else
                        If _documentRow.extend.EndsWith("openxml") Then
                            _documentType = "openxml"
                        Else
                            _documentType = "word"
                        End If
                End Select
            End If
            ' Once resolved, the format is kept for the lifetime of the instance.
            Return _documentType
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Тип процедуры от менеджера
    ''' </summary>
    ''' <returns></returns>
    Private ReadOnly Property ProcedureManagerTitle As String
        Get
            If _procedureRow IsNot Nothing Then
                Return _procedureRow.managertitle
            End If

            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Заменяет /r/n переносом строки для структкры или xml
    ''' </summary>
    ''' <param name="docType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetNewLine(Optional ByVal docType As String = "word") As String
        ' "system" gives "<br/>", "openxml" gives "<br>", and any other value, including empty,
        ' gives CRLF.
        Dim newLine As String = NEW_LINE
        Select Case docType
            Case "system"
                newLine = NEW_LINE_SYSTEM
            Case "openxml"
                newLine = NEW_LINE_OPENXML
            Case Else
        End Select
        Return newLine
    End Function

    Private Function GetNewLineF() As String
        Return GetNewLine(GetDocType())
    End Function


    ''' <summary>
    ''' Example with text "Дело": word gives "beginbold Дело endbold", system gives "&lt;b&gt; Дело
    ''' &lt;/b&gt;" with spaces, and openxml gives "&lt;b&gt;Дело&lt;/b&gt;" with no spaces.
    ''' </summary>
    Public Shared Function GetBoldText(ByVal text As String, Optional ByVal docType As String = "word") As String
        Dim ret As String = "{0} {1} {2}"
        Dim begT As String = BEGIN_BOLD
        Dim endT As String = END_BOLD

        Select Case docType
            Case "system"
                begT = BEGIN_TAG_BOLD
                endT = END_TAG_BOLD
            Case "openxml"
                ret = "{0}{1}{2}"
                begT = "<b>"
                endT = "</b>"
            Case Else
        End Select

        ret = String.Format(ret, begT, text, endT)

        Return ret
    End Function

    Private Function GetBoldTextF(ByVal text As String) As String
        Return GetBoldText(text, GetDocType())
    End Function

#Region "Public Shared"
    ''' <summary>
    ''' Получение стандартной шапки
    ''' </summary>
    ''' <param name="manprocId">идентификатор процедуры должника</param>
    ''' <param name="managerId">идентификатор арбитражного управляющего</param>
    ''' <param name="debtorId">идентификатор должника</param>
    ''' <param name="procedureId">идентификатор процедуры</param>
    ''' 
    ''' <remarks></remarks>
    Public Sub New(ByVal manprocId As Guid, ByVal managerId As Guid, ByVal debtorId As Guid, ByVal procedureId As Guid, ByVal documentId As Guid)
        ' All rows are loaded eagerly and each takes element (0), so an id that finds no row makes
        ' the constructor throw. The header method relies on these rows being set.
        _manProcRow = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure(0)
        _managerRow = ManagerBO.GetById(managerId).Manager(0)
        _debtorRow = DeptorBO.GetById(debtorId).Deptor(0)
        _procedureRow = ProcedureBO.GetById(procedureId, Nothing, Nothing).Procedure(0)
        _documentId = documentId
        ' GetDocType accepts a Nothing here and falls back to the word format.
        _documentRow = DocumentBO.GetRowById(_documentId)
    End Sub

    ''' <summary>
    ''' Reads the manager row passed in. A trimmed c_address is preferred. Otherwise a delivery
    ''' address is built from the a_* fields. A Nothing row yields the underscore placeholder.
    ''' </summary>
    Private Shared Function GetDebtorAddress(ByVal rowManager As Data.ManagerDS.ManagerRow) As String
        Dim manager As String = "________________________"
        If rowManager IsNot Nothing Then

            If Not rowManager.Isc_addressNull AndAlso Not String.IsNullOrEmpty(rowManager.c_address) Then
                manager = rowManager.c_address.Trim
            End If

            ' Covers a c_address made only of spaces, which Trim turns into an empty string, so
            ' the built address is used instead.
            If String.IsNullOrEmpty(manager) OrElse manager = "________________________" Then
                manager = StringUtils.Address(rowManager.a_index, rowManager.a_region, rowManager.a_city, rowManager.a_address, StringUtils.AddressForm.DeliveryAddress)
            End If
        End If
        Return manager
    End Function

    ''' <summary>
    ''' Output order: court line and its address, two breaks, applicant block, then debtor block
    ''' where applicable. The case number and judge always come last, with no trailing break after
    ''' the judge.
    ''' </summary>
    Public Function GetStandardHeaderForDocumentInBold() As String

        Dim builder As New StringBuilder
        'Получаем данные по суду
        Dim courtContact = Data.BO.ContactBO.GetById(_manProcRow.contact_id, Nothing, Nothing)
        Dim debtorName As String = String.Empty
        Dim debtorAddress As String = String.Empty
        If courtContact.Contact.Count > 0 Then
            debtorName = courtContact.Contact(0).lastname
            debtorAddress = ContactBO.GetContactAddress(courtContact.Contact(0).contact_id)
        End If

        ' Missing court name or address data is shown as underscore placeholders so the blank can
        ' be filled by hand.
        If String.IsNullOrEmpty(debtorName) Then
            builder.AppendFormat(GetBoldTextF("В _________________________________"))
        Else
            builder.AppendFormat(GetBoldTextF(String.Format("В {0}", debtorName)))
        End If
        builder.Append(GetNewLineF)

        If String.IsNullOrEmpty(debtorAddress) Then
            builder.Append("Адрес: ________________________")
        Else
            builder.AppendFormat("Адрес: {0}", debtorAddress)
        End If



        builder.Append(GetNewLineF)
        builder.Append(GetNewLineF)
        ' For procedures that DBCommon.ProcedureForPhysical flags, the header lists applicant
        ' title, manager name and the manager address from GetDebtorAddress. The debtor's name and
        ' address follow.
        If DBCommon.ProcedureForPhysical(_manProcRow.procedure_id) Then
            builder.AppendFormat(GetBoldTextF(String.Format("Заявитель: {0}", ProcedureManagerTitle))).Append(GetNewLineF)
            builder.AppendFormat(GetBoldTextF(ManagerBO.GetManagerName(_managerRow.manager_id, False, Nothing, False, Nothing))).Append(GetNewLineF)
            builder.AppendFormat("Адрес: {0}", GetDebtorAddress(_managerRow)).Append(GetNewLineF)

            builder.Append(GetNewLineF)

            'Должник
            builder.AppendFormat(GetBoldTextF(String.Format("Должник: {0}", DeptorBO.GetDeptorName(_debtorRow.deptor_id, Nothing, Nothing)))).Append(GetNewLineF)
            ' Debtor address fallback: the first set of address fields, then the second set, then
            ' the placeholder.
            Dim address As String = StringUtils.Address(_debtorRow.post_index, _debtorRow.region1, _debtorRow.city, _debtorRow.a_address, StringUtils.AddressForm.DeliveryAddress)
            If address = String.Empty Then
                address = StringUtils.Address(_debtorRow.post_index2, _debtorRow.region2, _debtorRow.city2, _debtorRow.a_address2, StringUtils.AddressForm.DeliveryAddress)
                If address = String.Empty Then address = "________________________"
            End If

            builder.AppendFormat("Адрес: {0}", address).Append(GetNewLineF)
            builder.Append(GetNewLineF)
        Else
            'Кредитор
            If DBCommon.CheckProcedureType(_manProcRow.procedure_id, DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) Then
                builder.AppendFormat(GetBoldTextF(String.Format("Заявитель: {0}", ProcedureManagerTitle))).Append(GetNewLineF)
                builder.AppendFormat(GetBoldTextF(ManagerBO.GetManagerName(_managerRow.manager_id, False, Nothing, False, Nothing)))
            Else
                builder.AppendFormat(GetBoldTextF(String.Format("Заявитель: {0}", ProcedureManagerTitle))).Append(GetNewLineF)
                builder.AppendFormat(GetBoldTextF(_debtorRow.name)).Append(GetNewLineF)
                builder.AppendFormat(GetBoldTextF(ManagerBO.GetManagerName(_managerRow.manager_id, False, Nothing, False, Nothing)))
            End If

            ' The manager name line in both sub-branches ends without a break, so it is added
            ' here.
            builder.Append(GetNewLineF)

            builder.AppendFormat("Адрес: {0}", GetDebtorAddress(_managerRow)).Append(GetNewLineF)

            builder.Append(GetNewLineF)

            If DBCommon.CheckProcedureType(_manProcRow.procedure_id, DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) Then
                'Должник
                builder.AppendFormat(GetBoldTextF(String.Format("Должник: {0}", DeptorBO.GetDeptorName(_debtorRow.deptor_id, Nothing, Nothing)))).Append(GetNewLineF)


                Dim address As String = StringUtils.Address(_debtorRow.post_index, _debtorRow.region1, _debtorRow.city, _debtorRow.a_address, StringUtils.AddressForm.DeliveryAddress)
                If address = String.Empty Then
                    address = StringUtils.Address(_debtorRow.post_index2, _debtorRow.region2, _debtorRow.city2, _debtorRow.a_address2, StringUtils.AddressForm.DeliveryAddress)
                    If address = String.Empty Then address = "________________________"
                End If

                builder.AppendFormat("Адрес: {0}", address).Append(GetNewLineF)
                builder.Append(GetNewLineF)
            End If
        End If

        ' verdict_id and judge_name come straight from the procedure row and are formatted in
        ' bold.
        builder.AppendFormat(GetBoldTextF(String.Format("Дело № {0}", _manProcRow.verdict_id))).Append(GetNewLineF)
        builder.AppendFormat(GetBoldTextF(String.Format("Судья: {0}", _manProcRow.judge_name)))

        Return builder.ToString()
    End Function
#End Region

End Class
