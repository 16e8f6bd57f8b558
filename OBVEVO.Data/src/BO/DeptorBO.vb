Imports GARTARO.NameDeclension.Core
Imports OBVEVO.Common
Imports OBVEVO.Data.DeptorDSTableAdapters
Imports OBVEVO.Domain.Debtor.DebtorData
Imports DeptorRow = OBVEVO.Data.DeptorDS.DeptorRow

Namespace BO

    ''' <summary>
    ''' The debtors (Deptor rows): reading, finding, naming, creating, saving, deleting, their
    ''' category (a citizen, a developer …) and their data with the declined names.
    ''' </summary>
    Public NotInheritable Class DeptorBO

        ''' <summary>The category of a debtor who is a citizen.</summary>
        Public Const PhysicalCategory As String = "Физическое лицо"
        ''' <summary>The category of a debtor who is a developer (builder).</summary>
        Public Const BuilderCategory As String = "Застройщик"

        ''' <summary>The categories a debtor may have; a developer's last.</summary>
        Private Shared ReadOnly Categories As String() = {"Юридическое лицо", "Индивидуальный предприниматель", PhysicalCategory, "Отсутствующий должник",
            "Градообразующая организация", "Сельскохозяйственная организация", "Финансовая организация", "Стратегическое предприятие",
            "Субъект естественной монополии", BuilderCategory}

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As DeptorTableAdapter
            Return New DeptorTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Private Shared Function Find(ByVal condition As String, ByVal ParamArray values As Object()) As DeptorDS
            Dim result As New DeptorDS()
            Adapter().FillBy(result.Deptor, condition, values)
            Return result
        End Function

        Private Const OfManager As String = "D.deptor_id IN (SELECT MP.deptor_id FROM ManagerProcedure AS MP WHERE MP.manager_id = @p0)"

#Region "Reading"

        Public Shared Function GetById(ByVal deptorId As Guid, Optional ByVal connection As IDbConnection = Nothing) As DeptorDS
            Dim result As New DeptorDS()
            Adapter(Nothing, connection).FillById(result.Deptor, deptorId)
            Return result
        End Function

        Public Shared Function GetByManprocId(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As DeptorDS
            Dim result As New DeptorDS()
            Adapter(transaction).FillByManProcId(result.Deptor, manProcId)
            Return result
        End Function

        ''' <summary>All debtors, or only those with a procedure that is not closed.</summary>
        Public Shared Function GetAll(ByVal showAll As Boolean, Optional ByVal connection As IDbConnection = Nothing) As DeptorDS
            Dim result As New DeptorDS()
            Adapter(Nothing, connection).Fill(result.Deptor, showAll)
            Return result
        End Function

        ''' <summary>The debtors that are not closed.</summary>
        Public Shared Function GetOpened() As DeptorDS
            Return Find("(D.closed IS NULL OR D.closed = @p0) ORDER BY D.name", False)
        End Function

        ''' <summary>The debtors whose condition (a WHERE clause on D, written by the caller) holds; all of them, or only those with an open procedure.</summary>
        Public Shared Function GetAllByFilter(ByVal showAll As Boolean, ByVal where As String) As DeptorDS
            Dim condition As String = If(where, String.Empty).Trim()
            If condition.StartsWith("WHERE ", StringComparison.OrdinalIgnoreCase) Then condition = condition.Substring(6)
            If condition = String.Empty Then condition = "1 = 1"
            If Not showAll Then condition = "(" & condition & ") AND D.deptor_id IN (SELECT MP.deptor_id FROM ManagerProcedure AS MP WHERE MP.closed = @p0)"
            Return Find(condition & " ORDER BY D.name", False)
        End Function

        ''' <summary>The debtors of a manager's procedures (all, or those with an open procedure).</summary>
        Public Shared Function GetByManagerId(ByVal managerId As Guid, Optional ByVal showClosed As Boolean = True, Optional ByVal connection As IDbConnection = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As DeptorDS
            Dim result As New DeptorDS()
            Adapter(transaction, connection).FillBy(result.Deptor, If(showClosed, OfManager, "D.deptor_id IN (SELECT MP.deptor_id FROM ManagerProcedure AS MP WHERE MP.manager_id = @p0 AND MP.closed = @p1)") & " ORDER BY D.name", managerId, False)
            Return result
        End Function

        ''' <summary>
        ''' The debtors of a manager's procedures with this name and INN (given in either order),
        ''' other than the given one.
        ''' </summary>
        Public Shared Function GetByNameByInnByManager(ByVal managerId As Guid, ByVal first As String, ByVal second As String, ByVal exceptId As Guid) As DeptorDS
            Return Find(OfManager & " AND D.deptor_id <> @p1 AND ((D.name = @p2 AND D.inn = @p3) OR (D.inn = @p4 AND D.name = @p5))", managerId, exceptId, first, second, first, second)
        End Function

        Public Shared Function GetByNameAndInn(ByVal name As String, ByVal inn As String) As DeptorDS
            Return Find("D.name = @p0 AND D.inn = @p1", name, inn)
        End Function

        Public Shared Function GetCountDebtorsByInn(ByVal inn As String, Optional ByVal transaction As IDbTransaction = Nothing) As Integer
            Return Convert.ToInt32(New BOQuery(transaction).Value("SELECT COUNT(*) FROM Deptor WHERE inn = @p0", inn))
        End Function

        ''' <summary>Each debtor's INN by its id.</summary>
        Public Shared Function GetAllDebtorInns() As Dictionary(Of Guid, String)
            Return GetAll(True).Deptor.ToDictionary(Function(row) row.deptor_id, Function(row) If(row.IsinnNull(), String.Empty, row.inn))
        End Function

        ''' <summary>The debtors of a category, other than the given one, that are the manager's or have no procedure yet.</summary>
        Public Shared Function GetListButProcedureByCategory(ByVal managerId As Guid, ByVal deptorId As Guid, ByVal category As String) As DeptorDS
            Return Find("D.category = @p1 AND D.deptor_id <> @p2 AND (" & OfManager & " OR D.deptor_id NOT IN (SELECT MP.deptor_id FROM ManagerProcedure AS MP)) ORDER BY D.name", managerId, category, deptorId)
        End Function

        ''' <summary>The debtors not of a category, other than the given one, that are the manager's or have no procedure yet.</summary>
        Public Shared Function GetListButProcedureByNotIncludingСategory(ByVal managerId As Guid, ByVal deptorId As Guid, ByVal category As String) As DeptorDS
            Return Find("(D.category IS NULL OR D.category <> @p1) AND D.deptor_id <> @p2 AND (" & OfManager & " OR D.deptor_id NOT IN (SELECT MP.deptor_id FROM ManagerProcedure AS MP)) ORDER BY D.name", managerId, category, deptorId)
        End Function

        ''' <summary>The categories a debtor may be given: all, or for a developer its own only and for anyone else all but it.</summary>
        Public Shared Function GetCategories() As String()
            Return Categories.ToArray()
        End Function

        Public Shared Function GetCategories(ByVal isBuilder As Boolean) As String()
            If isBuilder Then Return {BuilderCategory}
            Return Categories.Where(Function(c) c <> BuilderCategory).ToArray()
        End Function

        ''' <summary>The text of the scans of a citizen's personal documents (JSON).</summary>
        Public Shared Function GetPersonalDocumentsJSON(ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As String
            Dim value As Object = New BOQuery(transaction, connection).Value("SELECT personal_documents FROM Deptor WHERE deptor_id = @p0", deptorId)
            Return If(value Is Nothing, String.Empty, CStr(value))
        End Function

        Public Shared Sub SavePersonalDocumentsJSON(ByVal json As String, ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing)
            Call New BOQuery(transaction, connection).Run("UPDATE Deptor SET personal_documents = @p0 WHERE deptor_id = @p1", json, deptorId)
        End Sub

        ''' <summary>True when a developer has no buildings and no claims of participants of a construction in its procedures.</summary>
        Public Shared Function IsBuilderEmpty(ByVal deptorId As Guid) As Boolean
            Dim text As String = "SELECT (SELECT COUNT(*) FROM Building AS B INNER JOIN ManagerProcedure AS MP ON MP.manproc_id = B.manproc_id WHERE MP.deptor_id = @p0) + " &
                "(SELECT COUNT(*) FROM CreditorRegistry AS CR INNER JOIN ManagerProcedure AS MP ON MP.manproc_id = CR.manproc_id WHERE MP.deptor_id = @p1 AND (CR.queue = 10 OR CR.queue = 100))"
            Return Convert.ToInt32(New BOQuery().Value(text, deptorId, deptorId)) = 0
        End Function

#End Region

#Region "Names and data"

        ''' <summary>True for a debtor who is a citizen (category "Физическое лицо").</summary>
        Public Shared Function IsPhysical(ByVal row As DeptorRow) As Boolean
            Return Not row.IscategoryNull() AndAlso row.category = PhysicalCategory
        End Function

        Public Shared Function IsBuilder(ByVal row As DeptorRow) As Boolean
            Return Not row.IscategoryNull() AndAlso row.category = BuilderCategory
        End Function

        ''' <summary>True for a debtor who is a developer; False for none or an unknown one.</summary>
        Public Shared Function IsBuilder(ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Boolean
            If deptorId = Guid.Empty Then Return False
            Dim ds As New DeptorDS()
            Adapter(transaction).FillById(ds.Deptor, deptorId)
            Return ds.Deptor.Count > 0 AndAlso IsBuilder(ds.Deptor(0))
        End Function

        Private Shared Function Text(ByVal row As DataRow, ByVal column As String) As String
            Return If(row.IsNull(column), String.Empty, Convert.ToString(row(column)).Trim())
        End Function

        Private Shared Function PersonName(ByVal row As DeptorRow) As String
            Return String.Join(" ", {Text(row, "last_name"), Text(row, "first_name"), Text(row, "middle_name")}.Where(Function(p) p <> ""))
        End Function

        ''' <summary>The debtor's name: a citizen's last, first and middle name, else the name.</summary>
        Public Shared Function GetDeptorName(ByVal deptorId As Guid, Optional ByVal connection As IDbConnection = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim ds As New DeptorDS()
            Adapter(transaction, connection).FillById(ds.Deptor, deptorId)
            If ds.Deptor.Count = 0 Then Return String.Empty
            Dim row As DeptorRow = ds.Deptor(0)
            If IsPhysical(row) Then
                Dim fio As String = PersonName(row)
                If fio <> "" Then Return fio
            End If
            Return If(row.IsnameNull(), String.Empty, row.name)
        End Function

        ''' <summary>A citizen as "Фамилия И.О.", anyone else by the (short) name.</summary>
        Public Shared Function GetShortDebtorName(ByVal row As DeptorRow) As String
            If IsPhysical(row) AndAlso Text(row, "last_name") <> "" Then
                Return (Text(row, "last_name") & " " & String.Concat({Text(row, "first_name"), Text(row, "middle_name")}.Where(Function(p) p <> "").Select(Function(p) p(0) & "."))).Trim()
            End If
            Return Text(row, "name")
        End Function

        ''' <summary>The full name of the head (director) of a debtor organization.</summary>
        Public Shared Function GetDebtorManagerFullName(ByVal row As DeptorRow) As String
            Return String.Join(" ", {Text(row, "manager_lastname"), Text(row, "manager_firstname"), Text(row, "manager_middlename")}.Where(Function(p) p <> ""))
        End Function

        ''' <summary>The debtor's head: the full name, or "Фамилия И.О.".</summary>
        Public Shared Function GetDeptorManagerName(ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal fullName As Boolean = True) As String
            Dim ds As New DeptorDS()
            Adapter(transaction).FillById(ds.Deptor, deptorId)
            If ds.Deptor.Count = 0 Then Return String.Empty
            Dim row As DeptorRow = ds.Deptor(0)
            If fullName Then Return GetDebtorManagerFullName(row)
            Return (Text(row, "manager_lastname") & " " & String.Concat({Text(row, "manager_firstname"), Text(row, "manager_middlename")}.Where(Function(p) p <> "").Select(Function(p) p(0) & "."))).Trim()
        End Function

        ''' <summary>
        ''' The debtor's address as text: where a citizen actually lives (fact) or the registered one,
        ''' from the given data set when the debtor is in it.
        ''' </summary>
        Public Shared Function GetDeptorAddress(ByVal deptorId As Guid, Optional ByVal ds As DeptorDS = Nothing, Optional ByVal fact As Boolean = False) As String
            Dim row As DeptorRow = If(ds Is Nothing, Nothing, ds.Deptor.FirstOrDefault(Function(r) r.deptor_id = deptorId))
            If row Is Nothing Then row = GetById(deptorId).Deptor.FirstOrDefault()
            If row Is Nothing Then Return String.Empty
            If fact Then Return StringUtils.Address(Text(row, "post_index2"), Text(row, "region2"), Text(row, "city2"), Text(row, "a_address2"))
            If Text(row, "fulladdress") <> "" Then Return Text(row, "fulladdress")
            Return StringUtils.Address(Text(row, "post_index"), Text(row, "region1"), Text(row, "city"), Text(row, "a_address"))
        End Function

        ''' <summary>A message that a debtor named so already exists (with its INN).</summary>
        Public Shared Function PrepareMessage(ByVal ds As DeptorDS, ByVal name As String) As String
            Dim inns As IEnumerable(Of String) = ds.Deptor.Where(Function(r) Not r.IsinnNull() AndAlso r.inn <> "").Select(Function(r) r.inn).Distinct()
            Return String.Format("Должник «{0}» уже существует{1}.", name, If(inns.Any(), " (ИНН " & String.Join(", ", inns) & ")", ""))
        End Function

        ''' <summary>The debtor's data with the declined names.</summary>
        Public Shared Function GetDebtorInfo(ByVal deptorId As Guid) As DebtorFullInfo
            Dim row As DeptorRow = GetById(deptorId).Deptor.FirstOrDefault()
            Return If(row Is Nothing, Nothing, GetDebtorInfo(row))
        End Function

        Public Shared Function GetDebtorInfo(ByVal row As DeptorRow) As DebtorFullInfo
            Dim info As DebtorFullInfo = GetShortDebtorInfo(row)
            Dim declined = If(info.FullName = "", Nothing, DeclensionUtils.Morpher.Проанализировать(info.FullName))
            If declined IsNot Nothing AndAlso IsPhysical(row) Then
                info.FullNameGenetive = declined.Родительный
                info.FullNameDative = declined.Дательный
                info.FullNameAblative = declined.Творительный
            Else
                info.FullNameGenetive = info.FullName
                info.FullNameDative = info.FullName
                info.FullNameAblative = info.FullName
            End If
            info.ShortNameGenetive = If(IsPhysical(row), info.FullNameGenetive, info.ShortName)
            Dim director As String = info.DirectorFullName
            Dim directorDeclined = If(director = "", Nothing, DeclensionUtils.Morpher.Проанализировать(director))
            info.DirectorFullNameDative = If(directorDeclined Is Nothing, director, directorDeclined.Дательный)
            Return info
        End Function

        ''' <summary>The same as GetDebtorInfo.</summary>
        Public Shared Function GetDebtorInfo2(ByVal row As DeptorRow) As DebtorFullInfo
            Return GetDebtorInfo(row)
        End Function

        ''' <summary>The debtor's data without the declined names.</summary>
        Public Shared Function GetShortDebtorInfo(ByVal deptorId As Guid) As DebtorFullInfo
            Dim row As DeptorRow = GetById(deptorId).Deptor.FirstOrDefault()
            Return If(row Is Nothing, Nothing, GetShortDebtorInfo(row))
        End Function

        Private Shared Function GetShortDebtorInfo(ByVal row As DeptorRow) As DebtorFullInfo
            Dim physical As Boolean = IsPhysical(row)
            Dim address As String = GetDeptorAddress(row.deptor_id, DirectCast(row.Table.DataSet, DeptorDS))
            Return New DebtorFullInfo() With {
                .Id = row.deptor_id,
                .FullName = If(physical AndAlso PersonName(row) <> "", PersonName(row), If(Text(row, "fullname") <> "", Text(row, "fullname"), Text(row, "name"))),
                .ShortName = GetShortDebtorName(row),
                .LastName = Text(row, "last_name"),
                .FirstName = Text(row, "first_name"),
                .MiddleName = Text(row, "middle_name"),
                .BirthDate = If(row.Isdate_birthNull(), String.Empty, row.date_birth.ToShortDateString()),
                .BirthPlace = Text(row, "place_birth"),
                .SNILS = Text(row, "snils"),
                .INN = Text(row, "inn"),
                .OGRN = Text(row, "ogrn"),
                .KPP = Text(row, "kpp"),
                .JuridicalAddress = New DebtorAddress() With {
                    .PostIndex = Text(row, "post_index"),
                    .Subject = New DebtorAddressField() With {.Text = Text(row, "region1")},
                    .City = New DebtorAddressField() With {.Text = Text(row, "city")},
                    .Street = New DebtorAddressField() With {.Text = Text(row, "a_address")},
                    .AddressString = address},
                .PostAddress = StringUtils.Address(Text(row, "post_index2"), Text(row, "region2"), Text(row, "city2"), Text(row, "a_address2")),
                .PostRegion = Text(row, "region2"),
                .DirectorLastName = Text(row, "manager_lastname"),
                .DirectorFirstName = Text(row, "manager_firstname"),
                .DirectorMiddleName = Text(row, "manager_middlename"),
                .DirectorFullName = GetDebtorManagerFullName(row),
                .PassportData = New DebtorPassportData() With {.Passport = New DebtorPassport() With {
                    .Serial = Text(row, "passport_series"), .Number = Text(row, "passport_number"), .GivenBy = Text(row, "passport_given"),
                    .GivenCode = Text(row, "passport_code"), .GivenDate = If(row.Ispassport_dateNull(), String.Empty, row.passport_date.ToShortDateString())}},
                .Fax = Text(row, "fax"),
                .CellPhone = Text(row, "celphone"),
                .Phone = Text(row, "phone"),
                .Sex = Not row.IssexNull() AndAlso row.sex,
                .Email = Text(row, "email")}
        End Function

#End Region

#Region "Creating, saving, deleting"

        ''' <summary>A new debtor row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewDeptorRow(ByVal ds As DeptorDS) As DeptorRow
            Dim row As DeptorRow = ds.Deptor.NewDeptorRow()
            row.deptor_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>Saves the new debtor of the data set (its first row) and returns its id.</summary>
        Public Shared Function Create(ByVal ds As DeptorDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As DeptorRow = ds.Deptor(0)
            If row.RowState = DataRowState.Detached Then ds.Deptor.AddDeptorRow(row)
            If row.deptor_id = Guid.Empty Then row.deptor_id = Guid.NewGuid()
            Adapter(transaction).Update(ds.Deptor)
            Return row.deptor_id
        End Function

        ''' <summary>
        ''' Whether a save goes the current way for the licence mode the program runs in; any mode
        ''' (a value given) does.
        ''' </summary>
        Public Shared Function NeedUseNewMethod(ByVal mode As Object) As Boolean
            Return mode IsNot Nothing
        End Function

        ''' <summary>Writes the changed debtor rows.</summary>
        Public Shared Sub Update(ByVal ds As DeptorDS, Optional ByVal useNewMethod As Boolean = False)
            Adapter().Update(ds.Deptor)
        End Sub

        ''' <summary>The debtor is closed (all its procedures ended) or open again.</summary>
        Public Shared Sub Close(ByVal deptorId As Guid, ByVal closed As Boolean)
            Call New BOQuery().Run("UPDATE Deptor SET closed = @p0 WHERE deptor_id = @p1", closed, deptorId)
        End Sub

        Public Shared Sub SetCategoryBuilder(ByVal deptorId As Guid)
            Call New BOQuery().Run("UPDATE Deptor SET category = @p0 WHERE deptor_id = @p1", BuilderCategory, deptorId)
        End Sub

        ''' <summary>A developer is no longer one: its category is cleared.</summary>
        Public Shared Sub SetCategoryEmpty(ByVal deptorId As Guid)
            Call New BOQuery().Run("UPDATE Deptor SET category = NULL WHERE deptor_id = @p0", deptorId)
        End Sub

        ''' <summary>
        ''' Brings the manager's data back to his licence data: the procedures of the debtors the
        ''' correction journal names (ManagerBO.MakeCorrectionJournal) are deleted with all they hold.
        ''' </summary>
        Public Shared Sub RestoreDeptors(ByVal managerId As Guid, ByVal journal As CorrectionInfo)
            For Each entry As CorrectionInfo.Entry In journal.Deptors
                ManagerProcedureBO.CascadeDelete(managerId, entry.ProcedureId, entry.DeptorId)
            Next
        End Sub

        Public Shared Sub Delete(ByVal deptorId As Guid)
            Dim ds As DeptorDS = GetById(deptorId)
            For Each row As DeptorRow In ds.Deptor.ToList()
                row.Delete()
            Next
            Adapter().Update(ds.Deptor)
        End Sub

#End Region

    End Class

End Namespace
