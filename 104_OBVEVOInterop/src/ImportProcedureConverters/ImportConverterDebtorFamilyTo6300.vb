' Migrates one debtor's imported XML document from the 6.2.0 layout to 6.3.0 in place. It first
' reads the debtor's id, sex and name from the Deptor element, then parses the JSON text in
' Deptor/json. In that JSON, dependents' text labels become integer codes. Each entry of the
' spouses array becomes a DebtorFamily dataset row, written back as XML under a new
' DebtorFamilyRows element. The spouses property is then dropped and the modified JSON is stored
' back into the same node; all helpers are shared and keep no state between calls.
Namespace OBVEVO.Interop.ImportProcedureConverters
    ''' <summary>
    ''' Конвертация данных (модели DebtorFamilyDS) вкладки "Внешняя информация" карточки должника.
    ''' Структура версии 6.3.0
    ''' </summary>
    Friend Class ImportConverterDebtorFamilyTo6300

        ''' <summary>
        ''' Property names looked up in the JSON object stored in Deptor/json; the spouses property
        ''' is removed once it has been turned into rows.
        ''' </summary>
        Private Const DEPENDENTS_PROP As String = "dependents"

        Private Const DEPENDENT_LIVING_WAGE_TYPE As String = "livingWageType"

        Private Const DEPENDENT_NOTIFICATION_REACH_AGE As String = "notificationReachAge"

        Private Const SPOUSES_PROP As String = "spouses"

        ''' <summary>
        ''' The document is changed in place and nothing is returned, so callers read the result
        ''' from the same XmlDocument they passed.
        ''' </summary>
        Public Shared Sub Convert(xmlDoc As Xml.XmlDocument)
            ConvertDebtorJson(xmlDoc)
        End Sub

        Private Shared Sub ConvertDebtorJson(xml As Xml.XmlDocument)

            'Данные о должнике, используются при создании строки в таблице DebtorFamily БД FEDRESURS
            Dim debtorRow As To6300.Models.DebtorRow6200 = GetDebtorData(xml)

            ' Debtor data is read before this check, so a deptor_id that is not Guid text throws
            ' even when there is no JSON to convert.
            Dim jsonNd As Xml.XmlNode = xml.SelectSingleNode("//Deptor/json")
            If jsonNd Is Nothing Then Return

            Dim json = jsonNd?.InnerText?.Trim

            ' Whitespace-only text trims to empty and ends the conversion here too, so no
            ' DebtorFamilyRows element is added in that case.
            If String.IsNullOrEmpty(json) Then Return

            ' Loading into a JObject keeps every property, so properties this class does not touch
            ' are carried through to the reserialized text.
            Dim jsonObj As Newtonsoft.Json.Linq.JObject =
                Newtonsoft.Json.JsonConvert.DeserializeObject(Of Newtonsoft.Json.Linq.JObject)(json)

            ' Dependents are rewritten inside the JObject before it is serialized at the end, and
            ' spouses must be read before the spouses property is removed below.
            ConvertDependents(jsonObj)
            'Кроме конвертации, тут сериализуется/десериализуется JSON
            ConvertSpouses(xml, debtorRow, jsonObj)

            'Нужно стереть устаревшие свойства в json
            jsonObj.Remove(SPOUSES_PROP)

            ' Default serializer settings write the JSON without indentation.
            json = Newtonsoft.Json.JsonConvert.SerializeObject(jsonObj)
            jsonNd.InnerText = json

        End Sub

        ''' <summary>
        ''' Collects the debtor fields each spouse row needs: DebtorId becomes the row's debtor_id,
        ''' and Sex is inverted to give the spouse's sex. Missing nodes leave the defaults
        ''' Guid.Empty, False and Nothing.
        ''' </summary>
        Private Shared Function GetDebtorData(xml As Xml.XmlDocument) As To6300.Models.DebtorRow6200

            Dim debtorRow = New To6300.Models.DebtorRow6200

            Dim idNd = xml.SelectSingleNode("//Deptor/deptor_id")
            ' New Guid throws FormatException when the text is not a Guid, which aborts the whole
            ' conversion.
            If idNd IsNot Nothing Then debtorRow.DebtorId = New Guid(idNd.InnerText?.Trim)

            Dim sexNd = xml.SelectSingleNode("//Deptor/sex")
            ' Only True or False in any letter case parse; other text such as 1 fails and leaves
            ' Sex as False.
            If sexNd IsNot Nothing Then Boolean.TryParse(sexNd.InnerText?.Trim, debtorRow.Sex)

            debtorRow.Name = xml.SelectSingleNode("//Deptor/name")?.InnerText?.Trim

            Return debtorRow
        End Function

        Private Shared Sub ConvertDependents(jsonObj As Newtonsoft.Json.Linq.JObject)

            ' An absent property ends here, and a property that is present but not an array is
            ' left unchanged by the TryCast check below.
            Dim depArr As Newtonsoft.Json.Linq.JToken = jsonObj(DEPENDENTS_PROP)
            If depArr Is Nothing Then Return

            Dim dependents As Newtonsoft.Json.Linq.JArray = TryCast(jsonObj(DEPENDENTS_PROP), Newtonsoft.Json.Linq.JArray)
            If dependents Is Nothing Then Return

            For Each dependent In dependents
                ' Each known label is replaced by its integer code, e.g. половина becomes 1.
                ' Unlisted values, nulls and values that are already numeric (0 reads back as the
                ' string 0) match no case and stay as they were, so running the conversion twice
                ' does not change them again.
                Select Case dependent(DEPENDENT_LIVING_WAGE_TYPE)?.ToObject(Of String)
                    Case "полный"
                        dependent(DEPENDENT_LIVING_WAGE_TYPE) = 0
                    Case "половина"
                        dependent(DEPENDENT_LIVING_WAGE_TYPE) = 1
                    Case "не_выплачивается"
                        dependent(DEPENDENT_LIVING_WAGE_TYPE) = 2
                End Select

                ' Same pattern for the age notification setting: noNotify 0, age18 1, age23 2.
                Select Case dependent(DEPENDENT_NOTIFICATION_REACH_AGE)?.ToObject(Of String)
                    Case "noNotify"
                        dependent(DEPENDENT_NOTIFICATION_REACH_AGE) = 0
                    Case "age18"
                        dependent(DEPENDENT_NOTIFICATION_REACH_AGE) = 1
                    Case "age23"
                        dependent(DEPENDENT_NOTIFICATION_REACH_AGE) = 2
                End Select

            Next

        End Sub

        ''' <summary>
        ''' Writes one element named after the DebtorFamily table per row, inside a DebtorFamilyRows
        ''' element appended to the document's first child node.
        ''' </summary>
        Private Shared Sub ConvertSpouses(xml As Xml.XmlDocument, debtorRow As To6300.Models.DebtorRow6200, jsonObj As Newtonsoft.Json.Linq.JObject)

            Dim dfDataSet = GetSpouses(debtorRow, jsonObj)
            Dim debtorFamilyRowsNd = xml.CreateElement("DebtorFamilyRows")
            ' The container is appended even when there are no spouses, so the output then holds
            ' an empty DebtorFamilyRows element.
            xml.FirstChild.AppendChild(debtorFamilyRowsNd)

            Dim columns = dfDataSet.DebtorFamily.Columns

            For Each dfRow In dfDataSet.DebtorFamily

                Dim rowNd = xml.CreateElement(dfDataSet.DebtorFamily.TableName)

                For Each column As DataColumn In columns
                    ' Columns whose value prints as empty, including DBNull, get no child element,
                    ' so an absent child stands for a null or empty column. Other values use
                    ' ToString; for example, a Boolean column is written as True or False.
                    If Not String.IsNullOrEmpty(dfRow(column).ToString) Then
                        Dim colNd = xml.CreateElement(column.ColumnName)
                        colNd.InnerText = dfRow(column).ToString
                        rowNd.AppendChild(colNd)
                    End If
                Next

                debtorFamilyRowsNd.AppendChild(rowNd)
            Next

        End Sub

        ''' <summary>
        ''' Получение данных для одного супруга и вложение их в таблицу, соотв. модели.
        ''' </summary>
        Private Shared Function GetSpouses(debtorRow As To6300.Models.DebtorRow6200, jsonObj As Newtonsoft.Json.Linq.JObject) As Global.GARTARO.Debtor.Main.DebtorFamily.DataSets.DebtorFamilyDS

            Dim dfDataSet = New Global.GARTARO.Debtor.Main.DebtorFamily.DataSets.DebtorFamilyDS

            ' Without a spouses property the dataset comes back with an empty DebtorFamily table;
            ' otherwise each array item becomes one row, in array order.
            If jsonObj.ContainsKey(SPOUSES_PROP) Then
                Dim spouses = jsonObj(SPOUSES_PROP).ToObject(Of To6300.Models.Spouse6200())
                For Each spouse As To6300.Models.Spouse6200 In spouses
                    Dim dfRow = dfDataSet.DebtorFamily.NewDebtorFamilyRow
                    MapFromSpouse6200(debtorRow, spouse, dfRow)
                    dfDataSet.DebtorFamily.AddDebtorFamilyRow(dfRow)
                Next
                Return dfDataSet
            Else
                Return dfDataSet
            End If

        End Function

        'ViewEntities приведен к старой структуре, непонятно, откуда брать заполненные поля в 6300
        Private Shared Sub MapFromSpouse6200(debtorRow As To6300.Models.DebtorRow6200,
                                             spouse6200 As To6300.Models.Spouse6200,
                                             row As Global.GARTARO.Debtor.Main.DebtorFamily.DataSets.DebtorFamilyDS.DebtorFamilyRow)

            ' A fresh id is made on every call, so importing the same spouse twice yields two
            ' distinct rows; the id held in the spouse JSON is not used.
            row.id = Guid.NewGuid
            ' Guid.Empty when the source document had no deptor_id.
            row.debtor_id = debtorRow.DebtorId

            'ViewEntity View.DebtorFamily.Fio.Lastname
            'FEDRESURS.DebtorFamily.lastname
            row.lastname = spouse6200.LastName

            'ViewEntity View.DebtorFamily.Fio.Name
            'FEDRESURS.DebtorFamily.firstname
            row.firstname = spouse6200.FirstName

            'ViewEntity View.DebtorFamily.Fio.Patronymic
            'FEDRESURS.DebtorFamily.middlename
            row.middlename = spouse6200.MiddleName

            'Sex - TextHelper.SexText(row.sex)
            'ViewEntity View.DebtorFamily.Fio.Sex
            'FEDRESURS.DebtorFamily.sex
            row.sex = Not debtorRow.Sex

            'ViewEntity View.DebtorFamily.Snils
            'FEDRESURS.DebtorFamily.snils
            row.snils = UnMaskSnils(spouse6200.SNILS)

            'ViewEntity View.DebtorFamily.AddressPostIndex
            'FEDRESURS.DebtorFamily.post_index
            'ViewEntity View.DebtorFamily.AddressRegion
            'FEDRESURS.DebtorFamily.region
            'ViewEntity View.DebtorFamily.AddressRegionCode
            'FEDRESURS.DebtorFamily.region_id
            'ViewEntity View.DebtorFamily.AddressCity
            'FEDRESURS.DebtorFamily.city
            'ViewEntity View.DebtorFamily.AddressEntry
            'FEDRESURS.DebtorFamily.a_address
            If spouse6200.Address IsNot Nothing Then

                ' Address fields are copied only when the address object exists; otherwise these
                ' columns keep their initial values from NewDebtorFamilyRow.
                row.post_index = spouse6200.Address.PostIndex

                row.region = spouse6200.Address.Region

                ' A missing region code is stored as DBNull rather than 0.
                If spouse6200.Address.RegionCode.HasValue Then
                    row.region_id = spouse6200.Address.RegionCode
                Else
                    row.Setregion_idNull()
                End If

                row.city = spouse6200.Address.City

                row.a_address = spouse6200.Address.AAddress

            End If

            ' ViewEntity View.DebtorFamily.PassportSeries
            ' FEDRESURS.DebtorFamily.passport_serial
            ' ViewEntity View.DebtorFamily.PassportNumber
            ' FEDRESURS.DebtorFamily.passport_number
            ' ViewEntity View.DebtorFamily.PassportGiven
            ' FEDRESURS.DebtorFamily.passport_given_by
            ' ViewEntity View.DebtorFamily.PassportCode
            ' FEDRESURS.DebtorFamily.passport_given_code
            ' ViewEntity View.DebtorFamily.PassportDate
            ' FEDRESURS.DebtorFamily.passport_given_date
            If spouse6200.Passport IsNot Nothing Then

                row.passport_serial = spouse6200.Passport.Series
                row.passport_number = spouse6200.Passport.Number
                row.passport_given_by = spouse6200.Passport.Given
                row.passport_given_code = spouse6200.Passport.Code

                ' The date column is nulled first, so an empty or unparseable passport date leaves
                ' DBNull.
                row.Setpassport_given_dateNull()
                If GetDateFromString(spouse6200.Passport.Date).HasValue Then
                    row.passport_given_date = GetDateFromString(spouse6200.Passport.Date).Value
                End If

            End If

            'ViewEntity View.DebtorFamily.BirthDate
            'FEDRESURS.DebtorFamily.birth_date
            row.Setbirth_dateNull()
            ' birth_date was nulled just above and is overwritten only when the text parses.
            If GetDateFromString(spouse6200.BirthDate).HasValue Then
                row.birth_date = GetDateFromString(spouse6200.BirthDate).Value
            End If

            'ViewEntity View.DebtorFamily.BirthPlace
            'FEDRESURS.DebtorFamily.birth_place
            row.birth_place = spouse6200.BirthPlace

            'ViewEntity View.DebtorFamily.Certificates - серриализуется json, десериализуется из json
            'FEDRESURS.DebtorFamily.certificates_json
            'ViewEntity View.DebtorFamily.MarriageContracts - серриализуется json, десериализуется из json
            'FEDRESURS.DebtorFamily.marriage_contracts_json

            Dim certificates = New Dictionary(Of Domain.PassportDocument.CertificateType, Domain.PassportDocument.CertificateInfo)
            ' Without a marriage object, no marriage or divorce certificate and no contract are
            ' produced, even if the top-level certificate fields are filled.
            If spouse6200.Marriage IsNot Nothing Then

                Dim marriage6200 = spouse6200.Marriage
                Dim marriageDate = GetDateFromString(marriage6200.DateOfMarriage)
                Dim divoceDate = GetDateFromString(marriage6200.DateOfDivorce)

                ' True when serial or number is non-empty, or when the issuer is filled; for
                ' example, only a number 123 with no dates still yields a marriage certificate
                ' whose Date is Nothing.
                Dim hasMarriageCertificate As Boolean =
                    Not (String.IsNullOrEmpty(spouse6200.CertificateSerial) AndAlso
                         String.IsNullOrEmpty(spouse6200.CertificateNumber)) _
                    OrElse
                    Not String.IsNullOrEmpty(spouse6200.CertificateIssued)

                ' A parseable divorce date takes precedence: the shared certificate fields then
                ' describe the divorce and no marriage certificate is added, so the Divorce and
                ' Marriage keys never both appear.
                If divoceDate.HasValue Then
                    Dim cerDivorce = New Domain.PassportDocument.CertificateInfo(Domain.PassportDocument.CertificateType.Divorce)
                    cerDivorce.Date = divoceDate
                    cerDivorce.Serial = spouse6200.CertificateSerial
                    cerDivorce.Number = spouse6200.CertificateNumber
                    cerDivorce.GivenBy = spouse6200.CertificateIssued
                    row.relationship = Domain.PublicLegalEntity.Relationship.FormerSpouse
                    certificates.Add(Domain.PassportDocument.CertificateType.Divorce, cerDivorce)
                ElseIf marriageDate.HasValue OrElse hasMarriageCertificate Then
                    Dim cerMarriage = New Domain.PassportDocument.CertificateInfo(Domain.PassportDocument.CertificateType.Marriage)
                    cerMarriage.Date = marriageDate
                    cerMarriage.Serial = spouse6200.CertificateSerial
                    cerMarriage.Number = spouse6200.CertificateNumber
                    cerMarriage.GivenBy = spouse6200.CertificateIssued
                    certificates.Add(Domain.PassportDocument.CertificateType.Marriage, cerMarriage)
                End If


                ' The contract list holds a single entry; without a contract,
                ' marriage_contracts_json is not assigned here.
                If IsMarriageContractExist(marriage6200) Then
                    Dim marriageContract = New Domain.DebtorFamily.MarriageContract()
                    marriageContract.Name = marriage6200.ContractName
                    marriageContract.Number = marriage6200.ContractNumber
                    ' An unparseable contract date becomes Nothing while the name and number are
                    ' still kept.
                    marriageContract.Date = GetDateFromString(marriage6200.ContractDate)
                    Dim marriageContracts = New List(Of Domain.DebtorFamily.MarriageContract)
                    marriageContracts.Add(marriageContract)
                    row.marriage_contracts_json = Newtonsoft.Json.JsonConvert.SerializeObject(marriageContracts)
                End If

            End If

            'previous
            Dim prevPersonsData = New List(Of Domain.DebtorFamily.PrevPersonData)
            ' PreviousFio starts as an empty list, but an explicit JSON null sets it to Nothing,
            ' hence the check; an empty history still serializes as an empty array.
            If spouse6200.PreviousFio IsNot Nothing Then
                For Each fioh In spouse6200.PreviousFio
                    Dim prevData = New Domain.DebtorFamily.PrevPersonData()
                    prevData.LastName = fioh.LastName
                    prevData.FirstName = fioh.FirstName
                    prevData.MiddleName = fioh.MiddleName
                    prevPersonsData.Add(prevData)
                Next
            End If
            ' ViewEntity View.DebtorFamily.PreviousData - серриализуется json, десериализуется из json
            ' FEDRESURS.DebtorFamily.previous_data_json
            row.previous_data_json = Newtonsoft.Json.JsonConvert.SerializeObject(prevPersonsData)

            'Данные о смертиметятся в виде сертификата в Certificates
            If IsSpouseHasDeathCertificate(spouse6200) Then
                ' Name is assigned only for non-blank document text; the other death fields are
                ' copied as they are.
                Dim cerDeath = New Domain.PassportDocument.CertificateInfo(Domain.PassportDocument.CertificateType.DeathSpouse)
                cerDeath.Date = spouse6200.DeathDataEntry.DeathDate
                If Not String.IsNullOrWhiteSpace(spouse6200.DeathDataEntry.Document) Then
                    cerDeath.Name = spouse6200.DeathDataEntry.Document
                End If
                cerDeath.Serial = spouse6200.DeathDataEntry.Series
                cerDeath.Number = spouse6200.DeathDataEntry.Number
                cerDeath.GivenBy = spouse6200.DeathDataEntry.Given
                ' The dictionary is new for each spouse and this key is added at most once, so Add
                ' cannot collide.
                certificates.Add(Domain.PassportDocument.CertificateType.DeathSpouse, cerDeath)
            End If
            ' certificates_json is written for every spouse, even when the dictionary is empty.
            row.certificates_json = Global.GARTARO.Debtor.Main.DebtorFamily.Data.DebtorFamilyDAO.SerializeCertificates(certificates)

            'Родственные отношения всегда нужно ставить бывшую супругу (Divorced)
            'таким образом в запросе можно отделить их от текущего супруга (Married)
            row.relationship = Domain.PublicLegalEntity.Relationship.Divorced
        End Sub

        Private Shared Function UnMaskSnils(maskedSnils As String) As String
            ' Nothing is passed through because Regex.Replace throws on a null input; an empty
            ' string comes back empty.
            If Equals(maskedSnils, Nothing) Then Return maskedSnils
            ' Every non-digit is stripped, e.g. 123-456-789 01 becomes 12345678901.
            Return System.Text.RegularExpressions.Regex.Replace(maskedSnils, "[^\d]", "")
        End Function

        ''' <summary>
        ''' Date.TryParse uses the current culture's rules, so whether a given date text parses
        ''' depends on the thread's culture; empty or unparseable text returns Nothing.
        ''' </summary>
        Private Shared Function GetDateFromString(dateStr As String) As Date?
            Dim d As Date = Date.MinValue
            If (Not String.IsNullOrEmpty(dateStr)) AndAlso Date.TryParse(dateStr, d) Then
                Return d
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns True when the number or name holds non-whitespace text, or when the date does.
        ''' ExistContract is not read, so a contract name alone still counts.
        ''' </summary>
        Private Shared Function IsMarriageContractExist(marriage6200 As To6300.Models.Marriage6200) As Boolean
            If marriage6200 Is Nothing Then Return False

            If (Not (String.IsNullOrWhiteSpace(marriage6200.ContractNumber) AndAlso
                     String.IsNullOrWhiteSpace(marriage6200.ContractName))) _
                OrElse
               (Not (String.IsNullOrWhiteSpace(marriage6200.ContractDate))) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Decides whether any death data was entered by comparing each field with a freshly
        ''' constructed model, so a field counts only when it differs from that instance's initial
        ''' value. Because Spouse6200 starts with such an instance, spouse JSON without
        ''' deathDataEntry produces no death certificate.
        ''' </summary>
        Private Shared Function IsSpouseHasDeathCertificate(spouse6200 As To6300.Models.Spouse6200) As Boolean
            If spouse6200.DeathDataEntry Is Nothing Then Return False
            Dim def As To6300.Models.SpouseDeathDataEntryModel6200 = New To6300.Models.SpouseDeathDataEntryModel6200
            Dim value As To6300.Models.SpouseDeathDataEntryModel6200 = spouse6200.DeathDataEntry

            If Not Nullable.Equals(def.DeathDate, value.DeathDate) Then
                Return True
            End If

            If Not Equals(def.Document, value.Document) Then Return True
            If Not Equals(def.Series, value.Series) Then Return True
            If Not Equals(def.Number, value.Number) Then Return True
            If Not Equals(def.Given, value.Given) Then Return True

            Return False
        End Function

    End Class

End Namespace
