' Builds the text blocks of a printed envelope. Each public Create*Envelope method fills the
' recipient name, address and postal index from its own source row or strings, then passes the
' half-filled GALRIRIX.PrintEnvelope.Data to FillSenderEnvelope, which adds the sender. Sender
' names come from GetSenderName; Settings.Instance.EnvelopeFrom picks their format, and some
' formats use GetProcedureTitleShort. BuildAddressLine assembles sender and contact addresses, and
' Settings.Instance.ANewPostAddressForm sets the order of their parts. AddFIOIfExist puts
' recipient names into the dative, and GetIndex pulls a six-digit postal index out of free text.
Imports System.Text
Imports GARTARO.NameDeclension.Core
Imports Interop.Mimelio.MimelioClient
Imports Interop.Mimelio.MimelioClient.Model
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.Declension

Namespace ManagerProcedureForms
''' <summary>
''' Builds the sender and recipient parts of GALRIRIX.PrintEnvelope.Data. Every Create*Envelope
''' method fills the recipient first and then calls FillSenderEnvelope for the sender.
''' </summary>
Module EnvelopeBuilder

#Region "ПЕЧАТЬ КОНВертА"

   ''' <summary>
   ''' От кого
   ''' </summary>
   ''' <param name="managerGuid">Идентификатор управляющего</param>
   ''' <param name="procedureGuid">Идентификатор процедуры</param>
   ''' <returns>Строка "От кого" для конверта</returns>
   ''' <remarks></remarks>
   Public Function GetSenderName(ByVal managerGuid As Guid _
                            , ByVal procedureGuid As Guid _
                            , Optional ByVal debtor As DeptorDS.DeptorRow = Nothing _
                            , Optional ByVal declensionCase As Padezh = Padezh.Nominative _
      ) As String

      ' The manager must exist, because an empty Manager table makes index 0 throw.
      Dim managerRow = ManagerBO.GetById(managerGuid).Manager(0)

      Dim managerFio = ManagerDeclension.GetNameDeclension(managerRow)
      Dim debtorFio As DeclensionFIOInfo = Nothing
      Dim deptorName As String = String.Empty
      If debtor IsNot Nothing Then
         deptorName = debtor.fullname
         debtorFio = DebtorDeclension.GetNameDeclension(debtor, Nothing, Nothing)
      End If

      ' Without a debtor the sender is treated as non-physical, so later branches use the plain
      ' debtor name, which is then the empty string, instead of a declined form.
      Dim isPhisical As Boolean = debtor IsNot Nothing AndAlso DeptorBO.IsPhysical(debtor)

      ' Each setting value gives its own sender format, and an unlisted value returns Nothing. For
      ' example, PMODOLZHNIK gives the declined manager full name followed by the debtor name in
      ' parentheses.
      Select Case Settings.Instance.EnvelopeFrom

         Case Settings.EnvelopeFromEnum.PMO
            Return DeclensionUtils.GetFullName(managerFio, declensionCase)

         ' A missing debtor returns the empty string. A name holding straight or angle quotes is
         ' returned as stored instead of declined.
         Case Settings.EnvelopeFromEnum.DOLZHNIK
            ' Если кавычки то кавычки в инернет запросах заменяются на скобки
            If debtor Is Nothing OrElse deptorName.IndexOf(""""c) > -1 OrElse deptorName.IndexOf("«") > -1 OrElse deptorName.IndexOf("»") > -1 Then
               Return deptorName
            Else
               Return DeclensionUtils.GetFullName(debtorFio, declensionCase)
            End If

         Case Settings.EnvelopeFromEnum.PMODOLZHNIK
            Return DeclensionUtils.GetFullName(managerFio, declensionCase) & " (" & deptorName & ")"

         ' The debtor part is declined, by name parts for a physical person and as whole text
         ' otherwise. The manager's last, first and middle names are joined as stored, undeclined.
         Case Settings.EnvelopeFromEnum.PMODOLZHNIKFIO
            Return (
               If(isPhisical, DeclensionUtils.GetFullName(debtorFio, declensionCase), DeclensionUtils.GetTextToPadezh(deptorName, declensionCase))
            ).ToString & " (" & managerRow.lastname & " " & managerRow.firstname & " " & managerRow.middlename & ")"
         ' Gives the full manager title declined, then the debtor's short name (physical) or full
         ' name, then the manager name. When the procedure has no title, only the debtor name and
         ' the manager name are used, with different GetManagerName flags.
         Case Settings.EnvelopeFromEnum.PARTOPROC
            Dim relationName = GetProcedureTitleShort(procedureGuid, False)
            If String.IsNullOrEmpty(relationName) Then
               Return deptorName & " " & ManagerBO.GetManagerName(managerGuid, False, Nothing, False, Nothing)
            Else
               Return DeclensionUtils.GetTextToPadezh(relationName, declensionCase) & " " &
                      IIf(isPhisical, DeclensionUtils.GetShortName(debtorFio, declensionCase), deptorName).ToString &
                      " " & ManagerBO.GetManagerName(managerGuid, True, Nothing, True, Nothing)
            End If
         ' Same layout as PARTOPROC but with the abbreviated title, which is not declined, for
         ' example "К/У", then the debtor, then the manager.
         Case Settings.EnvelopeFromEnum.PROCOPART
            Dim relationName = GetProcedureTitleShort(procedureGuid, True)
            If String.IsNullOrEmpty(relationName) Then
               Return deptorName & " " & ManagerBO.GetManagerName(managerGuid, False, Nothing, False, Nothing)
            Else
               Return relationName & " " &
                      If(isPhisical, DeclensionUtils.GetShortName(debtorFio, declensionCase), deptorName).ToString &
                     " " & ManagerBO.GetManagerName(managerGuid, True, Nothing, True, Nothing)
            End If

         Case Settings.EnvelopeFromEnum.AU
            Return $"АУ СРО {managerRow.shortsro} {ManagerBO.GetManagerName(managerGuid, True, Nothing, True, Nothing)}"
         Case Else
            Return Nothing
      End Select
   End Function

   ''' <summary>
   ''' Возвращает наименование управляющего в процедуре (при необходимости сокращённое)
   ''' </summary>
   ''' <param name="procedureGuid">Идентификатор процедуры</param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Function GetProcedureTitleShort(ByVal procedureGuid As Guid, Optional shortForm As Boolean = True) As String
      Dim result As String = String.Empty
      Dim procedureData = ProcedureBO.GetById(procedureGuid, Nothing, Nothing)
      ' With no procedure row the result is the empty string, which sends GetSenderName to its
      ' no-title format.
      If procedureData.Procedure.Count > 0 Then
         result = procedureData.Procedure(0).managertitle
         ' Substrings are tested in order on the lower-cased title and the first match wins, so
         ' "Конкурсный управляющий" gives "К/У". A title that matches none is returned in full
         ' even when shortForm is True.
         If shortForm Then
            Dim title = result.ToLower
            If title.IndexOf("временный") > -1 Then
               Return "Вр/У"
            ElseIf title.IndexOf("конкурсный") > -1 Then
               Return "К/У"
            ElseIf title.IndexOf("внешний") > -1 Then
               Return "Вн/У"
            ElseIf title.IndexOf("финансовый") > -1 Then
               Return "Ф/У"
            End If
         End If
      End If
      Return result
   End Function

   ''' <summary>
   ''' От кого НОВОЕ
   ''' </summary>
   Public Sub FillSenderEnvelope(ByVal Data As GALRIRIX.PrintEnvelope.Data _
                         , ByVal managerGuid As Guid _
                         , ByVal procedureGuid As Guid _
                         , ByVal CurrentAddressType As AddressKind _
                         , Optional ByVal debtor As DeptorDS.DeptorRow = Nothing)
      ' pRow supplies every sender address, and the manager must exist or index 0 throws.
      Dim pRow = ManagerBO.GetById(managerGuid).Manager(0)

      If procedureGuid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew) OrElse
         procedureGuid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) Then
         Data.FromName = GetSenderName(managerGuid, procedureGuid, debtor, Padezh.Nominative)
         ' The genitive slot gets the nominative text; no genitive form is computed.
         Data.FromNameGenitive = Data.FromName
         Data.FromNameDative = GetSenderName(managerGuid, procedureGuid, debtor, Padezh.Dative)
      Else
         Data.FromName = GetSenderName(managerGuid, procedureGuid, debtor, Padezh.Nominative)
         Data.FromNameGenitive = Data.FromName
         Data.FromNameDative = GetSenderName(managerGuid, procedureGuid, debtor, Padezh.Dative)
      End If
      Dim tmp As String = String.Empty
      Dim strIndex As String = String.Empty
      ' DefaultAddress becomes the reporter address only when IsReporterAddress confirms the
      ' stored JSON matches c_address; otherwise the legal address is used.
      If CurrentAddressType = AddressKind.DefaultAddress Then
         CurrentAddressType = IIf(IsReporterAddress(pRow), AddressKind.ReporterAddress, AddressKind.LegalAddress)
      End If
      Select Case CurrentAddressType
         Case AddressKind.LegalAddress
            tmp = BuildAddressLine(pRow.a_region, String.Empty, pRow.a_city, pRow.a_address)
            strIndex = pRow.a_index
            Exit Select
         Case AddressKind.HomeAddress
            tmp = BuildAddressLine(pRow.h_region, String.Empty, pRow.h_city, pRow.h_address)
            strIndex = pRow.h_index
            Exit Select
         Case AddressKind.ReporterAddress
            If IsReporterAddress(pRow) Then
               ' The structured model supplies region, district and city, the street line built by
               ' GetAddress, and its own index.
               Dim address = New AddressModel(pRow.corresp_address_json)
               tmp = BuildAddressLine(address.субъект.text, address.район.text, address.город.text, GetAddress(address))
               strIndex = address.индекс
            Else
               ' Without a matching JSON model the free-text correspondence address is used. It is
               ' replaced by the reordered parsed form only when a request is needed and returns a
               ' non-empty result.
               tmp = pRow.c_address.Trim

               If MimelioAddressRequest.CheckNeedRequest(tmp, Settings.Instance.ANewPostAddressForm) Then
                  Dim request = New MimelioAddressRequest(Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)
                  Dim parsedAddress As MimelioAddress = request.RequestAddressModel(tmp)
                  Dim inverseAddress As String = request.GetInverseAddressForEnvelope(parsedAddress)
                  If Not String.IsNullOrEmpty(inverseAddress) Then
                     tmp = inverseAddress
                  End If
               End If

               ' In the new post form the index sits at the end of the text, in the old form at
               ' the start. It is accepted only when those six characters convert to a number
               ' above 99999. For example, "ул. Мира, 5, Тверь, 170000" in the new form and
               ' "170000, Тверь, ул. Мира, 5" in the old form both give "170000".
               If Settings.Instance.ANewPostAddressForm AndAlso Util.CIntX(Right(tmp, 6), 0) > 99999 Then
                  strIndex = Right(tmp, 6)
               Else
                  If Not Settings.Instance.ANewPostAddressForm AndAlso Util.CIntX(Left(tmp, 6), 0) > 99999 Then
                     strIndex = Left(tmp, 6)
                  Else
                     strIndex = String.Empty
                  End If
               End If
            End If
            Exit Select
         ' Any other address kind leaves FromAddr and FromIndex empty.
         Case Else
            Exit Select
      End Select
      ' GetIndex keeps only a six-digit run, so a short or non-numeric value ends as an empty
      ' string.
      Data.FromIndex = GetIndex(strIndex)
      Data.FromAddr = tmp

   End Sub

   ''' <summary>
   ''' Joins street, house, building and apartment with ", ", skipping empty parts. For example,
   ''' street "ул. Мира", house "5," and apartment " 12" give "ул. Мира, 5, 12".
   ''' </summary>
   Private Function GetAddress(address As AddressModel) As String

      Dim sb = New StringBuilder()

      Dim charsToTrim = {" "c, ","c}
      If Not String.IsNullOrEmpty(address.улица.text) Then
         sb.Append(address.улица.text)
      End If
      Append(sb, charsToTrim, address.дом)
      Append(sb, charsToTrim, address.корпус)
      Append(sb, charsToTrim, address.квартира)

      ' The street is appended untrimmed, so this final trim removes leading or trailing spaces
      ' and commas it leaves.
      Return sb.ToString.Trim(charsToTrim)

   End Function

   ''' <summary>
   ''' A piece that is empty, or becomes empty after trimming, adds nothing. The separator is
   ''' written only when text already precedes the piece.
   ''' </summary>
   Private Sub Append(ByVal sb As StringBuilder, ByVal trimChars() As Char, ByVal str As String)
      If Not String.IsNullOrEmpty(str) Then
         Dim subs = str.Trim(trimChars)
         If Not String.IsNullOrEmpty(subs) Then
            If sb.Length > 0 Then
               sb.Append(", ")
            End If
            sb.Append(subs)
         End If
      End If
   End Sub

   ''' <summary>
   ''' True only when the JSON is present, its full address equals c_address after trimming, and
   ''' that full address is more than the street text alone. A null c_address compares as empty.
   ''' </summary>
   Private Function IsReporterAddress(ByVal Document As ManagerDS.ManagerRow) As Boolean
      Dim reportAddr As AddressModel
      If Not Document.Iscorresp_address_jsonNull AndAlso Not String.IsNullOrEmpty(Document.corresp_address_json) Then
         reportAddr = New AddressModel(Document.corresp_address_json)
         Dim address = String.Empty
         If Not Document.Isc_addressNull() Then address = Document.c_address
         Return address.Trim = reportAddr.полныйАдрес.Trim AndAlso reportAddr.полныйАдрес.Trim <> reportAddr.улица.text.Trim
      Else
         Return False
      End If
   End Function

   ''' <summary>
   ''' The old form writes region, district and city, then the street on a new line. The new form
   ''' writes the street, then the city on a new line, then district and region. Empty parts are
   ''' skipped, and separators appear only between written parts.
   ''' </summary>
   Public Function BuildAddressLine(ByVal regionName As String, ByVal district As String, ByVal city As String, ByVal street As String) As String
      Dim tmpAddress = New StringBuilder
      If Not Settings.Instance.ANewPostAddressForm Then
         ' In VB, <> String.Empty also treats Nothing as empty, so null parts are skipped here.
         If regionName <> String.Empty Then
            ' A region beginning with "город " is dropped when the city already contains it,
            ' case-insensitively. For example, region "город Москва" with city "город Москва"
            ' leaves only the city.
            If Not regionName.ToLower().StartsWith("город ") Then
               If tmpAddress.Length > 0 Then tmpAddress.Append(", ")
               tmpAddress.Append(regionName)
            Else
               If String.IsNullOrEmpty(city) OrElse Not city.ToLower.Contains(regionName.ToLower.Trim()) Then
                  If tmpAddress.Length > 0 Then tmpAddress.Append(", ")
                  tmpAddress.Append(regionName)
               End If
            End If
         End If
         If Not String.IsNullOrEmpty(district) Then
            If tmpAddress.Length > 0 Then tmpAddress.Append(", ")
            tmpAddress.Append(district)
         End If
         If city <> String.Empty Then
            If tmpAddress.Length > 0 Then tmpAddress.Append(", ")
            tmpAddress.Append(city)
         End If
         If street <> String.Empty Then
            If tmpAddress.Length > 0 Then tmpAddress.Append(", ")
            ' The street comes after a comma and a line break, so region "Тверская обл", city
            ' "Тверь" and street "ул. Мира, 5" give "Тверская обл, Тверь, " then a new line, then
            ' "ул. Мира, 5".
            If tmpAddress.Length > 0 Then tmpAddress.Append(vbCrLf)
            tmpAddress.Append(street)
         End If
      Else
         If street <> String.Empty Then
            If tmpAddress.Length > 0 Then tmpAddress.Append(", ")
            tmpAddress.Append(street)
         End If
         If city <> String.Empty Then
            If tmpAddress.Length > 0 Then tmpAddress.Append(vbCrLf)
            tmpAddress.Append(city)
         End If
         If Not String.IsNullOrEmpty(district) Then
            If tmpAddress.Length > 0 Then tmpAddress.Append(", ")
            tmpAddress.Append(district)
         End If
         If regionName <> String.Empty Then
            If Not regionName.ToLower().StartsWith("город ") Then
               If tmpAddress.Length > 0 Then tmpAddress.Append(", ")
               tmpAddress.Append(regionName)
            Else
               If String.IsNullOrEmpty(city) OrElse Not city.ToLower.Contains(regionName.ToLower.Trim()) Then
                  If tmpAddress.Length > 0 Then tmpAddress.Append(", ")
                  tmpAddress.Append(regionName)
               End If
            End If
         End If
      End If
      Return tmpAddress.ToString
   End Function

   ''' <summary>
   ''' Кому: контакт
   ''' </summary>
   ''' <param name="managerGuid">Идентификатор управляющего</param>
   ''' <param name="MailOut">Данные контакта</param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Function CreateContactEnvelope(ByVal managerGuid As Guid _
                            , ByVal procedureGuid As Guid _
                            , ByVal title As String _
                            , ByVal MailOut As ContactDS.ContactRow _
                            , ByVal CurrentAddressType As AddressKind _
                            , ByVal DeptorGuid As Guid) As GALRIRIX.PrintEnvelope.Data
      Dim result As New GALRIRIX.PrintEnvelope.Data
      ' A person contact gets its last, first and middle names joined and declined to dative. Any
      ' other contact uses its short name as stored, falling back to lastname.
      If MailOut.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
         Dim name = MailOut.lastname & " " & MailOut.firstname & " " & MailOut.middlename
         result.ToName = AddFIOIfExist(name)
      Else
         If MailOut.IsshortnameNull() OrElse String.IsNullOrEmpty(MailOut.shortname) Then
            result.ToName = MailOut.lastname
         Else
            result.ToName = MailOut.shortname
         End If
      End If
      result.ToAddr = BuildAddressLine(MailOut.region1, String.Empty, MailOut.city, MailOut.a_address)
      result.ToIndex = MailOut.post_index
      ' The second address set replaces the first when any of its four fields is filled.
      If String.IsNullOrEmpty(MailOut.post_index2) AndAlso String.IsNullOrEmpty(MailOut.region2) AndAlso String.IsNullOrEmpty(MailOut.city2) AndAlso String.IsNullOrEmpty(MailOut.a_address2) Then
         result.ToAddr = BuildAddressLine(MailOut.region1, String.Empty, MailOut.city, MailOut.a_address)
         result.ToIndex = MailOut.post_index
      Else
         result.ToAddr = BuildAddressLine(MailOut.region2, String.Empty, MailOut.city2, MailOut.a_address2)
         result.ToIndex = MailOut.post_index2
      End If
      ' The debtor must exist; it feeds the debtor-based sender formats.
      Dim deptor = DeptorBO.GetById(DeptorGuid).Deptor(0)
      FillSenderEnvelope(result, managerGuid, procedureGuid, CurrentAddressType, deptor)

      Return result
   End Function
   Public Function CreateRepresentativeEnvelope(ByVal managerGuid As Guid _
                            , ByVal procedureGuid As Guid _
                            , ByVal title As String _
                            , ByVal MailOut As AssemblyRepresentativeDS.AssemblyRepresentativeRow _
                            , ByVal CurrentAddressType As AddressKind _
                            , ByVal DeptorGuid As Guid) As GALRIRIX.PrintEnvelope.Data
      ' The name is declined to dative, and the address is copied as stored.
      Dim result = New GALRIRIX.PrintEnvelope.Data With {.ToName = AddFIOIfExist(MailOut.name),
                                                .ToAddr = MailOut.address}
      Dim deptor = DeptorBO.GetById(DeptorGuid).Deptor(0)
      FillSenderEnvelope(result, managerGuid, procedureGuid, CurrentAddressType, deptor)

      Return result
   End Function

   Public Function CreateAddresseeEnvelope(ByVal managerGuid As Guid _
                                 , ByVal procedureGuid As Guid _
                                 , ByVal title As String _
                                 , ByVal Name As String _
                                 , ByVal Address As String _
                                 , ByVal CurrentAddressType As AddressKind _
                                 , ByVal DeptorGuid As Guid) As GALRIRIX.PrintEnvelope.Data
      ' Address is split in two. GetIndex takes the first six-digit run, and GetAddress strips a
      ' leading index with its optional comma and spaces. For example, "170000, Тверь, ул. Мира,
      ' 5" gives index "170000" and address "Тверь, ул. Мира, 5".
      Dim result = New GALRIRIX.PrintEnvelope.Data With {.ToName = AddFIOIfExist(Name), .ToAddr = GetAddress(Address), .ToIndex = GetIndex(Address)}
      Dim deptor = DeptorBO.GetById(DeptorGuid).Deptor(0)
      FillSenderEnvelope(result, managerGuid, procedureGuid, CurrentAddressType, deptor)

      Return result
   End Function

   ''' <summary>
   ''' Кому: конкурсный управляющий
   ''' </summary>
   ''' <param name="managerGuid">Идентификатор управляющего</param>
   ''' <param name="procedureGuid">Идентификатор процедуры</param>
   ''' <param name="MailOut">Данные сопроводительного документа</param>
   ''' <returns>строка "Кому"для конверта</returns>
   ''' <remarks></remarks>
   Public Function CreateMailOutEnvelope(ByVal managerGuid As Guid _
                             , ByVal procedureGuid As Guid _
                             , ByVal deptor As DeptorDS.DeptorRow _
                             , ByVal MailOut As MailOutDS.MailOutRow _
                             , ByVal CurrentAddressType As AddressKind _
                             , Optional ByRef SetFocus As Boolean = False) As GALRIRIX.PrintEnvelope.Data
      Dim result As New GALRIRIX.PrintEnvelope.Data

      ' A mail-out with type_request "13" named "Запрос друга" keeps the sender name undeclined;
      ' every other one goes through AddFIOIfExist.
      If Not MailOut.Istype_requestNull AndAlso MailOut.type_request = CStr(13) AndAlso MailOut.document_name.Equals("Запрос должнику") Then
         result.ToName = MailOut.sender
      Else
         result.ToName = AddFIOIfExist(MailOut.sender)
      End If

      result.ToAddr = MailOut.sender_address

      ' SetFocus is a ByRef flag for the caller. It turns True when a parsed address comes back
      ' without FullAddress, or when no request is needed but the new post form is on. A
      ' successful parse replaces ToAddr with the reordered address.
      If MimelioAddressRequest.CheckNeedRequest(MailOut.sender_address, Settings.Instance.ANewPostAddressForm) Then
         Dim request = New MimelioAddressRequest(Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)
         Dim parsedAddress As MimelioAddress = request.RequestAddressModel(MailOut.sender_address)

         If Not String.IsNullOrEmpty(parsedAddress.FullAddress) Then
            Dim inverseAddress As String = request.GetInverseAddressForEnvelope(parsedAddress)
            result.ToAddr = inverseAddress
         Else
            SetFocus = True
         End If
      ElseIf Settings.Instance.ANewPostAddressForm Then
         SetFocus = True
      End If

      ' The index is read from the original sender_address, not from a replaced ToAddr.
      result.ToIndex = GetIndex(MailOut.sender_address)
      result.Number = "исх. №" & MailOut.mail_number
      result.Note = MailOut.document_name

      FillSenderEnvelope(result, managerGuid, procedureGuid, CurrentAddressType, deptor)

      Return result
   End Function

   Public Sub ShowAddressWarning(Optional ByVal owner As IWin32Window = Nothing)
      Alert.Warning(owner, "Не удалось определить индекс и/или часть адреса. Печать может быть выполнена некорректно. Проверьте и скорректируйте адрес.")
   End Sub
   ''' <summary>
   ''' Кому: дебитор должника
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Function CreateDebtorEnvelope(ByVal managerGuid As Guid _
                             , ByVal procedureGuid As Guid _
                             , ByVal deptor As DeptorDS.DeptorRow _
                             , ByVal MailOut As DeptorsDebtDS.DeptorsDebtRow _
                             , ByVal CurrentAddressType As AddressKind) As GALRIRIX.PrintEnvelope.Data
      Dim result As New GALRIRIX.PrintEnvelope.Data
      result.ToName = AddFIOIfExist(MailOut.DebitorName)
      result.ToAddr = MailOut.DebitorAddress
      result.ToIndex = GetIndex(MailOut.DebitorAddress)

      FillSenderEnvelope(result, managerGuid, procedureGuid, CurrentAddressType, deptor)

      Return result
   End Function


   Private Function GetIndex(ByVal AddrStr As String) As String
      ' Returns the first run of six digits anywhere in the text, or an empty string when there is
      ' none.
      Return System.Text.RegularExpressions.Regex.Match(AddrStr, "\d{6}").Value
   End Function

   Private Function GetAddress(ByVal AddrStr As String) As String
      Dim pattern As New System.Text.RegularExpressions.Regex("^\d{6}\,?\s*")
      Return pattern.Replace(AddrStr, "")
   End Function

   ''' <summary>
   ''' Returns the dative form of a person's name. The input comes back unchanged when the analyzer
   ''' returns Nothing or the text is not taken for a name.
   ''' </summary>
   Private Function AddFIOIfExist(ByVal FIO As String) As String
      Dim result As String = FIO
      Dim Name = (New Slepov.Russian.Morpher.Склонятель).Проанализировать(FIO)
      If Name IsNot Nothing Then
         Dim IsFIO As Boolean = Name.ЯвляетсяФИО
         ' Any non-zero РодЧисло is passed on as the female flag.
         Dim IsFemale As Boolean = Name.РодЧисло <> 0
         Dim IsExclusion As Boolean = False
         ' The first exclusion entry whose nominative starts the text wins: its nominative is
         ' replaced by its dative, and normal declension is skipped.
         For Each item In MorpherDeclension.ExclusionWordsName.ExclusionKONames() 'Жесткий костыль
            If Not String.IsNullOrEmpty(FIO) AndAlso
             (FIO.Equals(item.Nominative) OrElse FIO.StartsWith(item.Nominative)) Then
               result = FIO.Replace(item.Nominative, item.Dative)
               IsExclusion = True
               Exit For
            End If
         Next
         ' Text with these legal-form prefixes is never declined as a name, even if the analyzer
         ' marked it as one.
         If FIO.StartsWith("ИП ") OrElse FIO.StartsWith("ООО ") OrElse FIO.StartsWith("ПАО ") OrElse FIO.StartsWith("ОСП ") OrElse FIO.StartsWith("АО ") Then
            IsFIO = False
         End If

         If Not IsExclusion Then
            result = If(IsFIO, MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(FIO, Padezh.Dative, IsFemale), FIO)
         End If


      End If

      Return result
   End Function

#End Region

End Module
End Namespace
