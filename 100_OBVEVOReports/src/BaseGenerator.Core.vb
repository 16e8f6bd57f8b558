' The core of BaseGenerator: the document's identity and template, the data it reads once, the
' progress and ParameterNotFound events, the overridable parameter hooks and the output of an HTML
' template (the parameters as XML through the template's XSLT).
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports OBVEVO.Common
Imports OBVEVO.Data

''' <summary>Names the template field that could not be filled, as "datasource.dataname".</summary>
Public Class ParameterNotFoundEventArgs
    Inherits EventArgs

    Public ReadOnly Name As String

    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub
End Class

Public Delegate Sub ParameterNotFoundEventHandler(ByVal sender As Object, ByVal e As ParameterNotFoundEventArgs)

''' <summary>The number of steps the generation will report.</summary>
Public Class DocumentGeneratorInitEventArgs
    Inherits EventArgs

    Public ReadOnly Count As Integer

    Public Sub New(ByVal count As Integer)
        Me.Count = count
    End Sub
End Class

''' <summary>The kind of a template parameter (Params.type) that the generator adds itself; the program writes 7 for both.</summary>
Public Enum ParamType
    DateTime = 7
    Picture = 7
End Enum

''' <summary>The ids (Util.ConvertLongToGuid) of the parameters the generator adds itself: the report date and the logo.</summary>
Public Enum ValueTypeID
    DateTime = 161
    Picture = 409
End Enum

