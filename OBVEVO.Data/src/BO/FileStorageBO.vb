Imports System.IO
Imports System.Text
Imports OBVEVO.Common

Namespace BO

    ''' <summary>
    ''' The folders of the file store (Settings.AConnectedFMRoot): one folder per manager
    ''' ("Документы Фамилия ИО", or the name kept in Manager.filestorage), in it one folder per
    ''' procedure ("Должник, КП"), under "Архив" once the procedure is closed, and the fixed
    ''' subfolders of a procedure (correspondence, money operations, orders …). The names follow
    ''' the same rules as GARTARO.Data.CS.FileStorage, so both find the same folders. The Get…
    ''' members give a folder's path; the Create…/Init… ones also create it when it is missing.
    ''' </summary>
    Public NotInheritable Class FileStorageBO

        ''' <summary>Longest path a folder may get (260 less the terminating zero and an 8.3 file name).</summary>
        Private Const MaxPathLength As Integer = 247
        ''' <summary>The room kept for the folders and files below a procedure folder.</summary>
        Private Const MaxNameFolderLength As Integer = 100
        Private Const MinDebtorNameLength As Integer = 3

        Private Const ArchiveFolder As String = "Архив"
        Private Const CorrespondenceFolder As String = "Корреспонденция"
        Private Const OutcomesFolder As String = "Исходящие"
        Private Const OrdersFolder As String = "Приказы"
        Private Const MoneyOperationsFolder As String = "Денежные операции"
        Private Const PersonalPropertyFolder As String = "Имущество гражданина"
        Private Const ElrolorMessagesFolder As String = "Сообщения ЕФРСБ"
        Private Const DepositFolder As String = "Депозиты"
        Private Const ManagerDocumentsFolder As String = "Документы управляющего"
        Private Const AccountApplicationsFolder As String = "Заявки на открытие спецсчетов"
        Private Const DataTransferLogsFolder As String = "Журналы обмена данными"

        Private Sub New()
        End Sub

        Private Shared ReadOnly Property Root As String
            Get
                Return Settings.Instance.AConnectedFMRoot
            End Get
        End Property

        Private Shared Function GetDebtor(ByVal deptorId As Guid, ByVal transaction As IDbTransaction) As DeptorDS.DeptorRow
            Dim ds As New DeptorDS()
            Dim adapter As New DeptorDSTableAdapters.DeptorTableAdapter() With {.Transaction = transaction}
            adapter.FillById(ds.Deptor, deptorId)
            Return ds.Deptor.FirstOrDefault()
        End Function

        Private Shared Function Created(ByVal path As String) As String
            If Not Directory.Exists(path) Then Directory.CreateDirectory(path)
            Return path
        End Function

        ''' <summary>
        ''' A name as a folder takes it: guillemets and double quotes dropped, slashes and "*" as
        ''' "-", "?" as "_", "&lt;", "&gt;", "|" and ":" as spaces, other invalid characters dropped.
        ''' </summary>
        Public Shared Function NormalizeFilePath(ByVal pathName As String) As String
            Dim result As New StringBuilder(pathName.Trim())
            result.Replace("«", "").Replace("»", "").Replace("""", "")
            result.Replace("\"c, "-"c).Replace("/"c, "-"c).Replace("*"c, "-"c).Replace("?"c, "_"c)
            result.Replace("<"c, " "c).Replace(">"c, " "c).Replace("|"c, " "c).Replace(":"c, " "c)
            For Each c As Char In Path.GetInvalidPathChars()
                result.Replace(c.ToString(), String.Empty)
            Next
            Return result.ToString()
        End Function

#Region "Manager folders"

        ''' <summary>"Документы Фамилия ИО": the folder name a manager's row gives.</summary>
        Public Shared Function GenerateManagerRootFolderName(ByVal manager As ManagerDS.ManagerRow) As String
            Dim lastName As String = If(manager.IslastnameNull(), "", manager.lastname.Trim())
            Dim initials As String = String.Concat({If(manager.IsfirstnameNull(), "", manager.firstname.Trim()), If(manager.IsmiddlenameNull(), "", manager.middlename.Trim())}.
                Where(Function(p) p <> "").Select(Function(p) p(0)))
            Return NormalizeFilePath("Документы " & lastName & If(initials = "", "", " " & initials))
        End Function

        ''' <summary>The name of the manager's folder: the one kept in the row, else the generated one.</summary>
        Public Shared Function GetManagerFolderName(ByVal managerId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim manager As ManagerDS.ManagerRow = ManagerBO.GetById(managerId, transaction).Manager.FirstOrDefault()
            If manager Is Nothing Then Throw New ArgumentException("Управляющий не найден в базе данных")
            If Not manager.IsfilestorageNull() AndAlso manager.filestorage.Trim() <> "" Then Return NormalizeFilePath(manager.filestorage)
            Return GenerateManagerRootFolderName(manager)
        End Function

        Public Shared Function GetManagerFolderPath(ByVal managerId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Return Path.Combine(Root, GetManagerFolderName(managerId, transaction))
        End Function

        ''' <summary>The folder of the closed procedures of a manager.</summary>
        Public Shared Function InitArchFolder(ByVal managerId As Guid) As String
            Return Created(Path.Combine(GetManagerFolderPath(managerId), ArchiveFolder))
        End Function

        ''' <summary>The folder of the manager's petitions about the court's deposit.</summary>
        Public Shared Function InitDepositFolder(ByVal managerId As Guid) As String
            Return Created(Path.Combine(GetManagerFolderPath(managerId), DepositFolder))
        End Function

        Public Shared Function GetManagerDocumentsFolderPath(ByVal managerId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Return Path.Combine(GetManagerFolderPath(managerId, transaction), ManagerDocumentsFolder)
        End Function

#End Region

#Region "Procedure folders"

        ''' <summary>
        ''' "Должник, КП": the debtor's name, cut so that the procedure's folders fit the longest
        ''' path, and the short name of the procedure type.
        ''' </summary>
        Public Shared Function CombineProcedureFolderName(ByVal debtorName As String, ByVal procedureId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim maxDebtorNameLength As Integer = MaxPathLength - MaxNameFolderLength - Root.Length
            If maxDebtorNameLength < MinDebtorNameLength Then Throw New Exception("Невозможно создать раздел в файловом хранилище")
            Dim procedure As ProcedureDS.ProcedureRow = ProcedureBO.GetById(procedureId, transaction).Procedure.FirstOrDefault()
            Dim shortName As String = If(procedure Is Nothing OrElse procedure.IsshortnameNull(), "", procedure.shortname)
            Dim name As String = If(debtorName, "")
            If name.Length > maxDebtorNameLength Then name = name.Substring(0, maxDebtorNameLength)
            Return NormalizeFilePath(String.Format("{0}, {1}", name, shortName))
        End Function

        ''' <summary>The folder of a manager's procedure of a debtor, under "Архив" once it is closed.</summary>
        Public Shared Function GetProcedureFolderPath(ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetById(managerId, procedureId, deptorId, transaction).ManagerProcedure.FirstOrDefault()
            Dim closed As Boolean = procedure IsNot Nothing AndAlso Not procedure.IsclosedNull() AndAlso procedure.closed
            Return ProcedureFolderPath(managerId, deptorId, procedureId, closed, transaction)
        End Function

        ''' <summary>The folder a procedure has when it is open or closed (not created).</summary>
        Friend Shared Function ProcedureFolderPath(ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid, ByVal closed As Boolean, ByVal transaction As IDbTransaction) As String
            Dim debtor As DeptorDS.DeptorRow = GetDebtor(deptorId, transaction)
            Dim folder As String = CombineProcedureFolderName(If(debtor Is Nothing OrElse debtor.IsnameNull(), "", debtor.name), procedureId, transaction)
            Dim managerFolder As String = Path.Combine(Root, GetManagerFolderName(managerId, transaction))
            Return If(closed, Path.Combine(managerFolder, ArchiveFolder, folder), Path.Combine(managerFolder, folder))
        End Function

        Public Shared Function GetProcedureFolderPath(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId, transaction).ManagerProcedure.FirstOrDefault()
            If procedure Is Nothing Then Throw New ArgumentException("Процедура не найдена в базе данных")
            Return GetProcedureFolderPath(procedure.manager_id, procedure.deptor_id, procedure.procedure_id, transaction)
        End Function

        ''' <summary>The procedure's folder (as GetProcedureFolderPath: the full path).</summary>
        Public Shared Function GetFolderByManProcId(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Return GetProcedureFolderPath(manProcId, transaction)
        End Function

        Private Shared Function ProcedureSubfolder(ByVal manProcId As Guid, ByVal transaction As IDbTransaction, ByVal create As Boolean, ByVal ParamArray folders As String()) As String
            Dim folder As String = Path.Combine({GetProcedureFolderPath(manProcId, transaction)}.Concat(folders).ToArray())
            Return If(create, Created(folder), folder)
        End Function

        Public Shared Function CreateCorespondenceFolder(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Return ProcedureSubfolder(manProcId, transaction, True, CorrespondenceFolder)
        End Function

        ''' <summary>The folder of the procedure's outgoing letters.</summary>
        Public Shared Function GetOutcomesPath(ByVal manProcId As Guid) As String
            Return ProcedureSubfolder(manProcId, Nothing, False, CorrespondenceFolder, OutcomesFolder)
        End Function

        Public Shared Function GetWorkerOrdersPath(ByVal manProcId As Guid) As String
            Return ProcedureSubfolder(manProcId, Nothing, False, OrdersFolder)
        End Function

        ''' <summary>The folder of the procedure's money operations (its income, costs and transfers below it).</summary>
        Public Shared Function CreateMoneyOperationFolder(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Return ProcedureSubfolder(manProcId, transaction, True, MoneyOperationsFolder)
        End Function

        Public Shared Function GetPersonalPropertyFolderPath(ByVal manProcId As Guid) As String
            Return ProcedureSubfolder(manProcId, Nothing, False, PersonalPropertyFolder)
        End Function

        Public Shared Function CreateElrolorMessageFolder(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Return ProcedureSubfolder(manProcId, transaction, True, ElrolorMessagesFolder)
        End Function

#End Region

#Region "Debtor folders"

        ''' <summary>
        ''' The folder of a debtor's own documents in the folder of the manager (given by the
        ''' manager's id or by the id of the manager's procedure of the debtor).
        ''' </summary>
        Public Shared Function GetDebtorFolderPath(ByVal deptorId As Guid, ByVal managerId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(managerId, transaction).ManagerProcedure.FirstOrDefault()
            If procedure IsNot Nothing Then managerId = procedure.manager_id
            Dim debtor As DeptorDS.DeptorRow = GetDebtor(deptorId, transaction)
            If debtor Is Nothing Then Throw New ArgumentException("Должник не найден в базе данных")
            Return Path.Combine(GetManagerFolderPath(managerId, transaction), NormalizeFilePath(If(debtor.IsnameNull(), deptorId.ToString(), debtor.name)))
        End Function

        ''' <summary>The folder of the documents of a debtor's spouse, in the debtor's folder.</summary>
        Public Shared Function GetSpouseFolderPath(ByVal debtorFolderPath As String, ByVal spouseId As Guid) As String
            Return Path.Combine(debtorFolderPath, spouseId.ToString())
        End Function

        Public Shared Function GetSpouseFolderPath(ByVal deptorId As Guid, ByVal manProcId As Guid, ByVal spouseId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Return GetSpouseFolderPath(GetDebtorFolderPath(deptorId, manProcId, transaction), spouseId)
        End Function

        ''' <summary>
        ''' Renames the procedure folders of a debtor (open and archived, of every manager) from
        ''' the old name to the new one after the debtor was renamed; the count of folders renamed.
        ''' A folder of the new name that is there already, or a move that fails, stops it with a
        ''' DebtorFolderRenameException.
        ''' </summary>
        Public Shared Function RenameDebtorFolders(ByVal deptorId As Guid, ByVal oldName As String, ByVal newName As String, Optional ByVal transaction As IDbTransaction = Nothing) As Integer
            Dim count As Integer = 0
            For Each procedure As ManagerProcedureDS.ManagerProcedureRow In ManagerProcedureBO.GetByDeptorId(deptorId, True, transaction).ManagerProcedure
                Dim managerFolder As String = Path.Combine(Root, GetManagerFolderName(procedure.manager_id, transaction))
                Dim oldFolder As String = CombineProcedureFolderName(oldName, procedure.procedure_id, transaction)
                Dim newFolder As String = CombineProcedureFolderName(newName, procedure.procedure_id, transaction)
                For Each parent As String In {managerFolder, Path.Combine(managerFolder, ArchiveFolder)}
                    Dim source As String = Path.Combine(parent, oldFolder)
                    Dim target As String = Path.Combine(parent, newFolder)
                    If Not Directory.Exists(source) Then Continue For
                    If Directory.Exists(target) Then Throw New DebtorFolderRenameException(source, target, Nothing)
                    Try
                        Directory.Move(source, target)
                    Catch ex As Exception
                        Throw New DebtorFolderRenameException(source, target, ex)
                    End Try
                    count += 1
                Next
            Next
            Return count
        End Function

#End Region

#Region "Folders of the file store"

        Public Shared Function GetAccountApplicationFolderPath() As String
            Return Path.Combine(Root, AccountApplicationsFolder)
        End Function

        Public Shared Function GetDataTransferLogsPath() As String
            Return Path.Combine(Root, DataTransferLogsFolder)
        End Function

        Public Shared Sub CreateDataTransferLogsFolder()
            Created(GetDataTransferLogsPath())
        End Sub

#End Region

    End Class

End Namespace
