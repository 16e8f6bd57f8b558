' Builds a report document from a stored document row, and keeps that row's cached element keys
' and field names in step with the template files through an MD5 checksum. The constructor
' resolves the form and blank template paths, then runs ScanElements before InitElements so that
' element keys exist before elements are built. ParamIdentitiesQuery turns the template fields
' that match element attribute paths into a SQL-style OR filter on param_id. Two shared helpers
' support the output side: UpdateOwnerNamesForParams adds numeric suffixes to parameter data
' names, and ConvertToXmlDom adds an addressies section to the base XML.
Imports System.IO
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Reports.CS

Public Class AMADocument
    Inherits Document
    Protected _fields As ArrayList
    Protected _doc As OBVEVO.Data.DocumentDS.DocumentRow

    ''' <summary>
    ''' When onblank is set, the blank template comes from the document row found by blank_id, and
    ''' its folder depends on that row's own custom flag. Otherwise form and blank are the same
    ''' path, and ScanElements then hashes only one file.
    ''' </summary>
    Public Sub New(ByVal doc As OBVEVO.Data.DocumentDS.DocumentRow, ByVal context As Object, ByVal EngineName As String)
        Me._engine = EngineName
        Me._context = context
        Me._elems = New ArrayList
        Me._fields = New ArrayList
        Me._doc = doc

        With doc
            Me._name = .name
            Dim defaultTemplateDir As String = GetTemplateDirectory(doc)

            If .onblank Then
                Dim blankDoc As OBVEVO.Data.DocumentDS.DocumentRow = _
                    OBVEVO.Data.BO.DocumentBO.GetById(.blank_id).Document(0) 'Only One Blank for Document - so access by index
                Dim blankTemplateDir As String = Me.GetTemplateDirectory(blankDoc)

                Me._blank = IO.Path.Combine(blankTemplateDir, blankDoc.template)
                Me._form = Path.Combine(defaultTemplateDir, .template)
            Else
                Me._form = Path.Combine(defaultTemplateDir, .template)
                Me._blank = Path.Combine(defaultTemplateDir, .template)
            End If
        End With

        Me.ScanElements()
        Me.InitElements()
    End Sub

    ''' <summary>
    ''' Hashes the template bytes and compares the result with the stored checksum. On a match it
    ''' reloads element keys and fields from the stored strings. On a mismatch it rescans the
    ''' templates and writes the new checksum, keys and fields back to the database.
    ''' </summary>
    Protected Sub ScanElements()
        'Проверяем контрольную сумму файлов:
        DocumentMetaInfo._log.DebugFormat("Checking md5sum on template files...")
        Dim binFile() As Byte = Nothing
        Dim binForm() As Byte = Util.ReadByteArrayFromFile(Me._form)
        ' When the two paths differ, the form bytes come first and the blank bytes follow them, so
        ' editing either file changes the hash.
        If Not Me._blank.Equals(Me._form) Then
            Dim binBlank() As Byte = Util.ReadByteArrayFromFile(Me._blank)
            Dim buf(binForm.Length + binBlank.Length) As Byte
            binForm.CopyTo(buf, 0)
            binBlank.CopyTo(buf, binForm.Length)
            binFile = buf
        Else
            binFile = binForm
        End If
        Dim md5sum As String = Util.MD5SUM(binFile)

        DocumentMetaInfo._log.DebugFormat(" - md5 file: {0}", md5sum)
        DocumentMetaInfo._log.DebugFormat(" - md5 db:   {0}", DBCommon.SafeDBValue(Me._doc, "checksumm", DBTypeEnum.String))

        ' A null or empty stored checksum is treated as a mismatch, so a new row is always scanned
        ' on first use.
        If (Me._doc.IschecksummNull OrElse Me._doc.checksumm.Equals(String.Empty) OrElse Not Me._doc.checksumm.Equals(md5sum)) Then
            DocumentMetaInfo._log.DebugFormat("Checksum mismatch, scanning elements...")
            ' The factory returns the element keys and also fills _fields through the list passed
            ' to it.
            Dim elemIds As ArrayList = OBVEVO.Reports.CS.ReportLib.DocumentFactory.GetDocumentElementKeys(CType(Me, CS.ReportLib.IDocument), Me._fields)
            For Each key As String In elemIds
                DocumentMetaInfo._log.DebugFormat("Document '{0}': found element key {1}", Me._doc.name, key)
                Me._elemIds.Add(key)
            Next
            ' The row is fetched again by document_id and updated in that new dataset; _doc itself
            ' keeps its old values.
            Dim docds As OBVEVO.Data.DocumentDS = OBVEVO.Data.BO.DocumentBO.GetById(Me._doc.document_id)
            Dim docRow As OBVEVO.Data.DocumentDS.DocumentRow = docds.Document(0)
            docRow.checksumm = md5sum
            docRow.elems = Util.Array2String(Me._elemIds)
            docRow.fields = Util.Array2String(Me._fields)

            OBVEVO.Data.BO.DocumentBO.Update(docds)
        Else
            Me._elemIds = Util.String2ArrayList(Me._doc.elems)
            Me._fields = Util.String2ArrayList(Me._doc.fields)
        End If
    End Sub

    ''' <summary>
    ''' Custom documents use the configured custom template folder; all other documents use the user
    ''' example folder from the shared settings.
    ''' </summary>
    Private Function GetTemplateDirectory(ByVal doc As OBVEVO.Data.DocumentDS.DocumentRow) As String
        Dim defaultTemplateDir As String = CS.ReportLib.Config.TheInstance.TplCustomDir
        If Not doc.custom Then defaultTemplateDir = Global.OBVEVO.Common.Settings.Instance.UserTemplateExampleFolder
        Return defaultTemplateDir
    End Function

    ''' <summary>
    ''' Builds an OR chain with one clause per identity, each converted from Long to a GUID string.
    ''' For example, two ids with braces True give param_id = '{g1}' OR param_id = '{g2}'. An empty
    ''' list gives an empty string.
    ''' </summary>
    Friend Shared Function ConvertIdentitiesListToSqlQuery(ByVal List As IList, ByVal braces As Boolean) As String
        Dim b As New System.Text.StringBuilder
        For i As Integer = 0 To List.Count - 1
            b.Append("param_id = ")
            b.Append("'")
            If braces Then
                b.Append("{")
            End If
            b.Append(Util.ConvertLongToGuid(CLng(List(i))))
            If braces Then
                b.Append("}")
            End If
            b.Append("'")
            If i <> List.Count - 1 Then b.Append(" OR ")
        Next
        Return b.ToString()
    End Function

    ''' <summary>
    ''' Always starts with identity 161. Each identity is added at most once. Reading this property
    ''' sets TagList on every element and may append an element to _elems through
    ''' CheckEAgendaAttributes.
    ''' </summary>
    Public ReadOnly Property ParamIdentitiesQuery() As String
        Get
            Dim Identities As New ArrayList
            Identities.Add(161)
            Dim lowerIdentities As New ArrayList
            ' Fields are lowercased because GetAttributes also lowercases the attribute paths,
            ' which makes the match case-insensitive.
            For Each l As String In Me._fields
                lowerIdentities.Add(l.ToLower)
            Next
            For Each elem As AMAElement In MyBase.GetElements
                elem.TagList = Me._fields
                Dim Attributes As Hashtable = Me.GetAttributes(elem, True)
                Dim key As CS.ReportLib.Attribute
                For Each key In Attributes.Keys
                    If key.Tag Is Nothing Then
                        Continue For
                    End If

                    If lowerIdentities.Contains(Attributes(key)) Then
                        ' An array tag adds each of its items as a separate identity.
                        If TypeOf key.Tag Is Array Then
                            For Each o As Object In CType(key.Tag, Array)
                                If Not Identities.Contains(o) Then Identities.Add(o)
                            Next
                        Else
                            If Not Identities.Contains(key.Tag) Then Identities.Add(key.Tag)
                        End If
                    End If
                Next
            Next

            CheckEAgendaAttributes(lowerIdentities, Identities)
            Return ConvertIdentitiesListToSqlQuery(Identities, True)
        End Get
    End Property

    ''' <summary>
    ''' Добавить в список лиц справки о лиц. счетах для повестки собрания, когда нужно.
    ''' </summary>
    Private Sub CheckEAgendaAttributes(ByVal lowerIdentities As ArrayList, ByVal Identities As ArrayList)
        ' Identities is built fresh on each read, so this check matches only if an attribute tag
        ' already added 510L. When the condition holds, an EAssembly element is added only if the
        ' scanned keys lack СОБРАНИЕ.
        If EAgenda.AddIdElementAgenda(lowerIdentities) AndAlso Not Identities.Contains(510L) Then
            Identities.Add(510L)
            If Not _elemIds.Contains("СОБРАНИЕ") Then
                _elems.Add(New EAssembly)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps each attribute object to its lowercased path, AppPrefix.element.attribute, and then
    ''' adds the attributes of nested elements. Hashtable.Add throws if the same attribute object is
    ''' reached twice.
    ''' </summary>
    Private Function GetAttributes(ByVal elem As AMAElement, Optional ByVal setTagToNameAttr As Boolean = True) As Hashtable
        Dim retval As New Hashtable
        For Each a As CS.ReportLib.Attribute In elem.GetAttributes()
            retval.Add(a, String.Format("{0}.{1}.{2}", Config.TheInstance.AppPrefix, elem.Name, a.Name).ToLower)
        Next

        Me.GetSubElementAttributes(elem, retval)
        Return retval
    End Function

    ''' <summary>
    ''' Recurses into a child before reading that child's attributes, so deeper paths are added
    ''' first. For example, with A containing B containing C, attribute c1 becomes prefix.a.b.c.c1
    ''' and B's b1 becomes prefix.a.b.b1.
    ''' </summary>
    Private Sub GetSubElementAttributes(ByVal BaseElement As AMAElement, ByVal atributes As Hashtable, Optional ByVal BaseElemPrefix As String = Nothing)
        Dim collection As ICollection = BaseElement.GetChildElements()
        If collection.Count > 0 Then
            For Each elem As AMAElement In collection
                If elem.GetChildElements.Count > 0 Then 'Has Child Element's
                    If BaseElemPrefix Is Nothing Then
                        Me.GetSubElementAttributes(elem, atributes, BaseElement.Name)
                    Else
                        Dim childPrefix As String = BaseElemPrefix & "." & BaseElement.Name
                        Me.GetSubElementAttributes(elem, atributes, childPrefix)
                    End If
                End If

                For Each a As CS.ReportLib.Attribute In elem.GetAttributes()
                    If BaseElemPrefix Is Nothing Then
                        atributes.Add(a, String.Format("{0}.{1}.{2}.{3}", Config.TheInstance.AppPrefix, BaseElement.Name, elem.Name, a.Name).ToLower)
                    Else
                        atributes.Add(a, String.Format("{0}.{1}.{2}.{3}.{4}", Config.TheInstance.AppPrefix, BaseElemPrefix, BaseElement.Name, elem.Name, a.Name).ToLower)
                    End If
                Next
            Next
        End If
    End Sub


#Region " ---- NEW BUISSNES: order by document param "
    ''' <summary>
    ''' Appends "." and the marker to dataname on every row whose param_id matches one of the
    ''' identities. This changes the dataset in place.
    ''' </summary>
    Private Shared Sub AddMarkerToNameToParams(ByVal rdsParams As OBVEVO.Data.ParamsDS, ByVal identities As IList, ByVal marker As Integer)
        Dim rows() As DataRow = rdsParams.Params.Select(ConvertIdentitiesListToSqlQuery(identities, False))
        For Each row As OBVEVO.Data.ParamsDS.ParamsRow In rows
            row.dataname &= "." & marker.ToString
        Next
    End Sub

    ''' <summary>
    ''' Calls run in this order, so a row that matches several lists collects several suffixes; for
    ''' example, a row in both newspaper lists ends with .5.5. Two lists share marker 5, and
    ''' creditors get 1 last.
    ''' </summary>
    Friend Shared Sub UpdateOwnerNamesForParams(ByVal rdsParams As OBVEVO.Data.ParamsDS)
        AddMarkerToNameToParams(rdsParams, ETax._ParamIdentities, 2)
        AddMarkerToNameToParams(rdsParams, ECourt._ParamIdentities, 3)
        AddMarkerToNameToParams(rdsParams, EBank._ParamIdentities, 4)
        AddMarkerToNameToParams(rdsParams, ENewsPaper._ParamIdentities, 5)
        AddMarkerToNameToParams(rdsParams, EPublication.NewspaperParamIdentities, 5)
        AddMarkerToNameToParams(rdsParams, EOrganization._ParamIdentities, 6)
        AddMarkerToNameToParams(rdsParams, EOther._ParamIdentities, 7)
        AddMarkerToNameToParams(rdsParams, ESelfControl._ParamIdentities, 9)
        AddMarkerToNameToParams(rdsParams, ECreditor._ParamIdentities, 1)
    End Sub
