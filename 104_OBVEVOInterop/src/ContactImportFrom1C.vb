' Copies the bank and counterparty catalogs of a 1C:Enterprise database into the contact table,
' adding one ContactDS row per accepted item. Import opens the 1C connection through Import1C,
' runs DoInportContact1C on the ThreadProc worker thread while a modal FormProgress is shown, and
' closes the connection through Close1C in its Finally block. The worker calls ImportBank and then
' ImportContact. Both share m_1C, the two protocol buffers and the three counters, and both report
' each item through ProcArgs.Message. Items that fail a check or a database insert are skipped and
' recorded, and at the end WriteProtocol and DoInportContact1C write the summary through WriteLog.
Imports OBVEVO.Interop.Forms
Imports GALRIRIX.Interop.Application1C
Imports GALRIRIX.Interop.Application1C.Interfaces
Imports GALRIRIX.Interop.Application1C.Objects
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.Sys
Imports OBVEVO.Common.CS.Sys.Arr
Imports OBVEVO.Common.Validation
Imports System.Text
Imports System.Text.RegularExpressions
Imports log4net

Namespace OBVEVO.Interop
    ''' <summary>
    ''' ThreadProc supplies CurrentThread, Start, ProcArgs, ErrorThread and ThreadException, which
    ''' this class uses to run the import on a worker thread and to hand its state to FormProgress.
    ''' </summary>
    Public Class ContactImportFrom1C
        Inherits ThreadProc

