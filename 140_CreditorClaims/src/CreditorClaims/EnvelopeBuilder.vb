' Builds the data printed on envelopes: the recipient's name, address and postal index, taken from
' a contact, a meeting representative, raw text, an outgoing mail row or a debt row, plus the
' sender block. Each Create function fills the recipient fields and then calls FillFromAddress.
' FillFromAddress gets the sender name from BuildFromName in the nominative and dative cases, and
' gets the sender address from the manager row. Recipient names go into the dative through
' ConvertName. Address parts are joined by JoinAddress, whose order depends on the
' ANewPostAddressForm setting. The module keeps no state, so settings and database rows are read
' again on every call.
Imports Slepov.Russian.Morpher

Namespace CreditorClaims


Module EnvelopeBuilder
    ''' <summary>
    ''' The sender text is chosen by Settings.EnvelopeFrom. With 0 it is the manager's full name.
    ''' With 1 it is the debtor's declined name. With 2 it is the manager's name followed by the
    ''' debtor name in parentheses. With 3 it is the debtor name followed by the manager's last,
    ''' first and middle names in parentheses. With 4 and 5 it is a manager title, the debtor name
    ''' and the manager name. With 6 it is "АУ СРО", the manager's shortsro and the manager name.
    ''' Any other setting returns Nothing.
    ''' </summary>
    Public Function BuildFromName(ByVal operatorID As Guid, ByVal managerProcedureType As Guid, _
                            Optional ByVal DeptorInfo As OBVEVO.Data.DeptorDS.DeptorRow = Nothing, _
                            Optional ByVal padezh As OBVEVO.Domain.Declension.Padezh = OBVEVO.Domain.Declension.Padezh.Nominative) As String
        ' Manager(0) needs the lookup to return at least one row, so an unknown operatorID throws
        ' here.
        Dim messager As OBVEVO.Data.ManagerDS.ManagerRow = OBVEVO.Data.BO.ManagerBO.GetById(operatorID).Manager(0)
        Dim messagerFIO As OBVEVO.Domain.Declension.DeclensionFIOInfo = OBVEVO.Data.BO.ManagerDeclension.GetNameDeclension(messager)
        Dim deptorNameDeclension As OBVEVO.Domain.Declension.DeclensionFIOInfo = Nothing
        Dim deptorName As String = String.Empty

        If DeptorInfo IsNot Nothing Then
            deptorName = DeptorInfo.fullname
            deptorNameDeclension = OBVEVO.Data.BO.DebtorDeclension.GetNameDeclension(DeptorInfo)
        End If

        ' When no debtor is passed this is False, so cases 3 to 5 use deptorName, which is then
        ' empty.
        Dim isPhysical As Boolean = (DeptorInfo IsNot Nothing AndAlso OBVEVO.Data.BO.DeptorBO.IsPhysical(DeptorInfo))

        Dim FromName As String
        Select Case OBVEVO.Common.Settings.Instance.EnvelopeFrom
            Case 0
                FromName = GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(messagerFIO, padezh)
            Case 1
                ' A missing debtor gives an empty string. A name that contains a straight quote or
                ' guillemets skips declension and is used as written.
                If DeptorInfo Is Nothing OrElse deptorName.IndexOf(""""c) > -1 OrElse deptorName.IndexOf("«") > -1 OrElse deptorName.IndexOf("»") > -1 Then
                    FromName = deptorName
                Else
                    FromName = GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(deptorNameDeclension, padezh)
                End If
            Case 2
                FromName = String.Concat(GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(messagerFIO, padezh), " (", deptorName, ")")
            Case 3
                ' A physical debtor is declined as a person's full name. Any other debtor name is
                ' declined as plain text. Both use the requested case.
                FromName = String.Format("{0} ({1} {2} {3})",
                         If(isPhysical, GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(deptorNameDeclension, padezh), GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(deptorName, padezh)).ToString(),
                         messager.lastname, messager.firstname, messager.middlename)
            Case 4
                ' Case 4 takes the full title (short form off) and declines it. Case 5 below takes
                ' the abbreviation and leaves it undeclined. Either case falls back to the debtor
                ' name plus the manager name when the title is empty.
                Dim ap As String = GetManagerTitleAbbreviation(managerProcedureType, False)
                If String.IsNullOrEmpty(ap) Then
                    FromName = deptorName & " " & OBVEVO.Data.BO.ManagerBO.GetManagerName(operatorID, False)
                Else
                    FromName = String.Format("{0} {1} {2}",
                        GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(ap, padezh),
                        IIf(isPhysical, GARTARO.NameDeclension.Core.DeclensionUtils.GetShortName(deptorNameDeclension, padezh), deptorName).ToString(),
                        OBVEVO.Data.BO.ManagerBO.GetManagerName(operatorID, True, , True)
                    )
                End If
            Case 5
                Dim ap As String = GetManagerTitleAbbreviation(managerProcedureType, True)
                If String.IsNullOrEmpty(ap) Then
                    FromName = deptorName & " " & OBVEVO.Data.BO.ManagerBO.GetManagerName(operatorID, False)
                Else
                    FromName = String.Format("{0} {1} {2}",
                        ap,
                        If(isPhysical, GARTARO.NameDeclension.Core.DeclensionUtils.GetShortName(deptorNameDeclension, padezh), deptorName).ToString(),
                        OBVEVO.Data.BO.ManagerBO.GetManagerName(operatorID, True, , True)
                    )
                End If
            Case 6
                FromName = String.Format("АУ СРО {0} {1}",
                        messager.shortsro,
                        OBVEVO.Data.BO.ManagerBO.GetManagerName(operatorID, True, , True)
                    )
            Case Else
                FromName = Nothing
        End Select
        Return FromName
    End Function

    ''' <summary>
    ''' Reads managertitle from the procedure row. With retorShortForm True, the lowercased title is
    ''' searched for four words and the first hit returns its abbreviation; for example, "Конкурсный
    ''' управляющий" gives "К/У". A title with none of the words, or a call with retorShortForm
    ''' False, returns the title unchanged. A missing procedure row returns an empty string.
    ''' </summary>
    Public Function GetManagerTitleAbbreviation(ByVal managerProcedureType As Guid, Optional retorShortForm As Boolean = True) As String
        Dim fullTitle As String = String.Empty
        Dim ds = OBVEVO.Data.BO.ProcedureBO.GetById(managerProcedureType)

        If ds.Procedure.Count > 0 Then
            fullTitle = ds.Procedure(0).managertitle
            If retorShortForm Then
                Dim l = fullTitle.ToLower()
                If l.IndexOf("временный") > -1 Then Return "Вр/У"
                If l.IndexOf("конкурсный") > -1 Then Return "К/У"
                If l.IndexOf("внешний") > -1 Then Return "Вн/У"
                If l.IndexOf("финансовый") > -1 Then Return "Ф/У"
            End If
        End If

        Return fullTitle
    End Function

    Public Sub FillFromAddress(ByVal data As GALRIRIX.PrintEnvelope.Data,
            ByVal operatorID As Guid, ByVal managerProcedureType As Guid,
            ByVal fromAddr As AddressKind,
            Optional ByVal DeptorInfo As OBVEVO.Data.DeptorDS.DeptorRow = Nothing)
        ' As in BuildFromName, the manager row must exist, or Manager(0) throws.
        Dim messager As OBVEVO.Data.ManagerDS.ManagerRow = OBVEVO.Data.BO.ManagerBO.GetById(operatorID).Manager(0)

        If managerProcedureType = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.ExternalManagementNew) _
        OrElse managerProcedureType = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) _
        Then
            data.FromName = BuildFromName(operatorID, managerProcedureType, DeptorInfo,
                OBVEVO.Domain.Declension.Padezh.Nominative)

            ' The genitive field receives the nominative text, so each envelope triggers exactly
            ' two BuildFromName calls.
            data.FromNameGenitive = data.FromName

            data.FromNameDative = BuildFromName(operatorID, managerProcedureType, DeptorInfo,
                OBVEVO.Domain.Declension.Padezh.Dative)
        Else
            data.FromName = BuildFromName(operatorID, managerProcedureType, DeptorInfo,
                OBVEVO.Domain.Declension.Padezh.Nominative)
            data.FromNameGenitive = data.FromName

            data.FromNameDative = BuildFromName(operatorID, managerProcedureType, DeptorInfo,
                OBVEVO.Domain.Declension.Padezh.Dative)

        End If
        Dim FromIndex As String
        Dim addressLine As String
        addressLine = String.Empty
        FromIndex = String.Empty

        ' DefaultAddress becomes ReporterAddress when the structured correspondence address passes
        ' useCorrespAddressJson, and LegalAddress otherwise. Any other kind is used as given. A
        ' kind that has no Case leaves the address and index empty.
        Select Case If(fromAddr = AddressKind.DefaultAddress, If(useCorrespAddressJson(messager), AddressKind.ReporterAddress, AddressKind.LegalAddress), fromAddr)
            Case AddressKind.LegalAddress
                addressLine = JoinAddress(messager.a_region, String.Empty, messager.a_city, messager.a_address)
                FromIndex = messager.a_index
            Case AddressKind.HomeAddress
                addressLine = JoinAddress(messager.h_region, String.Empty, messager.h_city, messager.h_address)
                FromIndex = messager.h_index
            Case AddressKind.ReporterAddress
                If useCorrespAddressJson(messager) Then
                    ' The structured path takes subject, district and city from the JSON model. It
                    ' builds the street part with FormatAddress and takes the index straight from
                    ' the model.
                    Dim am As New OBVEVO.Domain.Address.AddressModel(messager.corresp_address_json)

                    addressLine = JoinAddress(am.субъект.text, am.район.text, am.город.text, FormatAddress(am))
                    FromIndex = am.индекс
                Else
                    ' The plain-text path uses c_address. It replaces that text with the service's
                    ' envelope form only when CheckNeedRequest asks for a request and the reply is
                    ' not empty.
                    addressLine = messager.c_address.Trim()

                    If Interop.Mimelio.MimelioClient.MimelioAddressRequest.CheckNeedRequest(addressLine, OBVEVO.Common.Settings.Instance.ANewPostAddressForm) Then
                        Dim cl As New Interop.Mimelio.MimelioClient.MimelioAddressRequest(
                        OBVEVO.Common.Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)

                        Dim am = cl.RequestAddressModel(addressLine)

                        Dim inv = cl.GetInverseAddressForEnvelope(am)

                        If Not String.IsNullOrEmpty(inv) Then addressLine = inv
                    End If

                    ' The new form expects the index at the end of the address, and the old form
                    ' expects it at the start. The six characters must convert to a number above
                    ' 99999. For example, an address ending in "123456" gives the index "123456"
                    ' under the new form.
                    If OBVEVO.Common.Settings.Instance.ANewPostAddressForm AndAlso OBVEVO.Common.Util.CIntX(Right(addressLine, 6), 0) > 99999 Then 'если индекс в конце адреса
                        FromIndex = Right(addressLine, 6)
                    ElseIf Not OBVEVO.Common.Settings.Instance.ANewPostAddressForm AndAlso OBVEVO.Common.Util.CIntX(Left(addressLine, 6), 0) > 99999 Then 'если индекс в начале адреса
                        FromIndex = Left(addressLine, 6)
                    Else
                        FromIndex = String.Empty
                    End If
                End If
        End Select

        ' getIndex takes the first run of six digits from the chosen index text, so an index with
        ' extra characters around it is reduced to those six digits.
        data.FromIndex = getIndex(FromIndex)
        data.FromAddr = addressLine
    End Sub

    ''' <summary>
    ''' Joins street, house, building and flat with ", ", skipping blank parts. For example, "ул.
    ''' Ленина", "5", "" and "12" give "ул. Ленина, 5, 12".
    ''' </summary>
    Private Function FormatAddress(ByVal am As OBVEVO.Domain.Address.AddressModel) As String
        Dim sb As New System.Text.StringBuilder

        Dim arr = {am.индекс,
            am.субъект.text,
            am.город.text,
            am.район.text,
            am.улица.text,
            am.дом,
            am.корпус,
            am.квартира}

        Dim trimChars = {" "c, ","c}

        ' The street is appended untrimmed. Without a street, the house value starts the text with
        ' no leading separator, because AppendToString adds ", " only when the builder is not
        ' empty.
        If Not String.IsNullOrEmpty(am.улица.text) Then sb.Append(am.улица.text)

        AppendToString(sb, trimChars, am.дом)
        AppendToString(sb, trimChars, am.корпус)
        AppendToString(sb, trimChars, am.квартира)

        ' This final Trim removes spaces or commas that the untrimmed street left at either end.
        Return sb.ToString().Trim(trimChars)
    End Function


    ''' <summary>
    ''' Skips values that are empty or consist only of trimChars characters. The separator is added
    ''' only when something precedes the value.
    ''' </summary>
    Private Sub AppendToString(sb As System.Text.StringBuilder, ByVal trimChars() As Char, ByVal DeptorInfo As String)
        If Not String.IsNullOrEmpty(DeptorInfo) Then
            Dim value As String = DeptorInfo.Trim(trimChars)

            If Not String.IsNullOrEmpty(value) Then
                If sb.Length > 0 Then sb.Append(", ")
                sb.Append(value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The JSON address is used only when it is present, its full text equals c_address after
    ''' trimming, and its full text is more than the street text. This keeps the structured parts
    ''' consistent with the stored plain address.
    ''' </summary>
    Private Function useCorrespAddressJson(ByVal manager As OBVEVO.Data.ManagerDS.ManagerRow) As Boolean
        If Not manager.Iscorresp_address_jsonNull() _
            AndAlso Not String.IsNullOrEmpty(manager.corresp_address_json) Then

            Dim am As New OBVEVO.Domain.Address.AddressModel(manager.corresp_address_json)
            Dim c_address As String = String.Empty
            If Not manager.Isc_addressNull() Then
                c_address = manager.c_address
            End If

            If c_address.Trim() = am.полныйАдрес.Trim() _
                AndAlso am.полныйАдрес.Trim() <> am.улица.text.Trim() Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The old form orders the parts as federalSubject, region, city, then street on a new line
    ''' after ", ". The new form reverses this: street, a line break, then city,
    ''' region and federalSubject. In VB, &lt;&gt; String.Empty also treats Nothing as empty.
    ''' </summary>
    Public Function JoinAddress(ByVal federalSubject As String, ByVal region As String, ByVal city As String, ByVal street As String) As String
        Dim sb As New System.Text.StringBuilder

        ' For example, the parts ("Тверская обл.", "", "Тверь", "ул. Ленина, 5") give "Тверская
        ' обл., Тверь, " then a line break and "ул. Ленина, 5" in the old form. The new form gives
        ' "ул. Ленина, 5", a line break, then "Тверь, Тверская обл.".
        If Not OBVEVO.Common.Settings.Instance.ANewPostAddressForm Then

            If federalSubject <> String.Empty Then
                ' federalSubject starting with "город " is dropped when city already contains it.
                ' For example, "город Москва" is not repeated after "город Москва".
                If Not federalSubject.ToLower.StartsWith("город ") Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(federalSubject)
                ElseIf String.IsNullOrEmpty(city) OrElse Not city.ToLower.Contains(federalSubject.ToLower.Trim()) Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(federalSubject)
                End If
            End If

            If Not String.IsNullOrEmpty(region) Then
                If sb.Length > 0 Then
                    sb.Append(", ")
                End If
                sb.Append(region)
            End If

            If city <> String.Empty Then
                If sb.Length > 0 Then
                    sb.Append(", ")
                End If
                sb.Append(city)
            End If
            If street <> String.Empty Then
                If sb.Length > 0 Then
                    sb.Append(", ")
                End If
                ' This is reached only after the separator, so the line break follows the comma.
                ' An address that has only a street gets neither.
                If sb.Length > 0 Then
                    sb.Append(vbCrLf)
                End If
                sb.Append(street)
            End If

        Else

            If street <> String.Empty Then
                If sb.Length > 0 Then
                    sb.Append(", ")
                End If
                sb.Append(street)
            End If
            If city <> String.Empty Then
                If sb.Length > 0 Then
                    sb.Append(vbCrLf)
                End If
                sb.Append(city)
            End If

            If Not String.IsNullOrEmpty(region) Then
                If sb.Length > 0 Then
                    sb.Append(", ")
                End If
                sb.Append(region)
            End If

            If federalSubject <> String.Empty Then
                ' The new form applies the same "город " de-duplication as the old form, but
                ' places the subject last.
                If Not federalSubject.ToLower.StartsWith("город ") Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append((federalSubject))
                ElseIf String.IsNullOrEmpty(city) OrElse Not city.ToLower.Contains(federalSubject.ToLower.Trim()) Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(federalSubject)
                End If
            End If

        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds the recipient from a contact row. A contact of the Company type gets its last, first
    ''' and middle name fields joined and put into the dative. Any other contact uses shortname, or
    ''' lastname when shortname is empty. The sender block comes from the debtor found by deptorId.
    ''' </summary>
    Public Function CreateFromContact(ByVal operatorID As Guid, ByVal managerProcedureType As Guid,
                                   ByVal debtorName As String, ByVal contact As OBVEVO.Data.ContactDS.ContactRow,
                                   ByVal fromAddr As AddressKind, ByVal deptorId As Guid) As GALRIRIX.PrintEnvelope.Data
        Dim res As New GALRIRIX.PrintEnvelope.Data

        Dim morph As New Склонятель

        Dim Deptor As OBVEVO.Data.DeptorDS.DeptorRow

        If contact.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Company) Then
            Dim fio = contact.lastname & " " & contact.firstname & " " & contact.middlename

            res.ToName = ConvertName(fio)
        Else
            If contact.IsshortnameNull() OrElse String.IsNullOrEmpty(contact.shortname) Then
                res.ToName = contact.lastname
            Else
                res.ToName = contact.shortname
            End If
        End If

        res.ToAddr = JoinAddress(contact.region1, String.Empty, contact.city, contact.a_address)
        res.ToIndex = contact.post_index

        ' The second address set is used as soon as any one of its four fields is filled. Only
        ' when all four are empty does the primary set stay.
        If String.IsNullOrEmpty(contact.post_index2) AndAlso String.IsNullOrEmpty(contact.region2) AndAlso String.IsNullOrEmpty(contact.city2) AndAlso String.IsNullOrEmpty(contact.a_address2) Then
            res.ToAddr = JoinAddress(contact.region1, String.Empty, contact.city, contact.a_address)
            res.ToIndex = contact.post_index
        Else
            res.ToAddr = JoinAddress(contact.region2, String.Empty, contact.city2, contact.a_address2)
            res.ToIndex = contact.post_index2
        End If

        ' Deptor(0) requires the debtor row to exist, or it throws.
        Deptor = OBVEVO.Data.BO.DeptorBO.GetById(deptorId).Deptor(0)

        FillFromAddress(res, operatorID, managerProcedureType, fromAddr, Deptor)

        Return res
    End Function

    ''' <summary>
    ''' The representative's name is put into the dative and the address is copied as stored.
    ''' ToIndex is left unset here.
    ''' </summary>
    Public Function CreateFromRepresentative(ByVal operatorID As Guid, ByVal managerProcedureType As Guid,
                             ByVal debtorName As String, ByVal representative As OBVEVO.Data.AssemblyRepresentativeDS.AssemblyRepresentativeRow,
                             ByVal fromAddr As AddressKind, ByVal deptorId As Guid) As GALRIRIX.PrintEnvelope.Data
        Dim res As New GALRIRIX.PrintEnvelope.Data
        res.ToName = ConvertName(representative.name)
        res.ToAddr = representative.address
        Dim Deptor As OBVEVO.Data.DeptorDS.DeptorRow
        Deptor = OBVEVO.Data.BO.DeptorBO.GetById(deptorId).Deptor(0)
        FillFromAddress(res, operatorID, managerProcedureType, fromAddr, Deptor)
        Return res
    End Function

    ''' <summary>
    ''' For example, "123456, г. Тверь, ул. Ленина" gives ToAddr "г. Тверь, ул. Ленина" and ToIndex
    ''' "123456".
    ''' </summary>
    Public Function CreateFromRawAddress(ByVal operatorID As Guid, ByVal managerProcedureType As Guid,
                                           ByVal debtorName As String, ByVal fio As String, ByVal address As String,
                                           ByVal fromAddr As AddressKind, ByVal deptorId As Guid) As GALRIRIX.PrintEnvelope.Data
        Dim res As New GALRIRIX.PrintEnvelope.Data
        res.ToName = ConvertName(fio)
        res.ToAddr = getAddress(address)
        res.ToIndex = getIndex(address)
        Dim Deptor As OBVEVO.Data.DeptorDS.DeptorRow
        Deptor = OBVEVO.Data.BO.DeptorBO.GetById(deptorId).Deptor(0)
        FillFromAddress(res, operatorID, managerProcedureType, fromAddr, Deptor)
        Return res
    End Function

    ''' <summary>
    ''' The recipient name stays undeclined when type_request is "13" and the document is "Запрос
    ''' должнику". needMoveToTop becomes True when the service is called but returns no full
    ''' address, or when no request is needed and the new form is on. In every other case it keeps
    ''' the caller's value.
    ''' </summary>
    Public Function CreateFromMailOut(ByVal operatorID As Guid, ByVal managerProcedureType As Guid,
                                           DeptorInfo As OBVEVO.Data.DeptorDS.DeptorRow, message As OBVEVO.Data.MailOutDS.MailOutRow,
                                           ByVal fromAddr As AddressKind, Optional ByRef needMoveToTop As Boolean = False) As GALRIRIX.PrintEnvelope.Data

        Dim res As New GALRIRIX.PrintEnvelope.Data
        If Not message.Istype_requestNull AndAlso message.type_request = CStr(13) AndAlso message.document_name.Equals("Запрос должнику") Then
            res.ToName = message.sender
        Else
            res.ToName = ConvertName(message.sender)
        End If
        res.ToAddr = message.sender_address

        If Interop.Mimelio.MimelioClient.MimelioAddressRequest.CheckNeedRequest(message.sender_address, OBVEVO.Common.Settings.Instance.ANewPostAddressForm) Then

            Dim cl As New Interop.Mimelio.MimelioClient.MimelioAddressRequest(
            OBVEVO.Common.Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)

            Dim ams = cl.RequestAddressModel(message.sender_address)

            If Not String.IsNullOrEmpty(ams.FullAddress) Then
                res.ToAddr = cl.GetInverseAddressForEnvelope(ams)
            Else
                needMoveToTop = True
            End If
        ElseIf OBVEVO.Common.Settings.Instance.ANewPostAddressForm Then
            needMoveToTop = True
        End If

        ' The index is read from the original sender_address, not from the rewritten ToAddr.
        res.ToIndex = getIndex(message.sender_address)
        res.Number = "исх. №" + message.mail_number
        res.Note = message.document_name

        FillFromAddress(res, operatorID, managerProcedureType, fromAddr, DeptorInfo)

        Return res
    End Function

    ''' <summary>
    ''' Shows a fixed warning that the index or part of the address could not be determined. parent
    ''' may be Nothing.
    ''' </summary>
    Public Sub ShowAddressWarning(Optional parent As IWin32Window = Nothing)
        OBVEVO.Common.Alert.Warning(parent, "Не удалось определить индекс и/или часть адреса. Печать может быть выполнена некорректно. Проверьте и скорректируйте адрес.")
    End Sub

    ''' <summary>
    ''' Builds the recipient from a debt row. The address is copied as stored and the index is the
    ''' first six-digit run in it.
    ''' </summary>
    Public Function CreateFromDebt(ByVal operatorID As Guid, ByVal managerProcedureType As Guid,
                           DeptorInfo As OBVEVO.Data.DeptorDS.DeptorRow, message As OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow,
                           ByVal fromAddr As AddressKind) As GALRIRIX.PrintEnvelope.Data
        Dim res As New GALRIRIX.PrintEnvelope.Data

        res.ToName = ConvertName(message.DebitorName)
        res.ToAddr = message.DebitorAddress
        res.ToIndex = getIndex(message.DebitorAddress)

        FillFromAddress(res, operatorID, managerProcedureType, fromAddr, DeptorInfo)

        Return res
    End Function

    ''' <summary>
    ''' Returns the first run of six digits anywhere in the text, or an empty string if there is
    ''' none. For example, "ул. Ленина 5, 123456" gives "123456", and "1234567" gives "123456".
    ''' </summary>
    Private Function getIndex(ByVal address As String) As String
        Return System.Text.RegularExpressions.Regex.Match(address, "\d{6}").Value
    End Function

    ''' <summary>
    ''' Removes only a leading index together with an optional comma and spaces. An index at the end
    ''' of the text stays in place.
    ''' </summary>
    Private Function getAddress(ByVal address As String) As String
        Dim zipFilter = New System.Text.RegularExpressions.Regex("^\d{6}\,?\s*")
        Return zipFilter.Replace(address, "")
    End Function

    ''' <summary>
    ''' Puts a recipient name into the dative case. When the analyser returns Nothing, the input is
    ''' returned unchanged.
    ''' </summary>
    Private Function ConvertName(ByVal address As String) As String
        Dim result As String = address

        Dim morpher As New Склонятель
        Dim сущ = morpher.Проанализировать(address)

        If сущ IsNot Nothing Then

            Dim isFio As Boolean = сущ.ЯвляетсяФИО
            ' The flag is True for any nonzero РодЧисло and is passed to GetFIOToPadezh as the
            ' gender argument.
            Dim манПол As Boolean = CInt(сущ.РодЧисло) <> 0
            Dim nameTranform As Boolean = False

            For Each item In GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.ExclusionKONames
                If Not String.IsNullOrEmpty(address) Then
                    ' The first exclusion entry that the text starts with wins. Replace swaps
                    ' every occurrence of its nominative form for the dative form, and
                    ' personal-name declension is then skipped.
                    If address.Equals(item.Nominative) OrElse address.StartsWith(item.Nominative) Then
                        result = address.Replace(item.Nominative, item.Dative)
                        nameTranform = True
                        Exit For
                    End If
                End If
            Next

            ' Each prefix includes a trailing space, so "ИПОТЕКА" does not match. A matching name
            ' is treated as an organisation and returned unchanged.
            If address.StartsWith("ИП ") OrElse address.StartsWith("ООО ") OrElse address.StartsWith("ПАО ") OrElse address.StartsWith("ОСП ") OrElse address.StartsWith("АО ") Then
                isFio = False
            End If

            If Not nameTranform Then
                result = If(isFio, GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(address, OBVEVO.Domain.Declension.Padezh.Dative, манПол), address)
            End If
        End If

        Return result
    End Function

End Module
End Namespace