#End Region

    ''' <summary>
    ''' Добавляет в отчет XML
    ''' </summary>
    ''' <remarks>
    ''' Секция &lt;addressies>
    ''' &lt;addressies>
    '''     &lt;addressee>
    '''         &lt;name>ИФНС №12 по г.Москве&lt;/name>
    '''         &lt;address>115000, г.Москва, ул. Зорге, д. 13&lt;/address>
    '''     &lt;/addressee>
    ''' &lt;/addressies>
    ''' </remarks>
    Private Shared Sub AddAddressie(ByVal xmlDoc As Xml.XmlDocument, ByVal addressiesNode As Xml.XmlNode, ByVal tagName As String)
        Dim refNode As Xml.XmlNode = xmlDoc.SelectSingleNode("/elements/" & tagName)
        If Not refNode Is Nothing Then
            Dim addressieNode As Xml.XmlNode = xmlDoc.CreateElement("addressee")
            Dim nameNode As Xml.XmlElement = xmlDoc.CreateElement("name")
            nameNode.InnerXml = refNode("имя").InnerXml
            addressieNode.AppendChild(nameNode)

            Dim addressNode As Xml.XmlElement = xmlDoc.CreateElement("address")
            addressNode.InnerXml = refNode("адрес").InnerXml
            addressieNode.AppendChild(addressNode)

            addressiesNode.AppendChild(addressieNode)
        End If
    End Sub

    ''' <summary>
    ''' The addressies node is appended after the base content, and its entries follow the order of
    ''' the calls below; tags that are not present are skipped.
    ''' </summary>
    Public Overrides Function ConvertToXmlDom() As Xml.XmlDocument
        Dim d As Xml.XmlDocument = MyBase.ConvertToXmlDom
        Dim addressiesNode As Xml.XmlNode = d.CreateElement("addressies")
        d.SelectSingleNode("/elements").AppendChild(addressiesNode)

        AddAddressie(d, addressiesNode, "ифнс")
        AddAddressie(d, addressiesNode, "банк")
        AddAddressie(d, addressiesNode, "суд")
        AddAddressie(d, addressiesNode, "организация")
        AddAddressie(d, addressiesNode, "газета")
        AddAddressie(d, addressiesNode, "фискальный_орган")
        AddAddressie(d, addressiesNode, "уполномоченный_орган")
        AddAddressie(d, addressiesNode, "сро")
        AddAddressie(d, addressiesNode, "кредитор")

        Return d
    End Function
End Class
