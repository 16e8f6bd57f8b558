' Converts an import XML made in the older layout so that family data moves out of the debtor
' JSON. The JSON stored in the Deptor node loses its "dependents" and "heirs" arrays, and their
' items become DebtorFamily rows that are written under a DebtorFamilyRows element. The debtor id
' comes from the sibling deptor_id node and is given to DependentAdapter and HeirAdapter, which
' map each item to a DebtorFamilyModel. All changes are made in place on the XmlDocument passed to
' Convert. If there is no json node, or it is empty, the document stays unchanged.
Imports System.Xml
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports GARTARO.Debtor.Main.DebtorFamily.DataSets
Imports GARTARO.Debtor.Main.DebtorFamily.Helpers
Imports OBVEVO.Domain.DebtorFamily

Namespace OBVEVO.Interop.ImportProcedureConverters
    ''' <summary>
    ''' Класс, обеспечивающий конвертирование XML импорта процедуры до формата текущей версии LORDATEC.
    ''' Изменена структура сведений о семейном положении: информация об иждивенцах и наследниках
    ''' изменена в JSON-данных должника и нужна конвертация для корректной загрузки в текущей версии LORDATEC.
    ''' Конвертация коснулась изменения структуры данных импорта процедуры поскольку там хранится JSON с данными по семейному положению.
    ''' </summary>
    ''' <remarks>Изменения существовали в версиях LORDATEC 6.3.0.0 - 6.3.99.99.</remarks>
    Partial Public Class ImportConverterDebtorFamilyTo6400

        ''' <summary>
        ''' Keys looked up at the root of the debtor JSON; both are removed once they have been
        ''' converted.
        ''' </summary>
        Private Const DEPENDENTS_PROP As String = "dependents"
        Private Const HEIRS_PROP As String = "heirs"


        Public Shared Sub Convert(xmlDoc As XmlDocument)
            ConvertDebtorJson(xmlDoc)
        End Sub

        Private Shared Sub ConvertDebtorJson(xml As XmlDocument)

            ' Read before the json node is checked, so a deptor_id that is not a valid Guid throws
            ' even when there is no JSON to convert; without that node DebtorId stays Guid.Empty.
            Dim debtorRow = GetDebtorData(xml)

            Dim debtorJsonNode As XmlNode = xml.SelectSingleNode("//Deptor/json")
            If Not debtorJsonNode Is Nothing Then

                ' The text is trimmed, so whitespace-only JSON counts as empty and skips the whole
                ' conversion.
                Dim debtorJson As String = debtorJsonNode?.InnerText?.Trim()
                If Not String.IsNullOrEmpty(debtorJson) Then

                    ' The text must be a JSON object; an array or malformed text throws here.
                    Dim jsonObj As JObject = JsonConvert.DeserializeObject(Of JObject)(debtorJson)

                    'собираем список членов семьи
                    Dim debtorFamilyList As New List(Of DebtorFamilyModel)()

                    'иждивенцы
                    Dim debtorDependents = GetDependents(jsonObj)

                    ' Each mapped row is tied to the debtor id read above.
                    Dim dependentAdapter As New DependentAdapter(debtorRow.DebtorId)

                    For Each dependent As Domain.DebtorFamily.Dependent.Dependent In debtorDependents
                        Dim dependentModel As DebtorFamilyModel = dependentAdapter.MapFromDependent(dependent, Nothing)
                        debtorFamilyList.Add(dependentModel)
                    Next

                    'наследники
                    Dim debtorHeirs = GetHeirs(jsonObj)
                    Dim heirsAdapter As New HeirAdapter(debtorRow.DebtorId)

                    ' Heirs are added after dependents, so the family rows list all dependents
                    ' first.
                    For Each heir In debtorHeirs
                        Dim debtorFamilyHeirModel As DebtorFamilyModel = heirsAdapter.MapFromHeir(heir, Nothing)
                        debtorFamilyList.Add(debtorFamilyHeirModel)
                    Next

                    'Создаем семейно положение
                    Dim debtorFamilyDS As New DebtorFamilyDS()
                    FillDebtorFamilyDataSet(debtorFamilyDS, debtorFamilyList)

                    'Добавляем в xml документ новую дату - семейное положение
                    FillDebtorFamilyRowsInXml(xml, debtorFamilyDS)

                    'Удаляем лишнее из json
                    If jsonObj.ContainsKey(DEPENDENTS_PROP) Then
                        jsonObj.Remove(DEPENDENTS_PROP)
                    End If
                    If jsonObj.ContainsKey(HEIRS_PROP) Then
                        jsonObj.Remove(HEIRS_PROP)
                    End If
                    ' Serialized with default settings, so the JSON written back is compact and
                    ' not indented.
                    debtorJson = JsonConvert.SerializeObject(jsonObj)
                    debtorJsonNode.InnerText = debtorJson

                End If
            End If
        End Sub

        Private Shared Function GetDebtorData(xml As XmlDocument) As DebtorRow

            Dim result As DebtorRow = New DebtorRow()

            'id должника
            Dim debtorIdNode As XmlNode = xml.SelectSingleNode("//Deptor/deptor_id")
            If Not debtorIdNode Is Nothing Then
                ' Throws a FormatException when the text is not a Guid.
                result.DebtorId = New Guid(debtorIdNode.InnerText?.Trim())
            End If

            'Пол должника
            Dim debtorSexNode As XmlNode = xml.SelectSingleNode("//Deptor/sex")
            If Not debtorSexNode Is Nothing Then
                ' TryParse accepts only "true" or "false" in any letter case; any other text
                ' leaves Sex False.
                Boolean.TryParse(debtorSexNode.InnerText?.Trim(), result.Sex)
            End If

            'ФИО должника
            result.Name = xml.SelectSingleNode("//Deptor/name")?.InnerText?.Trim()

            Return result
        End Function

        ''' <summary>
        ''' A missing "dependents" key, or a value that is not an array, gives an empty list.
        ''' </summary>
        Private Shared Function GetDependents(jsonObj As JObject) As IEnumerable(Of Domain.DebtorFamily.Dependent.Dependent)

            Dim result As New List(Of Domain.DebtorFamily.Dependent.Dependent)()

            If jsonObj.ContainsKey(DEPENDENTS_PROP) Then

                Dim jDependents As JArray = TryCast(jsonObj(DEPENDENTS_PROP), JArray)
                If Not jDependents Is Nothing Then
                    Dim d As Domain.DebtorFamily.Dependent.Dependent

                    For Each jDependent In jDependents
                        d = jDependent.ToObject(Of Domain.DebtorFamily.Dependent.Dependent)
                        ' Dependents without an id get a new Guid, so every mapped dependent has a
                        ' non-empty Id.
                        If d.Id = Guid.Empty Then
                            d.Id = Guid.NewGuid()
                        End If
                        result.Add(d)
                    Next
                End If

            End If

            Return result
        End Function

        Private Shared Function GetHeirs(jsonObj As JObject) As IEnumerable(Of Domain.DebtorFamily.Heirs.DebtorHeir)

            Dim result As New List(Of Domain.DebtorFamily.Heirs.DebtorHeir)()

            If jsonObj.ContainsKey(HEIRS_PROP) Then
                Dim jsonHeirs As JArray = TryCast(jsonObj(HEIRS_PROP), JArray)
                If Not jsonHeirs Is Nothing Then
                    Dim heir As Domain.DebtorFamily.Heirs.DebtorHeir

                    For Each jHeir In jsonHeirs
                        heir = jHeir.ToObject(Of Domain.DebtorFamily.Heirs.DebtorHeir)
                        ' Heir ids are strings; a null or empty id is replaced with a new Guid in
                        ' its default string form.
                        If String.IsNullOrEmpty(heir.Id) Then
                            heir.Id = Guid.NewGuid().ToString()
                        End If
                        result.Add(heir)
                    Next
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Метод добавляет в XML новую структуру семейного положения должника.
        ''' </summary>
        ''' <param name="xml">XML документ</param>
        ''' <param name="ds">DataSet - семейное положение должника</param>
        Private Shared Sub FillDebtorFamilyRowsInXml(xml As XmlDocument, ds As DebtorFamilyDS)

            'Xml рута
            Dim DebtorFamilyRowsNode As XmlElement = DirectCast(xml.SelectSingleNode([String].Format("//{0}", "DebtorFamilyRows")), XmlElement)

            ' An existing DebtorFamilyRows element anywhere in the document is reused; otherwise a
            ' new one is added under the document's first child.
            If DebtorFamilyRowsNode Is Nothing Then
                DebtorFamilyRowsNode = xml.CreateElement("DebtorFamilyRows")
                xml.FirstChild.AppendChild(DebtorFamilyRowsNode)
            End If

            Dim columns As DataColumnCollection = ds.DebtorFamily.Columns

            'добавляем в xml информацию о каждом члене семье
            For Each debtorFamilyRow As DebtorFamilyDS.DebtorFamilyRow In ds.DebtorFamily

                ' Each family member becomes an element named after the DataTable, with one child
                ' element per column.
                Dim loadedRecordNode As XmlElement = xml.CreateElement(ds.DebtorFamily.TableName)

                For Each column As DataColumn In columns

                    ' DBNull converts to an empty string, so null and empty columns produce no
                    ' element.
                    If Not String.IsNullOrEmpty(debtorFamilyRow(column).ToString()) Then
                        Dim node As XmlElement = xml.CreateElement(column.ColumnName)
                        node.InnerText = debtorFamilyRow(column).ToString()

                        loadedRecordNode.AppendChild(node)
                    End If
                Next

                DebtorFamilyRowsNode.AppendChild(loadedRecordNode)
            Next
        End Sub

        ''' <summary>
        ''' Values read from the Deptor node; only DebtorId is passed on to the adapters.
        ''' </summary>
        Private Class DebtorRow
            Public Property DebtorId As Guid

            Public Property Sex As Boolean

            Public Property Name As String
        End Class
    End Class
End Namespace
