Imports GARTARO.NameDeclension.Core
Imports OBVEVO.Common
Imports OBVEVO.Data.ManagerDSTableAdapters
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Manager.ManagerData

Namespace BO

    ''' <summary>The arbitration managers (Manager rows): reading, naming, creating, saving.</summary>
    Public NotInheritable Class ManagerBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As ManagerTableAdapter
            Return New ManagerTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Public Shared Function GetById(ByVal managerId As Guid) As ManagerDS
            Return GetById(managerId, CType(Nothing, IDbTransaction))
        End Function

        Public Shared Function GetById(ByVal managerId As Guid, ByVal transaction As IDbTransaction) As ManagerDS
            Dim result As New ManagerDS()
            Adapter(transaction).FillById(result.Manager, managerId)
            Return result
        End Function

        Public Shared Function GetById(ByVal managerId As Guid, ByVal connection As IDbConnection) As ManagerDS
            Dim result As New ManagerDS()
            Adapter(Nothing, connection).FillById(result.Manager, managerId)
            Return result
        End Function

        Public Shared Function GetAll(Optional ByVal transaction As IDbTransaction = Nothing) As ManagerDS
            Dim result As New ManagerDS()
            Adapter(transaction).Fill(result.Manager)
            Return result
        End Function

        Public Shared Function GetManagersCount() As Integer
            Return Adapter().Count()
        End Function

        Public Shared Function GetAllCount(ByVal connection As IDbConnection) As Integer
            Return Adapter(Nothing, connection).Count()
        End Function

        Public Shared Function GetAllManagersInns() As List(Of String)
            Return GetAll().Manager.Select(Function(row) If(row.IsinnNull(), Nothing, row.inn)).ToList()
        End Function

        ''' <summary>True when a manager with this first, middle and last name is in the database.</summary>
        Public Shared Function CheckName(ByVal firstName As String, ByVal middleName As String, ByVal lastName As String, Optional ByVal transaction As IDbTransaction = Nothing) As Boolean
            Dim ds As New ManagerDS()
            Return Adapter(transaction).FillByName(ds.Manager, firstName, middleName, lastName) > 0
        End Function

        ''' <summary>A new manager row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewManagerRow(ByVal ds As ManagerDS) As ManagerDS.ManagerRow
            Dim row As ManagerDS.ManagerRow = ds.Manager.NewManagerRow()
            row.manager_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>
        ''' Saves the new manager of the data set (its first row) and returns its id. The access
        ''' level of the user who creates it is handed on by the callers; the row holds none.
        ''' </summary>
        Public Shared Function Create(ByVal ds As ManagerDS, ByVal accessLevel As Integer) As Guid
            Return CreateEnterprise(ds)
        End Function

        ''' <summary>Saves the new manager of the data set (its first row) and returns its id.</summary>
        Public Shared Function CreateEnterprise(ByVal ds As ManagerDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ManagerDS.ManagerRow = ds.Manager(0)
            If row.RowState = DataRowState.Detached Then ds.Manager.AddManagerRow(row)
            If row.manager_id = Guid.Empty Then row.manager_id = Guid.NewGuid()
            Adapter(transaction).Update(ds.Manager)
            Return row.manager_id
        End Function

        Public Shared Sub Update(ByVal ds As ManagerDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.Manager)
        End Sub

        Public Shared Sub Delete(ByVal managerId As Guid)
            Dim ds As ManagerDS = GetById(managerId)
            For Each row As ManagerDS.ManagerRow In ds.Manager.ToList()
                row.Delete()
            Next
            Adapter().Update(ds.Manager)
        End Sub

#Region "Names and addresses"

        ''' <summary>
        ''' The manager's name: "Last First Middle", or with shortName "Last F.M." ("F.M. Last"
        ''' with initialsFirst). A data set the caller already holds is used instead of a read.
        ''' </summary>
        Public Shared Function GetManagerName(ByVal managerId As Guid, Optional ByVal shortName As Boolean = False, Optional ByVal managerDs As ManagerDS = Nothing, Optional ByVal initialsFirst As Boolean = False, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim row As ManagerDS.ManagerRow = Nothing
            If managerDs IsNot Nothing Then row = managerDs.Manager.FirstOrDefault(Function(r) r.manager_id = managerId)
            If row Is Nothing Then row = GetById(managerId, transaction).Manager.FirstOrDefault()
            If row Is Nothing Then Return String.Empty
            Return GetManagerName(row, shortName, initialsFirst)
        End Function

        Public Shared Function GetManagerName(ByVal row As ManagerDS.ManagerRow, Optional ByVal shortName As Boolean = False, Optional ByVal initialsFirst As Boolean = False) As String
            Dim lastName As String = If(row.IslastnameNull(), "", row.lastname.Trim())
            Dim firstName As String = If(row.IsfirstnameNull(), "", row.firstname.Trim())
            Dim middleName As String = If(row.IsmiddlenameNull(), "", row.middlename.Trim())
            If Not shortName Then Return String.Join(" ", {lastName, firstName, middleName}.Where(Function(p) p <> ""))
            Dim initials As String = String.Concat({firstName, middleName}.Where(Function(p) p <> "").Select(Function(p) p(0) & "."))
            Return If(initialsFirst, (initials & " " & lastName), (lastName & " " & initials)).Trim()
        End Function

        ''' <summary>The name of the manager's SRO in the given case.</summary>
        Public Shared Function GetSroNameToPadezh(ByVal sroName As String, ByVal padezh As Padezh) As String
            If String.IsNullOrEmpty(sroName) Then Return String.Empty
            Return DeclensionUtils.GetTextToPadezh(sroName, padezh)
        End Function

        ''' <summary>
        ''' The address letters to the manager go to, as default_post_address picks it: 0 the postal
        ''' one (a_ columns), 1 the one of registration (h_ columns), 2 the one written out (c_address).
        ''' </summary>
        Public Shared Function GetManagerAddress(ByVal managerId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim row As ManagerDS.ManagerRow = GetById(managerId, transaction).Manager.FirstOrDefault()
            If row Is Nothing OrElse row.Isdefault_post_addressNull() Then Return String.Empty
            Select Case CType(row.default_post_address, StringUtils.DefaultPostAddress)
                Case StringUtils.DefaultPostAddress.Postal
                    Return StringUtils.Address(Text(row, "a_index"), Text(row, "a_region"), Text(row, "a_city"), Text(row, "a_address"))
                Case StringUtils.DefaultPostAddress.Permanent
                    Return StringUtils.Address(Text(row, "h_index"), Text(row, "h_region"), Text(row, "h_city"), Text(row, "h_address"))
                Case StringUtils.DefaultPostAddress.Custom
                    Return Text(row, "c_address")
                Case Else
                    Return String.Empty
            End Select
        End Function

        Private Shared Function Text(ByVal row As DataRow, ByVal column As String) As String
            Return If(row.IsNull(column), String.Empty, Convert.ToString(row(column)))
        End Function

        Public Shared Function GetManagerInfo(ByVal managerId As Guid) As ManagerFullInfo
            Dim row As ManagerDS.ManagerRow = GetById(managerId).Manager.FirstOrDefault()
            Return If(row Is Nothing, Nothing, GetManagerInfo(row))
        End Function

        ''' <summary>The manager's data in the form the web pages and documents take it.</summary>
        Public Shared Function GetManagerInfo(ByVal row As ManagerDS.ManagerRow) As ManagerFullInfo
            Dim fullName As String = GetManagerName(row)
            Dim declined = If(fullName = "", Nothing, DeclensionUtils.Morpher.Проанализировать(fullName))
            Dim sroName As String = Text(row, "memberof")
            Return New ManagerFullInfo() With {
                .Id = row.manager_id,
                .FirstName = Text(row, "firstname"),
                .LastName = Text(row, "lastname"),
                .MiddleName = Text(row, "middlename"),
                .FullName = fullName,
                .FullNameGenetive = If(declined Is Nothing, fullName, declined.Родительный),
                .ShortName = GetManagerName(row, True),
                .Sex = Not row.IssexNull() AndAlso row.sex,
                .JuridicalAddress = New ManagerAddress() With {
                    .PostIndex = Text(row, "a_index"),
                    .Subject = New ManagerAddressField() With {.Text = Text(row, "a_region")},
                    .City = New ManagerAddressField() With {.Text = Text(row, "a_city")},
                    .Street = New ManagerAddressField() With {.Text = Text(row, "a_address")},
                    .AddressString = StringUtils.Address(Text(row, "a_index"), Text(row, "a_region"), Text(row, "a_city"), Text(row, "a_address"))},
                .HomeAddress = StringUtils.Address(Text(row, "h_index"), Text(row, "h_region"), Text(row, "h_city"), Text(row, "h_address")),
                .HomeAddressPart = New ManagerAddressPart() With {
                    .PostIndex = Text(row, "h_index"), .Region = Text(row, "h_region"), .City = Text(row, "h_city"), .Street = Text(row, "h_address"),
                    .AddressString = StringUtils.Address(Text(row, "h_index"), Text(row, "h_region"), Text(row, "h_city"), Text(row, "h_address"))},
                .PostAddress = GetManagerAddress(row.manager_id),
                .Phone = Text(row, "phone"),
                .CellPhone = Text(row, "celphone"),
                .Email = Text(row, "email"),
                .Fax = Text(row, "fax"),
                .PassportSerial = Text(row, "passport_series"),
                .PassportNumber = Text(row, "passport_number"),
                .PassportGivenBy = Text(row, "passport_given"),
                .BirthDate = If(row.Isdate_birthNull(), String.Empty, row.date_birth.ToString("dd.MM.yyyy")),
                .BirthPlace = Text(row, "place_birth"),
                .INN = Text(row, "inn"),
                .SNILS = Text(row, "snils"),
                .SRO = New ManagerSro() With {
                    .Name = Text(row, "shortsro"),
                    .FullName = sroName,
                    .NameGenetive = GetSroNameToPadezh(Text(row, "shortsro"), Padezh.Genitive),
                    .FullNameGenetive = GetSroNameToPadezh(sroName, Padezh.Genitive),
                    .Number = Text(row, "member_no"),
                    .INN = Text(row, "sro_inn"),
                    .OGRN = Text(row, "sro_ogrn")}}
        End Function

#End Region

        ''' <summary>The list of documents the manager scanned (JSON, Manager.added_documents).</summary>
        Public Shared Function GetAddedDocumentsJSON(ByVal managerId As Guid, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As String
            Return Convert.ToString(Adapter(transaction, connection).GetColumn(managerId, "added_documents"))
        End Function

        Public Shared Sub SaveAddedDocumentsJSON(ByVal json As String, ByVal managerId As Guid, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing)
            Adapter(transaction, connection).UpdateColumn(managerId, "added_documents", DBCommon.DBValue(json))
        End Sub

        ''' <summary>
        ''' The contact that stands for the manager (a person contact with the manager's INN or,
        ''' without one, name), created from the manager's row when there is none; its id.
        ''' </summary>
        Public Shared Function CreateContactForManager(ByVal row As ManagerDS.ManagerRow, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim existing As ContactDS = If(row.IsinnNull() OrElse row.inn.Trim() = "",
                ContactBO.ExistsByName(GetManagerName(row), Guid.Empty, transaction),
                ContactBO.ExistsByINN(row.inn.Trim(), Guid.Empty, transaction))
            If existing.Contact.Count > 0 Then Return existing.Contact(0).contact_id
            Dim ds As New ContactDS()
            Dim contact As ContactDS.ContactRow = ContactBO.NewContactRow(ds)
            contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
            contact.lastname = Text(row, "lastname")
            contact.firstname = Text(row, "firstname")
            contact.middlename = Text(row, "middlename")
            If Not row.IsinnNull() Then contact.inn = row.inn
            ds.Contact.AddContactRow(contact)
            Return ContactBO.Create(ds, transaction)
        End Function

#Region "Licence data"

        ''' <summary>What ValidateAMABeforeRunning finds: whether the database suits a licence other than the full one.</summary>
        Public Class NonFullLicenceCheckResult
            Public Property IsValid As Boolean = True
        End Class

        ''' <summary>
        ''' The record of a manager the licence names: the manager with this name (created with a
        ''' user of the default password when there is none) and the login of its user. With a
        ''' debtor limit the debtors of its procedures are written into its licence data
        ''' (ManagerDeptor).
        ''' </summary>
        Public Shared Function CreateManagerRecord(ByVal firstName As String, ByVal middleName As String, ByVal lastName As String, ByVal efrsbNumber As String, ByVal hasDeptorLimit As Boolean) As GARTARO.ServerLicense.Models.create_manager_record
            Dim result As New GARTARO.ServerLicense.Models.create_manager_record() With {.login = String.Empty, .manager_id = String.Empty}
            BOQuery.InTransaction(Nothing,
                Sub(tr)
                    Dim ds As New ManagerDS()
                    Adapter(tr).FillByName(ds.Manager, firstName, middleName, lastName)
                    Dim row As ManagerDS.ManagerRow = ds.Manager.FirstOrDefault()
                    If row Is Nothing Then
                        row = NewManagerRow(ds)
                        row.firstname = firstName
                        row.middlename = middleName
                        row.lastname = lastName
                        If Not String.IsNullOrEmpty(efrsbNumber) Then row.elrolor_regnum = efrsbNumber
                        ds.Manager.AddManagerRow(row)
                        CreateEnterprise(ds, tr)
                    End If
                    Dim query As New BOQuery(tr)
                    Dim login As Object = query.Value("SELECT login FROM UserList WHERE manager_id = @p0 ORDER BY login LIMIT 1", row.manager_id)
                    If login Is Nothing Then
                        Dim users As New UserDS()
                        Dim user As UserDS.UserRow = UserBO.NewContactRow(users)
                        user.login = GetManagerName(row, True)
                        user.fullname = GetManagerName(row)
                        user.password = Util.ComputeHashValue(Settings.Instance.DefaultUserPassword)
                        user.manager_id = row.manager_id
                        user.accesslevel = 1
                        users.User.AddUserRow(user)
                        UserBO.Create(users, tr)
                        login = user.login
                    End If
                    If hasDeptorLimit Then
                        query.Run("INSERT INTO ManagerDeptor (manager_id, deptor_id) SELECT DISTINCT @p0, MP.deptor_id FROM ManagerProcedure AS MP " &
                                  "WHERE MP.manager_id = @p1 AND MP.deptor_id IS NOT NULL AND NOT EXISTS (SELECT 1 FROM ManagerDeptor AS MD WHERE MD.manager_id = @p2 AND MD.deptor_id = MP.deptor_id)",
                                  row.manager_id, row.manager_id, row.manager_id)
                    End If
                    result.login = Convert.ToString(login)
                    result.manager_id = row.manager_id.ToString()
                End Sub)
            Return result
        End Function

        ''' <summary>True when the manager has procedures and his licence data (ManagerDeptor) holds none of their debtors.</summary>
        Public Shared Function IsDeptorInfoEmpty(ByVal row As ManagerDS.ManagerRow) As Boolean
            Return Convert.ToInt64(New BOQuery().Value("SELECT COUNT(*) FROM ManagerDeptor WHERE manager_id = @p0", row.manager_id)) = 0 AndAlso
                ManagerProcedureBO.ContainsManager(row.manager_id)
        End Function

        ''' <summary>True when every debtor of the manager's procedures stands in his licence data (ManagerDeptor).</summary>
        Public Shared Function IsDeptorInfoCorrect(ByVal managerId As Guid) As Boolean
            Return MakeCorrectionJournal(managerId).Deptors.Count = 0
        End Function

        ''' <summary>The procedures of the manager whose debtors his licence data (ManagerDeptor) lacks.</summary>
        Public Shared Function MakeCorrectionJournal(ByVal managerId As Guid) As CorrectionInfo
            Dim table As New DataTable()
            Call New BOQuery().Fill(table,
                "SELECT MP.deptor_id, MP.procedure_id, D.name FROM ManagerProcedure AS MP LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id " &
                "WHERE MP.manager_id = @p0 AND MP.deptor_id IS NOT NULL AND NOT EXISTS (SELECT 1 FROM ManagerDeptor AS MD WHERE MD.manager_id = @p1 AND MD.deptor_id = MP.deptor_id) " &
                "ORDER BY D.name", managerId, managerId)
            Dim journal As New CorrectionInfo(managerId)
            For Each row As DataRow In table.Rows
                journal.Deptors.Add(New CorrectionInfo.Entry(CType(row("deptor_id"), Guid), CType(row("procedure_id"), Guid), Convert.ToString(row("name"))))
            Next
            Return journal
        End Function

        ''' <summary>Whether the database may be opened without the full licence: every manager's debtors stand in his licence data.</summary>
        Public Shared Function ValidateAMABeforeRunning() As NonFullLicenceCheckResult
            Return New NonFullLicenceCheckResult() With {.IsValid = GetAll().Manager.All(Function(row) IsDeptorInfoCorrect(row.manager_id))}
        End Function

#End Region

    End Class

    ''' <summary>
    ''' The procedures of the debtors a manager's licence data lacks (ManagerBO.MakeCorrectionJournal),
    ''' which DeptorBO.RestoreDeptors takes out of the database.
    ''' </summary>
    Public Class CorrectionInfo

        Public Class Entry
            Public ReadOnly DeptorId As Guid
            Public ReadOnly ProcedureId As Guid
            Public ReadOnly Name As String

            Public Sub New(ByVal deptorId As Guid, ByVal procedureId As Guid, ByVal name As String)
                Me.DeptorId = deptorId
                Me.ProcedureId = procedureId
                Me.Name = name
            End Sub
        End Class

        Public ReadOnly ManagerId As Guid
        Public ReadOnly Deptors As New List(Of Entry)

        Public Sub New(ByVal managerId As Guid)
            Me.ManagerId = managerId
        End Sub

        ''' <summary>Writes a line per procedure to be removed: the debtor's name.</summary>
        Public Sub FormatJournal(ByVal text As System.Text.StringBuilder)
            For Each entry As Entry In Deptors
                text.Append("Будет удалена процедура должника: ").Append(entry.Name).Append(vbCrLf)
            Next
        End Sub

    End Class

End Namespace