#Region "Fields"

        ''' <summary>
        ''' Created in Import1C, read by both import methods on the worker thread, and released by
        ''' DoClose1c. It is Nothing while no connection is open, and then Close1C does nothing.
        ''' </summary>
        Private m_1C As IServer1C
        Private log As ILog = LogManager.GetLogger(GetType(ContactImportFrom1C))
        ''' <summary>
        ''' Every status line of the import, including the protocol, is written through this writer,
        ''' and LogFileName returns its file name.
        ''' </summary>
        Private m_writeLog As New WriteLog
        Private mLogFileName As String

        ''' <summary>
        ''' Lines for added items. ImportContact also puts its empty-INN warnings here without
        ''' counting them as created.
        ''' </summary>
        Private M_ProtocolCreatedContact As StringBuilder = New StringBuilder
        ''' <summary>
        ''' One line for each skipped or failed item, naming the check that rejected it.
        ''' </summary>
        Private M_ProtocolNotCreatedContact As StringBuilder = New StringBuilder
        ''' <summary>
        ''' Counts every non-group item read from both catalogs, banks and counterparties together.
        ''' If it is zero at the end, the log reports the catalog as empty.
        ''' </summary>
        Private M_CountContact As Integer = 0
        ''' <summary>
        ''' Incremented once per rejected or failed item, because every later check is guarded by
        ''' the create flag that the first failing check clears.
        ''' </summary>
        Private M_CountNotCreatedContact As Integer = 0
        Private M_CountCreatedContact As Integer = 0
#End Region

#Region "Properties"

        Public ReadOnly Property LogFileName() As String
            Get
                Return m_writeLog.LogFileName
            End Get

        End Property
#End Region

#Region "Constructor"

        Public Sub New()

        End Sub
#End Region

#Region "Methods"

        ''' <summary>
        ''' Initializes the 1C server object. On failure it logs the reason, disposes and clears
        ''' m_1C, and writes the closing lines itself, so Import only has to return False. True
        ''' means m_1C is ready for the worker thread.
        ''' </summary>
        Private Function Import1C() As Boolean
            m_1C = New Server1C()
            If Not m_1C.Initialize(False) Then
                log.Info("Не удалось инициализировать объект 1С.Предприятие")
                m_writeLog.WriteLogText("Не удалось инициализировать объект 1С.Предприятие")
                CType(m_1C, IDisposable).Dispose()
                m_1C = Nothing
                m_writeLog.WriteLogText("")
                m_writeLog.WriteLogText("Импорт из 1С закончен.")
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Закрытие 1С в отдельном потоке.
        ''' </summary>
        Public Sub Close1C()
            ' Disposal runs on a new thread that is joined at once, so the caller still blocks
            ' until 1C is released. An exception from Dispose is logged inside DoClose1c and never
            ' reaches the caller.
            If m_1C IsNot Nothing Then
                'Используем отдельный поток для закрытия 1С
                Dim t As New Threading.Thread(AddressOf DoClose1c)
                t.Start()
                'Ожидаем завершения закрытия 1С
                t.Join()
            End If
        End Sub

        ''' <summary>
        ''' Закрытие 1С. Работает в отдельном потоке.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub DoClose1c()
            Try
                ' m_1C is cleared only after Dispose returns. If Dispose throws, the field keeps
                ' the old object and the error is only logged.
                CType(m_1C, IDisposable).Dispose()
                m_1C = Nothing
            Catch ex As Exception
                log.Error(ex.Message, ex)
            End Try
        End Sub


        ''' <summary>
        ''' Returns True only when ProcArgs.State is EndProcess, which DoInportContact1C sets once
        ''' both catalogs were processed without an exception. A failed 1C start returns False
        ''' before any worker thread exists.
        ''' </summary>
        Public Shadows Function Import(ByVal fparent As Form) As Boolean

            Try
                m_writeLog.WriteLogText("Импорт справочника контрагентов из 1С:")
                m_writeLog.WriteLogText("")


                ' Import1C has already logged the failure and the closing lines. The Finally block
                ' still calls Close1C, which does nothing because m_1C is Nothing.
                If Not Import1C() Then
                    'Не удалось открыть 1С.Предприятие
                    Return False
                Else
                    fparent.Update()

                    Dim msgProgress As FormProgress = _
                        New FormProgress("Импорт контрагентов из 1С", Me)
                    ' The worker thread must be assigned before Start. ShowDialog then blocks this
                    ' method until the progress dialog closes.
                    Me.CurrentThread = New System.Threading.Thread(AddressOf DoInportContact1C)
                    Me.Start()
                    msgProgress.ShowDialog(fparent)
                End If
            Catch ex As Exception
                log.Error(ex.Message, ex)
                m_writeLog.WriteLogText(ex.Message)
            Finally
                ' Runs on normal return, on the early False return and after an exception, so an
                ' open 1C connection is released whenever Import leaves.
                Close1C()
            End Try

            Return _
                Me.ProcArgs.State = State.EndProcess
        End Function

        ''' <summary>
        ''' Creates a Company contact for each non-group bank that passes four checks in this order:
        ''' non-empty name, non-empty code (BIK), no contact with the same name, and no contact with
        ''' the same BIK. The first failing check sets the progress message and protocol line and
        ''' clears IsCreateBank. Each accepted bank goes into its own ContactDS, so a failed insert
        ''' is logged and counted and the loop goes on.
        ''' </summary>
        Private Sub ImportBank()
            Dim oBank As IReference = m_1C.CreateReference("Справочник.Банки")
            oBank.SelectItems(False)
            Do While oBank.GetItem(True)
                If Not oBank.IsGroup Then
                    M_CountContact += 1
                    Dim Name As String = oBank.Description
                    Dim Code As String = oBank.Code
                    ' An exception while reading attributes is outside the insert Try block, so it
                    ' leaves the loop and ends the whole import through the Catch in
                    ' DoInportContact1C.
                    Dim Address As String = CType(oBank.GetAttrib("Адрес"), String).Trim
                    Dim Phone As String = CType(oBank.GetAttrib("Телефоны"), String).Trim
                    Dim CorrAcct As String = CType(oBank.GetAttrib("КоррСчет"), String).Trim()
                    Dim IsCreateBank As Boolean = True
                    If Name = "" Then
                        ProcArgs.Message = "Имя банка не может быть пустым"
                        M_ProtocolNotCreatedContact.Append("Имя банка не может быть пустым").Append(vbNewLine)
                        M_CountNotCreatedContact += 1
                        IsCreateBank = False
                    End If
                    If IsCreateBank And Code = "" Then
                        ProcArgs.Message = "У банка " & Name & " не заполнено поле БИК. Банк не был импортирован."
                        M_ProtocolNotCreatedContact.Append("У банка " & Name & " не заполнено поле БИК. Банк не был импортирован.").Append(vbNewLine)
                        M_CountNotCreatedContact += 1
                        IsCreateBank = False
                    End If
                    ' And does not short-circuit, so ExistsByName is queried even after an earlier
                    ' check failed; only the flag decides whether a failure is recorded.
                    If IsCreateBank And ContactBO.ExistsByName(Name, Guid.Empty, Nothing).Contact.Count > 0 Then
                        ProcArgs.Message = "Банк " & Name & " уже существует"
                        M_ProtocolNotCreatedContact.Append("Банк " & Name & " уже существует").Append(vbNewLine)
                        M_CountNotCreatedContact += 1
                        IsCreateBank = False
                    End If
                    If IsCreateBank And ContactBO.ExistsByBIK(Code, Guid.Empty) Then
                        ProcArgs.Message = "Банк " & Name & " c БИК:" & Code & " уже существует"
                        M_ProtocolNotCreatedContact.Append("Банк " & Name & " c БИК:" & Code & " уже существует").Append(vbNewLine)
                        M_CountNotCreatedContact += 1
                        IsCreateBank = False
                    End If
                    If IsCreateBank Then
                        ' A fresh dataset per bank means Create receives only this one row.
                        Dim ds As ContactDS = New ContactDS
                        Dim contactRow As ContactDS.ContactRow = ContactBO.NewContactRow(ds)

                        'Почтовый индекс
                        contactRow.post_index = Parser.GetPostIndex(Address)

                        'Почтовый адрес
                        contactRow.a_address = Parser.GetAddress(Address)

                        'Город
                        contactRow.city = Parser.GetCity(Address)

                        'Регион
                        contactRow.region1 = Parser.GetRegion(Address)

                        'Код телефона
                        Dim rxCode As New Regex("\((?<code>[\d]+)\)")
                        ' Takes the first parenthesized digit group as the area code and strips
                        ' every such group from the number. For example, "(495) 123-45-67" gives
                        ' phone_code 495 and phone 123-45-67. Without parentheses, the whole text
                        ' stays in phone.
                        If rxCode.Match(Phone).Success Then
                            contactRow.phone_code = rxCode.Match(Phone).Groups("code").Value
                            Phone = rxCode.Replace(Phone, "").Trim
                        End If

                        'Тип контакта
                        contactRow.type_id = GetGuid(ContactType.Company)

                        'Телефон
                        If (Phone.Trim <> [String].Empty) Then
                            contactRow.phone = Phone.Trim
                        End If

                        'Название организации банка
                        contactRow.lastname = Name

                        'Корреспондентский счет
                        If (CorrAcct.Trim <> [String].Empty) Then
                            contactRow.middlename = CorrAcct.Trim
                        End If

                        'БИК
                        contactRow.firstname = Code

                        ' Only the insert is guarded. Its protocol line refers to the program log,
                        ' where the exception itself is written.
                        Try
                            ds.Contact.AddContactRow(contactRow)
                            ContactBO.Create(ds, Nothing)
                            ProcArgs.Message = "Банк " & Name
                            M_ProtocolCreatedContact.Append("Банк " & Name & " добавлен").Append(vbNewLine)

                            M_CountCreatedContact += 1
                        Catch ex As Exception
                            log.Error("Ошибка добавления контрагента в базу данных", ex)
                            ProcArgs.Message = "Банк " & Name
                            M_ProtocolNotCreatedContact.Append("Банк " & Name & ". Ошибка при добавлении. См. протокол работы программы").Append(vbNewLine)
                            M_CountNotCreatedContact += 1
                        End Try

                    End If
                End If
            Loop

        End Sub

        ''' <summary>
        ''' For each non-group counterparty, this derives INN, KPP, the contact type and a cleaned
        ''' name. It creates a contact when the name is non-empty and unused, and when any given INN
        ''' is both unused and valid. The first failing check clears IsCreateContact, and a person
        ''' whose last or first name is empty is rejected last. Main bank account details are copied
        ''' when the linked account and its bank resolve.
        ''' </summary>
        Private Sub ImportContact()
            Dim oContact As IReference = m_1C.CreateReference("Справочник.Контрагенты")
            Dim oBank As IReference = m_1C.CreateReference("Справочник.РасчетныеСчета")
            oContact.SelectItems(False)
            Do While oContact.GetItem(True)
                If Not oContact.IsGroup() Then
                    M_CountContact += 1
                    Dim Name As String = CType(oContact.GetAttrib("ПолнНаименование"), String).Trim
                    Dim Address As String = CType(oContact.GetAttrib("ПочтовыйАдрес"), String).Trim
                    Dim LAddress As String = CType(oContact.GetAttrib("ЮридическийАдрес"), String).Trim
                    Dim Phone As String = CType(oContact.GetAttrib("Телефоны"), String).Trim

                    ' lBank and oTypeInn are loaded from this item's attribute values and disposed
                    ' at the end of the item, whether it was created or not.
                    Dim lBank As IReference = New Reference(m_1C)
                    CType(lBank, IUpdate).Update(oContact.GetAttrib("ОсновнойСчет"))

                    Dim oTypeInn As IEnum = New Global.GALRIRIX.Interop.Application1C.Objects.[Enum](m_1C)
                    CType(oTypeInn, IUpdate).Update(oContact.GetAttrib("ВидКонтрагента"))

                    ' Address columns are parsed from the legal address, or from the postal
                    ' address when the legal one is empty.
                    If (LAddress = "") Then
                        LAddress = Address
                    End If

                    Dim INN As String = CType(oContact.GetAttrib("ИНН"), String).Trim
                    Dim INN1 As String = String.Empty
                    Dim KPP As String = String.Empty

                    ' INN may carry a KPP after a backslash, a slash or a single space. Each
                    ' separator that splits the text into exactly two parts overwrites INN1 and
                    ' KPP, so a later separator wins. For "1234567890 / 123456789", the slash
                    ' gives INN1 1234567890 and KPP 123456789, while the space split yields three
                    ' parts and is ignored.
                    If INN.Split(New Char() {"\"c}).Length = 2 Then
                        INN1 = INN.Split(New Char() {"\"c})(0).Trim
                        KPP = INN.Split(New Char() {"\"c})(1).Trim
                    End If
                    If INN.Split(New Char() {"/"c}).Length = 2 Then
                        INN1 = INN.Split(New Char() {"/"c})(0).Trim
                        KPP = INN.Split(New Char() {"/"c})(1).Trim
                    End If
                    If INN.Split(New Char() {" "c}).Length = 2 Then
                        INN1 = INN.Split(New Char() {" "c})(0).Trim
                        KPP = INN.Split(New Char() {" "c})(1).Trim
                    End If


                    ' When no separator produced exactly two parts, the whole INN is used and KPP
                    ' stays empty.
                    If INN1 = [String].Empty Then
                        INN1 = INN.Trim()
                    End If

                    Dim IsCreateContact As Boolean = True

                    If Name = "" Then
                        ProcArgs.Message = "Имя контрагента не может быть пустым"
                        M_ProtocolNotCreatedContact.Append("Имя контрагента не может быть пустым").Append(vbNewLine)
                        M_CountNotCreatedContact += 1
                        IsCreateContact = False
                    End If

                    ' The type starts as Company. Enum number 1 in the counterparty kind switches
                    ' it to Person.
                    Dim fTypeContact = GetGuid(ContactType.Company)

                    If oTypeInn.Number = 1 Then
                        fTypeContact = GetGuid(ContactType.Person)
                    End If

                    ' A marker anywhere in the name makes it a Person, and every marker is removed
                    ' from the name. The markers are ПБОЮЛ, ЧП or ИП followed by a space, or Ч.П.
                    ' or И.П. followed by a space or a dot, in any letter case.
                    Dim rgPhys As New Regex("([Пп][Бб][Оо][Юю][Лл][ ])|([Чч][Пп][ ])|([Чч][\.][Пп][\.]([ ]|[\.]))|([Ии][Пп][ ])|([Ии][\.][Пп][\.]([ ]|[\.]))")
                    If rgPhys.Match(Name).Success Then
                        fTypeContact = GetGuid(ContactType.Person)
                        Name = rgPhys.Replace(Name, "")
                    End If
                    ' Person names have runs of spaces collapsed and are cut to their first three
                    ' words. For example, "ИП Фамилия  Имя Отчество Ещё" becomes "Фамилия Имя
                    ' Отчество" before the duplicate check.
                    If fTypeContact = GetGuid(ContactType.Person) Then
                        While Name.IndexOf("  ") <> -1
                            Name = Name.Replace("  ", " ")
                        End While

                        Dim FIO() As String = Name.Split(New Char() {" "c})
                        Name = FIO(0)
                        If FIO.Length > 1 Then
                            Name += " " & FIO(1)
                        End If
                        If FIO.Length > 2 AndAlso FIO(2).Trim() <> [String].Empty Then
                            Name += " " & FIO(2)
                        End If
                    End If

                    ' The duplicate lookup uses the cleaned name. As with banks, And still runs
                    ' the query after a failed check, but the flag keeps the item from being
                    ' counted twice.
                    If IsCreateContact And ContactBO.ExistsByName(Name, Guid.Empty, Nothing).Contact.Count > 0 Then
                        ProcArgs.Message = "Контрагент " & Name & " уже существует"
                        M_ProtocolNotCreatedContact.Append("Контрагент " & Name & " уже существует").Append(vbNewLine)
                        M_CountNotCreatedContact += 1
                        IsCreateContact = False
                    End If

                    ' An empty INN skips both INN checks. The lookup comes before validation, so
                    ' an invalid INN that already exists is reported as a duplicate.
                    If IsCreateContact And INN1 <> "" Then
                        If ContactBO.ExistsByINN(INN1, Guid.Empty).Contact.Count > 0 Then
                            ProcArgs.Message = "Контрагент " & Name & " c ИНН:" & INN1 & " уже существует"
                            M_ProtocolNotCreatedContact.Append("Контрагент " & Name & " c ИНН:" & INN1 & " уже существует").Append(vbNewLine)
                            M_CountNotCreatedContact += 1
                            IsCreateContact = False
                        End If
                        If IsCreateContact And ValidationContext.ValidateINN(INN1) = False Then
                            ProcArgs.Message = "У контрагента " & Name & ", ИНН: " & INN1 & " неправильно задан, контрагент не был импортирован, проверьте правильность задания ИНН и повторите импорт"
                            M_ProtocolNotCreatedContact.Append("У контрагента " & Name & ", ИНН: " & INN1 & " неправильно задан, контрагент не был импортирован, проверьте правильность задания ИНН и повторите импорт").Append(vbNewLine)
                            M_CountNotCreatedContact += 1
                            IsCreateContact = False
                        End If
                    End If
                    If IsCreateContact Then

                        Dim ds As ContactDS = New ContactDS
                        Dim contactRow As ContactDS.ContactRow = _
                            ContactBO.NewContactRow(ds)

                        'Тип контакта
                        contactRow.type_id = fTypeContact

                        'Фамилия контакта
                        If fTypeContact = GetGuid(ContactType.Person) Then
                            While Name.IndexOf("  ") <> -1
                                Name = Name.Replace("  ", " ")
                            End While

                            Dim FIO() As String = Name.Split(New Char() {" "c})
                            contactRow.lastname = FIO(0)
                            If FIO.Length > 1 Then
                                contactRow.firstname = FIO(1)
                            End If
                            If FIO.Length > 2 AndAlso FIO(2).Trim() <> [String].Empty Then
                                contactRow.middlename = FIO(2)
                            End If
                            ' This check clears IsCreateContact after the row is built, so the
                            ' remaining field assignments still run and the final IsCreateContact
                            ' test is what skips the insert.
                            If contactRow.lastname.Trim() = [String].Empty Or contactRow.firstname.Trim() = [String].Empty Then
                                ProcArgs.Message = "У контрагента " & Name & ", фамилия или имя не может быть пустым"
                                M_ProtocolNotCreatedContact.Append("У контрагента " & Name & ", фамилия или имя не может быть пустым").Append(vbNewLine)
                                M_CountNotCreatedContact += 1
                                IsCreateContact = False
                            End If
                        Else
                            contactRow.lastname = Name
                        End If

                        'ИНН
                        If IsCreateContact And INN1 = "" Then
                            ProcArgs.Message = "У контрагента " & Name & " ИНН пустой"
                            M_ProtocolCreatedContact.Append("У контрагента " & Name & " ИНН пустой").Append(vbNewLine)
                        End If


                        'Почтовый индекс
                        contactRow.post_index = Parser.GetPostIndex(LAddress)

                        'Почтовый адрес
                        'Если там будет вместо адреса любой текст, то индекс не проверяется
                        contactRow.a_address = Parser.GetAddress(LAddress)
                        If contactRow.a_address = "" Then contactRow.a_address = Nothing

                        'Город
                        contactRow.city = Parser.GetCity(LAddress)

                        'Регион
                        contactRow.region1 = Parser.GetRegion(LAddress)

                        'Код телефона
                        Dim rxCode As New Regex("\((?<code>[\d]+)\)")
                        If rxCode.Match(Phone).Success Then
                            contactRow.phone_code = rxCode.Match(Phone).Groups("code").Value
                            Phone = rxCode.Replace(Phone, "").Trim
                        End If

                        ' The account number is copied only when the main-account reference has
                        ' Selected equal to 1. BIK, correspondent account and bank name also need
                        ' the account's bank reference to have Selected equal to 1.
                        If lBank.Selected = 1 Then
                            'Номер счета
                            contactRow.bank_schet = CStr(lBank.GetAttrib("Номер").Trim())
                            'Наименование
                            'Найдем банк
                            Dim hBank As IReference = New Reference(m_1C)
                            CType(hBank, IUpdate).Update(lBank.GetAttrib("БанкОрганизации"))
                            If hBank.Selected = 1 Then
                                'бик
                                contactRow.bank_bik = hBank.Code.Trim
                                'корр счет
                                contactRow.bank_korrschet = CStr(hBank.GetAttrib("КоррСчет").Trim())
                                'наимнование банка
                                contactRow.bank_name = hBank.Description.Trim
                            End If
                            CType(hBank, BaseObject).Dispose()
                        End If

                        'ИНН
                        contactRow.inn = INN1.Trim

                        'КПП
                        contactRow.kpp = KPP.Trim


                        'Телефон
                        If (Phone.Trim <> [String].Empty) Then
                            contactRow.phone = Phone.Trim
                        End If

                        If IsCreateContact Then
                            Try
                                ds.Contact.AddContactRow(contactRow)
                                ContactBO.Create(ds, Nothing)
                                ProcArgs.Message = "Контрагент " & Name
                                M_ProtocolCreatedContact.Append("Контрагент " & Name & " добавлен").Append(vbNewLine)

                                M_CountCreatedContact += 1
                            Catch ex As Exception
                                log.Error("Ошибка при добавлении контрагента в базу данных", ex)
                                ProcArgs.Message = "Контрагент " & Name
                                M_ProtocolNotCreatedContact.Append("Контрагент " & Name & ". Ошибка при добавлении. См. протокол работы программы").Append(vbNewLine)
                                M_CountNotCreatedContact += 1
                            End Try
                        End If
                    End If
                    CType(lBank, BaseObject).Dispose()
                    CType(oTypeInn, BaseObject).Dispose()
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Импорт банков и контрагентов из 1С
        ''' Процедура выполняется в отдельном потоке
        ''' </summary>
        Private Sub DoInportContact1C()
            ' Progress settings, protocol buffers and counters are reset on every run, so a second
            ' Import starts from empty totals.
            ProcArgs.UseReversInc = True
            ProcArgs.UseAutoInc = True
            ProcArgs.Count = 20
            ProcArgs.Position = 0

            M_ProtocolCreatedContact = New StringBuilder
            M_ProtocolNotCreatedContact = New StringBuilder
            M_CountContact = 0
            M_CountNotCreatedContact = 0
            M_CountCreatedContact = 0

            ' Banks are imported before counterparties. An exception in either ends the run, and
            ' after a failed bank import no counterparty is read.
            Try
                'Импорт банков
                ImportBank()

                'Импорт контрагентов
                ImportContact()
                ' Reached only when both imports finish. Import compares this state for its return
                ' value.
                ProcArgs.State = State.EndProcess
            Catch ex As Exception
                ' ErrorThread receives the exception. The Finally block then checks ProcArgs.State
                ' for ErrorProcess and, in that case, writes ThreadException's message.
                Me.ErrorThread(ex)
            Finally
                ' The protocol is written even after an exception, so items handled before the
                ' failure are still reported.
                WriteProtocol(M_ProtocolCreatedContact, M_CountCreatedContact, M_ProtocolNotCreatedContact, M_CountNotCreatedContact)
                If M_CountContact = 0 Then
                    m_writeLog.WriteLogText("Справочник контрагентов в 1С пуст.")
                End If
                m_writeLog.WriteLogText("")
                If ProcArgs.State = State.ErrorProcess Then
                    m_writeLog.WriteLogText(Me.ThreadException.Message)
                    m_writeLog.WriteLogText("Импорт из 1С закончен.")
                Else
                    m_writeLog.WriteLogText("Импорт из 1С успешно закончен.")
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Запись протокола импорта контрагентов в файл
        ''' </summary>
        Private Sub WriteProtocol(ByVal pProtocolCreatedContact As StringBuilder, ByVal pCountCreatedContact As Integer, ByVal pProtocolNotCreatedContact As StringBuilder, ByVal pCountNotCreatedContact As Integer)

            ' The not-imported section is written before the imported one, each only when its
            ' buffer has text. The count lines use the passed counters, not the number of buffer
            ' lines.
            If pProtocolNotCreatedContact.Length > 0 Then
                m_writeLog.WriteLogText("")
                m_writeLog.WriteLogText("Не импортированые контрагенты: ")
                m_writeLog.WriteLogText("")
                m_writeLog.WriteLogText(pProtocolNotCreatedContact.ToString)
                m_writeLog.WriteLogText("Количество не импортированных контрагентов: " & pCountNotCreatedContact.ToString)
            End If
            If pProtocolCreatedContact.Length > 0 Then

                m_writeLog.WriteLogText("")
                m_writeLog.WriteLogText("Импортированые контрагенты:")
                m_writeLog.WriteLogText("")
                m_writeLog.WriteLogText(pProtocolCreatedContact.ToString)
                m_writeLog.WriteLogText("Количество импортированных контрагентов: " & pCountCreatedContact.ToString)
            End If

        End Sub
#End Region

    End Class
End Namespace