Partial Public MustInherit Class BaseGenerator

    Public Enum ImageGenerationLevel
        None
        All
    End Enum

    ''' <summary>The procedure a debtor of a debt claim is in (BankruptStatus "1" to "4" of its bankruptcy data).</summary>
    Public Enum BankruptProcessStatus
        Observation = 1
        ConcursProgress = 2
        ExternalManagement = 3
        FinancialRecovery = 4
    End Enum

    ''' <summary>
    ''' The name the header template of the manager's documents is copied under into the temporary
    ''' folder, where the XSLT templates include it as tmp://header.xslt (UserXmlResolver).
    ''' </summary>
    Friend Const HeaderTemplateCopyName As String = "header.xslt"

    Public ProcedureID As Guid
    Public AuthorID As Guid
    Public ImageLevel As ImageGenerationLevel = ImageGenerationLevel.All
    ''' <summary>The letter a mail-out document is generated for (EMailOut reads it).</summary>
    Public MailOutRow As MailOutDS.MailOutRow
    ''' <summary>The date the document speaks for; without it the report date is today.</summary>
    Public DocumentOnDate As Date?
    ''' <summary>The folder beside an HTML document that holds its pictures and footer.</summary>
    Public SupportFolderName As String

    ''' <summary>The template: its file, and the header template of the manager's documents where he has one.</summary>
    Protected TemplateFile As String
    Private _headerDocumentId As Guid
    Private _headerTemplateFile As String = String.Empty

    Private _managerProcedureCache As ManagerProcedureDS
    Private _itemListCache As ItemListDS
    Private _deptorCache As DeptorDS
    Private _deptorsDebtCache As DeptorsDebtDS
    Private _assemblyCache As AssemblyDS.AssemblyRow
    Private _accountCaches As New Dictionary(Of Integer, DeptorAccountDS)

    Public Event DocumentGeneratorInit As EventHandler(Of DocumentGeneratorInitEventArgs)
    Public Event DocumentGeneratorStep As EventHandler
    Public Event DocumentGeneratorFinish As EventHandler

    ''' <summary>
    ''' The template row of the document decides the rest: a Word or Excel template (extend ending
    ''' in "word" or "excel") becomes the UserDocument that ReportLib fills; any other template is
    ''' an XSLT file of the program, whose output goes to a new temporary folder (the folder of
    ''' isView documents is the fixed "view" folder). A missing template file is reported and ends
    ''' the construction with FileNotFoundGenerationException. The meeting a document is about is
    ''' looked up by the ids the procedure row holds (assemblyByProcedureIds).
    ''' </summary>
    Public Sub New(ByVal documentId As Guid, ByVal manProcId As Guid, ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid,
                   Optional ByVal isView As Boolean = False, Optional ByVal testDateTimeNow As Date = Nothing, Optional ByVal assemblyByProcedureIds As Boolean = False)
        log = log4net.LogManager.GetLogger(Me.GetType())
        Me.DocumentID = documentId
        Me.ManProcID = manProcId
        Me.ManagerID = managerId
        Me.DeptorID = deptorId
        Me.ProcedureID = procedureId

        Dim row As DocumentDS.DocumentRow = Data.BO.DocumentBO.GetById(documentId).Document.FirstOrDefault()
        If row Is Nothing Then Throw New ApplicationException("Шаблон документа не найден в базе данных")

        Dim kind As String = If(row.IsextendNull, String.Empty, row.extend)
        Dim isUserDocument As Boolean = kind.EndsWith("word") OrElse kind.EndsWith("excel")
        Dim folder As String = Settings.Instance.AXsltTemplateRoot
        If isUserDocument Then folder = If(row.custom, CS.ReportLib.Config.TheInstance.TplCustomDir, Settings.Instance.UserTemplateExampleFolder)
        TemplateFile = Path.Combine(folder, If(row.IstemplateNull, String.Empty, row.template))
        If Not File.Exists(TemplateFile) Then
            Alert.Warning(Nothing, "Не найден файл шаблона документа:" & Environment.NewLine & TemplateFile)
            Throw New FileNotFoundGenerationException("Не найден файл шаблона документа: " & TemplateFile)
        End If

        If isUserDocument Then
            ' The document makes its elements by the keys of its template; Documents registers them.
            Documents.TheInstance.Init()
            UserDocument = New AMADocument(row, Me, DocumentGenerator.EngineFor(row))
            Return
        End If

        Dim folderName As String = row.name
        If documentId = Util.ConvertLongToGuid(206) Then
            folderName &= " от " & If(testDateTimeNow = Date.MinValue, Date.Now, testDateTimeNow).ToShortDateString()
        End If
        SupportFolderName = If(isView, Path.Combine(Settings.Instance.TempFolder, "view"), GeneratorUtil.GenerateTmpFolderName(Util.NormalizeFileName(folderName), True))
        Directory.CreateDirectory(SupportFolderName)

        Dim header As HeaderDS = Data.BO.HeaderBO.GetByID(managerId)
        If header.Header.Count > 0 Then
            _headerDocumentId = header.Header(0).document_id
            Dim headerRow As DocumentDS.DocumentRow = Data.BO.DocumentBO.GetById(_headerDocumentId).Document.FirstOrDefault()
            If headerRow IsNot Nothing Then
                _headerTemplateFile = Path.Combine(Settings.Instance.AXsltTemplateRoot, headerRow.template)
                If Not File.Exists(_headerTemplateFile) Then Throw New FileNotFoundGenerationException("Не найден файл шаблона шапки документа: " & _headerTemplateFile)
            End If
        End If
    End Sub

#Region "Data of the document, read once"

    ''' <summary>The procedure of the document (manager, procedure type and debtor).</summary>
    Protected ReadOnly Property ManagerProcedureCache As ManagerProcedureDS
        Get
            If _managerProcedureCache Is Nothing Then _managerProcedureCache = Data.BO.ManagerProcedureBO.GetById(ManagerID, ProcedureID, DeptorID)
            Return _managerProcedureCache
        End Get
    End Property

    Protected Function CheckData() As ManagerProcedureDS
        Return ManagerProcedureCache
    End Function

    ''' <summary>The procedure row of the document; Nothing when the procedure is unknown.</summary>
    Public Function GetFirstManagerProcedureRow() As ManagerProcedureDS.ManagerProcedureRow
        Return ManagerProcedureCache.ManagerProcedure.FirstOrDefault()
    End Function

    ''' <summary>The estate items of the procedure.</summary>
    Protected ReadOnly Property ItemListCache As ItemListDS
        Get
            If _itemListCache Is Nothing Then _itemListCache = Data.BO.ItemListBO.GetList(ManProcID)
            Return _itemListCache
        End Get
    End Property

    ''' <summary>The debtor of the document.</summary>
    Public ReadOnly Property DeptorCache As DeptorDS
        Get
            If _deptorCache Is Nothing Then _deptorCache = Data.BO.DeptorBO.GetById(DeptorID)
            Return _deptorCache
        End Get
    End Property

    ''' <summary>The debts owed to the debtor in the procedure.</summary>
    Protected ReadOnly Property DeptorsDebtCache As DeptorsDebtDS
        Get
            If _deptorsDebtCache Is Nothing Then _deptorsDebtCache = Data.BO.DeptorDebtsBO.GetByManProcId(ManProcID)
            Return _deptorsDebtCache
        End Get
    End Property

    ''' <summary>The debtor's accounts of one kind (DeptorAccount.account_type).</summary>
    Private Function DeptorAccountCache(ByVal accountType As Integer) As DeptorAccountDS
        If Not _accountCaches.ContainsKey(accountType) Then
            _accountCaches(accountType) = Data.BO.DeptorAccountBO.GetByDeptorIdAndAccountType(DeptorID, accountType)
        End If
        Return _accountCaches(accountType)
    End Function

    ''' <summary>The debtor's account for the receipts (account type 2).</summary>
    Protected ReadOnly Property DeptorMakingsAccountCache As DeptorAccountDS
        Get
            Return DeptorAccountCache(2)
        End Get
    End Property

    ''' <summary>The debtor's account for the proceeds of pledged property (account type 3).</summary>
    Protected ReadOnly Property DebtorMortageAccountCache As DeptorAccountDS
        Get
            Return DeptorAccountCache(3)
        End Get
    End Property

    ''' <summary>The debtor's account for the confiscated building (account type 6).</summary>
    Protected ReadOnly Property DebtorConfiscatedBuildingAccountCache As DeptorAccountDS
        Get
            Return DeptorAccountCache(6)
        End Get
    End Property

    ''' <summary>
    ''' The creditors' meeting the document is about: the one whose id the procedure row holds for
    ''' the document's group (workers', committee's, builders' meeting, else the creditors').
    ''' Nothing when the procedure holds none.
    ''' </summary>
    Protected ReadOnly Property CurrentAssemblyCache As AssemblyDS.AssemblyRow
        Get
            If _assemblyCache Is Nothing Then
                Dim procedure As ManagerProcedureDS.ManagerProcedureRow = GetFirstManagerProcedureRow()
                If procedure Is Nothing Then Return Nothing
                Dim group As DocumentGroupValuesDS.DocumentGroupValuesRow = Data.BO.DocumentGroupValuesBO.GetRowByDocumentId(DocumentID)
                Dim column As String = "assembly_id"
                If group IsNot Nothing Then
                    If Data.BO.DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(group.documentgroup_id) Then column = "worker_assembly_id"
                    If Data.BO.DocumentGroupBO.DocumentsOnCommCreditors.Contains(group.documentgroup_id) Then column = "comm_assembly_id"
                    If Data.BO.DocumentGroupBO.DocumentsOnBuildings.Contains(group.documentgroup_id) Then column = "builder_assembly_id"
                End If
                If procedure.IsNull(column) Then Return Nothing
                _assemblyCache = Data.BO.AssemblyBO.GetById(CType(procedure(column), Guid)).Assembly.FirstOrDefault()
            End If
            Return _assemblyCache
        End Get
    End Property

    ''' <summary>The newspaper of the procedure's publications; Guid.Empty when none is chosen.</summary>
    Protected Function GetNewsPaper() As Guid
        Dim procedure As ManagerProcedureDS.ManagerProcedureRow = GetFirstManagerProcedureRow()
        If procedure Is Nothing OrElse procedure.Isnewspaper_contact_idNull Then Return Guid.Empty
        Return procedure.newspaper_contact_id
    End Function

    ''' <summary>The tax office of the debtor; Guid.Empty when none is chosen.</summary>
    Protected Function GetIfns() As Guid
        If DeptorCache.Deptor.Count = 0 OrElse DeptorCache.Deptor(0).Isifns_idNull Then Return Guid.Empty
        Return DeptorCache.Deptor(0).ifns_id
    End Function

    ''' <summary>
    ''' One detail of a contact: NAME, FULLADDRESS (without the postal index when withoutIndex),
    ''' BIK, or REGIONJUDGES (a court's name without "Арбитражный суд", that is the region it
    ''' serves). Empty for an unknown contact or detail.
    ''' </summary>
    Protected Function GetContactParam(ByVal contactId As Guid, ByVal detail As String, ByVal withoutIndex As Boolean) As String
        Dim contact As ContactDS.ContactRow = Data.BO.ContactBO.GetById(contactId).Contact.FirstOrDefault()
        If contact Is Nothing Then Return String.Empty
        Dim name As String = If(contact.IsnameNull, String.Empty, contact.name)
        Select Case detail
            Case "NAME"
                Return name
            Case "FULLADDRESS"
                Return StringUtils.Address(If(withoutIndex OrElse contact.Ispost_indexNull, String.Empty, contact.post_index),
                                           If(contact.Isregion1Null, String.Empty, contact.region1),
                                           If(contact.IscityNull, String.Empty, contact.city),
                                           If(contact.Isa_addressNull, String.Empty, contact.a_address))
            Case "BIK"
                Return If(contact.Isbank_bikNull, String.Empty, contact.bank_bik)
            Case "REGIONJUDGES"
                If name.IndexOf("Арбитражный суд", StringComparison.OrdinalIgnoreCase) = -1 Then Return String.Empty
                Return name.Replace("Арбитражный суд", String.Empty).Trim()
        End Select
        Return String.Empty
    End Function

#End Region

    ''' <summary>The manager's title in the procedure type (ProcedureList.managertitle).</summary>
    Protected ReadOnly Property ProcedureManagerTitle As String
        Get
            Dim row As ProcedureDS.ProcedureRow = Data.BO.ProcedureBO.GetById(ProcedureID).Procedure.FirstOrDefault()
            If row Is Nothing OrElse row.IsmanagertitleNull Then Return String.Empty
            Return row.managertitle
        End Get
    End Property

    ''' <summary>The judge of the procedure; empty when none is entered.</summary>
    Public Function GetJudgeName() As String
        Dim row As ManagerProcedureDS.ManagerProcedureRow = GetFirstManagerProcedureRow()
        If row Is Nothing OrElse row.Isjudge_nameNull Then Return String.Empty
        Return row.judge_name
    End Function

    ''' <summary>The full name of the document's debtor, a citizen, in the genitive.</summary>
    Public Function GetPhysicalDebtorFioRod() As String
        If DeptorCache.Deptor.Count = 0 Then Return String.Empty
        Return GetPhysicalDebtorFioRod(DeptorCache.Deptor(0))
    End Function

    ''' <summary>The full name of a debtor who is a citizen, in the genitive (sex True is a man).</summary>
    Public Shared Function GetPhysicalDebtorFioRod(ByVal debtor As DeptorDS.DeptorRow) As String
        Dim fio As String = StringUtils.FullName(If(debtor.Isfirst_nameNull, "", debtor.first_name),
                                                 If(debtor.Ismiddle_nameNull, "", debtor.middle_name),
                                                 If(debtor.Islast_nameNull, "", debtor.last_name))
        Dim isFemale As Boolean = Not debtor.IssexNull AndAlso Not debtor.sex
        Return Global.GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(fio, Domain.Declension.Padezh.Genitive, isFemale)
    End Function

    ''' <summary>
    ''' The manager's and the debtor's details for a document's header: a citizen debtor's name in
    ''' the genitive, the manager's address from its parts when the combined one is empty, "-" for a
    ''' missing phone.
    ''' </summary>
    Public Function GetDataManager(ByVal documentId As Guid) As Data.BO.HeaderBO.GetManagerData
        Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow = GetFirstManagerProcedureRow()
        Dim manager As ManagerDS.ManagerRow = Data.BO.ManagerBO.GetById(ManagerID).Manager.FirstOrDefault()
        If managerProcedure Is Nothing OrElse manager Is Nothing OrElse DeptorCache.Deptor.Count = 0 Then Return Nothing
        Dim debtor As DeptorDS.DeptorRow = DeptorCache.Deptor(0)
        Dim title As String = ProcedureManagerTitle

        Dim header As New Data.BO.HeaderBO.GetManagerData()
        header.DeptorName = If(DBCommon.ProcedureForPhysical(managerProcedure.procedure_id), GetPhysicalDebtorFioRod(debtor), debtor.name)
        header.DefaultPostAddress = manager.default_post_address
        header.ManagerName = StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname)
        header.ManagerAdress = If(manager.Isc_addressNull(), String.Empty, manager.c_address)
        If String.IsNullOrEmpty(header.ManagerAdress) Then
            header.ManagerAdress = StringUtils.Address(manager.a_index, manager.a_region, manager.a_city, manager.a_address, StringUtils.AddressForm.Full)
        End If
        header.ManagerPhone = If(manager.IsphoneNull(), "-", manager.phone)
        header.ManagerEmail = If(manager.IsemailNull(), String.Empty, manager.email)
        header.ManagerMemberOf = manager.memberof
        header.DeptorFax = manager.fax
        header.DeptorFullName = debtor.fullname
        header.DeptorINN = debtor.inn
        header.DeptorKPP = debtor.kpp
        header.DeptorAdress = StringUtils.Address(debtor.post_index, debtor.region1, debtor.city, debtor.a_address, StringUtils.AddressForm.Full)
        header.ProcedureTitle = title.ToUpper()
        header.ProcedureManagerTitle = If(title.Length = 0, title, title.Substring(0, 1).ToUpper() & title.Substring(1))
        header.ManagerProcedure = managerProcedure
        Return header
    End Function

    ''' <summary>The number of digits after the decimal point that the value needs (1.250 gives 2).</summary>
    Protected Shared Function GetDigitCount(ByVal value As Decimal) As Integer
        Dim text As String = (value / 1.0000000000000000000000000000D).ToString(Globalization.CultureInfo.InvariantCulture)
        Dim point As Integer = text.IndexOf("."c)
        Return If(point < 0, 0, text.Length - point - 1)
    End Function

    ''' <summary>A table cell's text with its words longer than 35 characters broken; its "&lt;br/&gt;" breaks stay.</summary>
    Protected Shared Function BreakLongWords(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty
        Return StringUtils.FormatTextWithLongWord(text.Replace("<br/>", vbLf), 35).Replace(vbLf, "<br/>")
    End Function

    ''' <summary>The documents whose pages are numbered (the footer of template 341 goes with them).</summary>
    Public Shared Function IsDocWithNumbering(ByVal documentId As Guid) As Boolean
        Return Array.IndexOf(New Long() {47, 50, 51, 54, 76, 82, 107, 108, 109, 163, 188, 190, 186, 187, 207, 221, 444, 208, 353, 413,
                                         423, 424, 425, 428, 429, 430, 431, 432, 433, 434, 435, 436, 453, 454, 457, 458, 459, 460, 461, 464,
                                         470, 471, 475, 476, 478, 479, 480, 10443, 10444, 10508, 10509, 10510, 10511, 10540, 10541, 10542, 10543},
                             Util.ConvertGuidToLong(documentId)) <> -1
    End Function

    ''' <summary>The documents that write the time of the next court session in words.</summary>
    Protected ReadOnly Property IsDocumentWitNextSessionDateTimeInWords As Boolean
        Get
            Return Array.IndexOf(New Long() {10621, 10622, 10624, 10625, 10631, 10632, 10633}, Util.ConvertGuidToLong(DocumentID)) <> -1
        End Get
    End Property

    ''' <summary>The documents whose parameters are written as XML fragments (signatures, tables) rather than text.</summary>
    Private Function IsDocWithXmlParams() As Boolean
        Return Array.IndexOf(New Long() {54, 108, 208, 429, 430, 433, 434}, Util.ConvertGuidToLong(DocumentID)) <> -1
    End Function

    ''' <summary>
    ''' The manager's fee with its formula, as XML, for the fee documents (223, 224 and 225: 224
    ''' and 225 for proceedings that are stopped); empty for any other document.
    ''' </summary>
    Protected ReadOnly Property CalcManagerFee As String
        Get
            Dim procedure As ManagerProcedureDS.ManagerProcedureRow = GetFirstManagerProcedureRow()
            Dim input As ManagerFeeN.Input
            Select Case Util.ConvertGuidToLong(DocumentID)
                Case 223
                    input = New ManagerFeeN.Input(0, procedure.procedure_id, procedure)
                Case 224, 225
                    input = New ManagerFeeN.Input(0, procedure.procedure_id, VUProcedureResult.ProcedureStopping, procedure)
                Case Else
                    Return String.Empty
            End Select
            input._Date = TimeProvider.Now
            Return ManagerFeeN.Instance.GetManagerFeeFormulaXml(input)
        End Get
    End Property

#Region "Progress and parameters"

    Protected Sub RaiseStepEvent()
        RaiseEvent DocumentGeneratorStep(Me, EventArgs.Empty)
    End Sub

    ''' <summary>A preconstructed parameter the generator does not know itself.</summary>
    Protected Overridable Sub PreparePreconstructedParameterEx(ByVal ADocumentID As Guid, ByVal PreparedParameters As InternalDS.PropsDataTable, ByVal row As ParamsDS.ParamsRow)
        RaiseEvent ParameterNotFound(Me, New ParameterNotFoundEventArgs(String.Concat(row.datasource, ".", row.dataname)))
    End Sub

    ''' <summary>A system parameter that depends on the kind of procedure.</summary>
    Protected Overridable Sub PrepareSystemParameterEx(ByVal ADocumentID As Guid, ByVal PreparedParameters As InternalDS.PropsDataTable, ByVal row As ParamsDS.ParamsRow)
        RaiseEvent ParameterNotFound(Me, New ParameterNotFoundEventArgs(String.Concat(row.datasource, ".", row.dataname)))
    End Sub

    ''' <summary>A table parameter whose datasource the shared lookup does not know.</summary>
    Protected Overridable Sub PrepareTableParameterEx(ByVal ADocumentID As Guid, ByVal PreparedParameters As InternalDS.PropsDataTable, ByVal row As ParamsDS.ParamsRow)
        RaiseEvent ParameterNotFound(Me, New ParameterNotFoundEventArgs(String.Concat(row.datasource, ".", row.dataname)))
    End Sub

    ''' <summary>A preconstructed parameter: the generator's own (PreparePreconstructedParameterEx), then one step.</summary>
    Private Sub PreconstructedParameters(ByVal currenDocumentId As Guid, ByVal props As InternalDS.PropsDataTable, ByVal changedRow As ParamsDS.ParamsRow)
        PreparePreconstructedParameterEx(currenDocumentId, props, changedRow)
        RaiseStepEvent()
    End Sub

    ''' <summary>A parameter read from a table of the case (datasource.dataname), then one step.</summary>
    Private Sub OtherParameters(ByVal currenDocumentId As Guid, ByVal props As InternalDS.PropsDataTable, ByVal changedRow As ParamsDS.ParamsRow)
        PrepareTableParameter(currenDocumentId, props, changedRow)
        RaiseStepEvent()
    End Sub

#End Region

#Region "Output of an HTML template"

    ''' <summary>The pictures of an HTML document, in the order their tags were made (for its manifest).</summary>
    Protected ImageFiles As New ArrayList()

    ''' <summary>The main document a footer document links back to (GenerationBO.GenerateFooter).</summary>
    Public FooterLinkName As String

    ''' <summary>The manager's logo written into the support folder, and the tag that shows it.</summary>
    Public Function GetNewlogoValue() As String
        Return GeneratorUtil.WriteLogo(ManagerID, SupportFolderName, ImageFiles)
    End Function

    ''' <summary>The tag that shows a picture of the support folder in the document.</summary>
    Protected Function CreateImageTag(ByVal imageFileName As String, ByVal width As Integer, ByVal height As Integer) As String
        Return GeneratorUtil.CreateImageTag(imageFileName, width, height, ImageFiles, SupportFolderName)
    End Function



    ''' <summary>
    ''' The document as the template's XSLT writes it from the parameters (PrepareParameters runs
    ''' first when nobody called it), with the XML it was written from. The progress starts with
    ''' the number of steps and always finishes, also on an error.
    ''' </summary>
    Public Function OutputBuffer(ByRef contentXml As String) As Byte()
        RaiseEvent DocumentGeneratorInit(Me, New DocumentGeneratorInitEventArgs(StepCount()))
        Try
            Dim dom As XmlDocument = CreateDocument()
            GeneratorUtil.WriteLogo(ManagerID, SupportFolderName, New ArrayList())
            GeneratorUtil.WriteImageManifest(ImageFiles, DocumentID, SupportFolderName, SupportFolderName)
            RaiseStepEvent()
            Dim headerCopy As String = CopyHeaderTemplate()
            RaiseStepEvent()
            Dim transform As New XslCompiledTransform()
            transform.Load(TemplateFile, XsltSettings.Default, New BO.UserXmlResolver())
            Dim output As New MemoryStream()
            Using writer As New XmlTextWriter(New StreamWriter(output, Text.Encoding.UTF8))
                writer.Formatting = Formatting.Indented
                transform.Transform(dom, Nothing, writer)
            End Using
            RaiseStepEvent()
            If headerCopy.Length > 0 Then File.Delete(headerCopy)
            contentXml = dom.InnerXml
            Return output.ToArray()
        Finally
            RaiseEvent DocumentGeneratorFinish(Me, EventArgs.Empty)
        End Try
    End Function

    ''' <summary>The HTML document saved with its pictures into SupportFolderName and made a Word file; its path.</summary>
    Public Function OutputWordDocument() As String
        Return GeneratorUtil.SaveDataDocumentToFolder2(ManagerID, DocumentID, SupportFolderName, OutputBuffer(Nothing), False, True)
    End Function

    ''' <summary>The parameters of the document and of its header, and the three output stages.</summary>
    Private Function StepCount() As Integer
        Dim count As Integer = Data.BO.ParamBO.GetById(DocumentID).Params.Count + 3
        If _headerDocumentId <> Guid.Empty Then count += Data.BO.ParamBO.GetById(_headerDocumentId).Params.Count
        Return count
    End Function

    ''' <summary>The header template copied where the templates include it; empty without one.</summary>
    Private Function CopyHeaderTemplate() As String
        If _headerTemplateFile.Length = 0 Then Return String.Empty
        Dim copy As String = Path.Combine(Settings.Instance.TempFolder, HeaderTemplateCopyName)
        If File.Exists(copy) Then File.SetAttributes(copy, FileAttributes.Normal)
        File.Copy(_headerTemplateFile, copy, True)
        File.SetAttributes(copy, FileAttributes.Normal)
        Return copy
    End Function

    ''' <summary>
    ''' The XML the template reads: the header of GeneratorUtil (footer and picture folder), a
    ''' "header" element when the manager has a header template, the document's number, and one
    ''' element per parameter, one step each.
    ''' </summary>
    Public Function CreateDocument() As XmlDocument
        Dim dom As XmlDocument = GeneratorUtil.CreateXmlHeader(If(String.IsNullOrEmpty(FooterLinkName), SupportFolderName, FooterLinkName), DocumentID)
        Dim root As XmlNode = GeneratorUtil.GetXmlHeaderRoot(dom)
        If _headerDocumentId <> Guid.Empty Then root.AppendChild(XmlUtils.NewParamNode(dom, "header", "tmp://" & HeaderTemplateCopyName))
        root.AppendChild(XmlUtils.NewParamNode(dom, "document_id", Util.ConvertGuidToLong(DocumentID).ToString()))
        If Params Is Nothing Then PrepareParameters(DocumentID)
        For Each param As InternalDS.PropsRow In Params
            root.AppendChild(If(IsDocWithXmlParams(), XmlUtils.NewParamNodeXML(dom, param), XmlUtils.NewParamNode(dom, param)))
            RaiseStepEvent()
        Next
        Return dom
    End Function

#End Region

End Class
