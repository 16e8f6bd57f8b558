' The core of BaseGenerator that the first commit lacks (its identity, the progress events and the
' overridable parameter hooks), written from the generators, GenerationBO and the programs that
' drive them.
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

Partial Public MustInherit Class BaseGenerator

    Public Enum ImageGenerationLevel
        None
        All
    End Enum

    Public ProcedureID As Guid
    Public AuthorID As Guid
    Public ImageLevel As ImageGenerationLevel = ImageGenerationLevel.All
    ''' <summary>The letter a mail-out document is generated for (EMailOut reads it).</summary>
    Public MailOutRow As MailOutDS.MailOutRow
    ''' <summary>The date the document speaks for; without it the report date is today.</summary>
    Public DocumentOnDate As Date?
    ''' <summary>The folder beside an HTML document that holds its pictures and footer.</summary>
    Public SupportFolderName As String

    Private _managerProcedureCache As ManagerProcedureDS
    Private _itemListCache As ItemListDS
    Private _deptorCache As DeptorDS
    Private _deptorsDebtCache As DeptorsDebtDS
    Private _accountCaches As New Dictionary(Of DBCommon.AccountTypeEnum, DeptorAccountDS)

    Public Event DocumentGeneratorInit As EventHandler(Of DocumentGeneratorInitEventArgs)
    Public Event DocumentGeneratorStep As EventHandler
    Public Event DocumentGeneratorFinish As EventHandler

    Public Sub New(ByVal documentId As Guid, ByVal manProcId As Guid, ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid,
                   ByVal includeHeaderParams As Boolean, ByVal documentOnDate As Date, ByVal isEditing As Boolean)
        log = log4net.LogManager.GetLogger(Me.GetType())
        Me.DocumentID = documentId
        Me.ManProcID = manProcId
        Me.ManagerID = managerId
        Me.DeptorID = deptorId
        Me.ProcedureID = procedureId
        Me.IncludeHeaderParams = includeHeaderParams
    End Sub

    ''' <summary>The procedure of the document, read once.</summary>
    Protected ReadOnly Property ManagerProcedureCache As ManagerProcedureDS
        Get
            If _managerProcedureCache Is Nothing Then _managerProcedureCache = Data.BO.ManagerProcedureBO.GetByManProcId(ManProcID)
            Return _managerProcedureCache
        End Get
    End Property

    ''' <summary>The estate items of the procedure, read once.</summary>
    Protected ReadOnly Property ItemListCache As ItemListDS
        Get
            If _itemListCache Is Nothing Then _itemListCache = Data.BO.ItemListBO.GetList(ManProcID)
            Return _itemListCache
        End Get
    End Property

    ''' <summary>The debtor of the document, read once.</summary>
    Public ReadOnly Property DeptorCache As DeptorDS
        Get
            If _deptorCache Is Nothing Then _deptorCache = Data.BO.DeptorBO.GetById(DeptorID)
            Return _deptorCache
        End Get
    End Property

    ''' <summary>The debts owed to the debtor in the procedure, read once.</summary>
    Protected ReadOnly Property DeptorsDebtCache As DeptorsDebtDS
        Get
            If _deptorsDebtCache Is Nothing Then _deptorsDebtCache = Data.BO.DeptorDebtsBO.GetByManProcId(ManProcID)
            Return _deptorsDebtCache
        End Get
    End Property

    ''' <summary>The debtor's account of one kind, read once per kind.</summary>
    Private Function DeptorAccountCache(ByVal kind As DBCommon.AccountTypeEnum) As DeptorAccountDS
        If Not _accountCaches.ContainsKey(kind) Then
            _accountCaches(kind) = Data.BO.DeptorAccountBO.GetByDeptorIdAndAccountType(DeptorID, CInt(kind))
        End If
        Return _accountCaches(kind)
    End Function

    ''' <summary>The debtor's main account, where the receipts go.</summary>
    Protected ReadOnly Property DeptorMakingsAccountCache As DeptorAccountDS
        Get
            Return DeptorAccountCache(DBCommon.AccountTypeEnum.Main)
        End Get
    End Property

    ''' <summary>The debtor's account for the proceeds of pledged property.</summary>
    Protected ReadOnly Property DebtorMortageAccountCache As DeptorAccountDS
        Get
            Return DeptorAccountCache(DBCommon.AccountTypeEnum.Pledge)
        End Get
    End Property

    ''' <summary>The debtor's account for the confiscated building.</summary>
    Protected ReadOnly Property DebtorConfiscatedBuildingAccountCache As DeptorAccountDS
        Get
            Return DeptorAccountCache(DBCommon.AccountTypeEnum.ConfiscatedBuilding)
        End Get
    End Property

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

    ''' <summary>The procedure row of the document; Nothing when the procedure is unknown.</summary>
    Public Function GetFirstManagerProcedureRow() As ManagerProcedureDS.ManagerProcedureRow
        If ManagerProcedureCache.ManagerProcedure.Count = 0 Then Return Nothing
        Return ManagerProcedureCache.ManagerProcedure(0)
    End Function

    ''' <summary>The title of the manager in the procedure type (ProcedureList.managertitle).</summary>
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
        Dim fio As String = Common.StringUtils.FullName(If(debtor.Isfirst_nameNull, "", debtor.first_name),
                                                        If(debtor.Ismiddle_nameNull, "", debtor.middle_name),
                                                        If(debtor.Islast_nameNull, "", debtor.last_name))
        Dim isFemale As Boolean = Not debtor.IssexNull AndAlso Not debtor.sex
        Return Global.GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(fio, Domain.Declension.Padezh.Genitive, isFemale)
    End Function

    ''' <summary>
    ''' The manager's and the debtor's details for a document's header, as the programs build them
    ''' for their own headers: a citizen debtor's name in the genitive, the manager's address from
    ''' its parts when the combined one is empty, "-" for a missing phone.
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
        header.ManagerName = Common.StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname)
        header.ManagerAdress = If(manager.Isc_addressNull(), String.Empty, manager.c_address)
        If String.IsNullOrEmpty(header.ManagerAdress) Then
            header.ManagerAdress = Common.StringUtils.Address(manager.a_index, manager.a_region, manager.a_city, manager.a_address, Common.StringUtils.AddressForm.Full)
        End If
        header.ManagerPhone = If(manager.IsphoneNull(), "-", manager.phone)
        header.ManagerEmail = If(manager.IsemailNull(), String.Empty, manager.email)
        header.ManagerMemberOf = manager.memberof
        header.DeptorFax = manager.fax
        header.DeptorFullName = debtor.fullname
        header.DeptorINN = debtor.inn
        header.DeptorKPP = debtor.kpp
        header.DeptorAdress = Common.StringUtils.Address(debtor.post_index, debtor.region1, debtor.city, debtor.a_address, Common.StringUtils.AddressForm.Full)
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

    Protected Sub RaiseInitEvent(ByVal count As Integer)
        RaiseEvent DocumentGeneratorInit(Me, New DocumentGeneratorInitEventArgs(count))
    End Sub

    Protected Sub RaiseStepEvent()
        RaiseEvent DocumentGeneratorStep(Me, EventArgs.Empty)
    End Sub

    Protected Sub RaiseFinishEvent()
        RaiseEvent DocumentGeneratorFinish(Me, EventArgs.Empty)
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

End Class
