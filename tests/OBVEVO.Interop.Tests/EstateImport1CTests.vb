Imports System.Windows.Forms
Imports Npgsql
Imports OBVEVO.Data
Imports OBVEVO.Interop

''' <summary>
''' The import of the estate's money from 1C 7.7 (Km_Import_1c, "Денежные средства"): the bank balances, then the
''' cash; the choice dialog answered as the user does, 1C being the stand-in over a registered base.
''' </summary>
<Collection("database")>
Public Class EstateImport1CTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _infobase As Infobase1C

    Public Sub New()
        _infobase = New Infobase1C(
            "<infobase calculatedTo='2024-03-31'><enum name='ГруппыОС'><value id='Здания' present='Здания'/></enum><enum name='ВидыСчетов'><value id='Расчетный' present='Расчетный'/></enum>" &
            "<catalog name='Банки'><attr name='Адрес' type='s'/><attr name='Телефоны' type='s'/><attr name='КоррСчет' type='s'/>" &
            "<item code='044525225' description='ПАО Банк'><v name='КоррСчет'>30101810400000000225</v></item></catalog>" &
            "<catalog name='БанковскиеСчета'><attr name='Номер' type='s'/><attr name='БанкОрганизации' type='Справочник.Банки'/><attr name='ТипСчета' type='Перечисление.ВидыСчетов'/>" &
            "<item code='001' description='Расчетный'><v name='Номер'>40702810000000000001</v><v name='БанкОрганизации'>044525225</v><v name='ТипСчета'>Расчетный</v></item></catalog>" &
            "<entry date='2024-03-05' debit='51' debitSubconto='БанковскиеСчета:001' credit='62' sum='1000'/>" &
            "<entry date='2024-03-06' debit='50' credit='62' sum='300'/>" &
            "</infobase>")
    End Sub

    ''' <summary>A debtor's procedure, the debtor's bank (BIK and correspondent account as the import matches them) and its account there.</summary>
    Private Shared Function NewProcedureWithBank() As Guid
        Dim manProcId = Guid.NewGuid(), deptorId = Guid.NewGuid(), bankId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО Ромашка')", deptorId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2)", manProcId, deptorId, #1/1/2024#)
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, type_id, lastname, firstname, middlename) VALUES (@p0, @p1, 'ПАО Банк', '044525225', '30101810400000000225')",
                bankId, DBCommon.GetGuid(DBCommon.ContactType.Bank))
        SchemaDatabase.Execute("INSERT INTO DeptorContacts (deptor_id, contact_id) VALUES (@p0, @p1)", deptorId, bankId)
        SchemaDatabase.Execute("INSERT INTO DeptorAccount (deptor_account_id, deptor_id, account_contact_id, account, is_close) VALUES (@p0, @p1, @p2, '40702810000000000001', false)",
                Guid.NewGuid(), deptorId, bankId)
        Return manProcId
    End Function

    <Fact>
    Public Sub TheBankBalancesAndTheCashAreBothSaved()
        Dim manProcId = NewProcedureWithBank()

        Using owner As New Form()
            ' The choice dialog: money, on the date the totals are calculated to.
            Dim timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim dialog = Application.OpenForms.OfType(Of FormMassaImport1C)().FirstOrDefault()
                                       If dialog Is Nothing Then Return
                                       timer.Stop()
                                       Dim kind = DirectCast(dialog.Controls.Find("ComboBoxKmImport", True)(0), ComboBox)
                                       kind.SelectedItem = "Денежные средства"
                                       dialog.Controls.Find("txtDate", True)(0).Text = "31.03.2024"
                                       dialog.DialogResult = DialogResult.OK
                                   End Sub
            timer.Start()
            Using import As New Km_Import_1c(owner, manProcId)
                import.Import()
            End Using
        End Using

        Dim items = BO.ItemListBO.GetByGroup(manProcId, DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets)).ItemList.OrderBy(Function(i) i.type6).ToList()
        Assert.Equal({(0, 300.0), (1, 1000.0)}, items.Select(Function(i) (i.type6, i.item_sum)))
    End Sub

    ''' <summary>
    ''' The money pass looks for the debtor's banks last when it is made: the statement its connection ran last
    ''' (pg_stat_activity, read over a second connection) holds the bank type as a parameter, not its id.
    ''' </summary>
    <Fact>
    Public Sub TheMoneyPassFindsTheDebtorsBanksWithTheBankTypeAsAParameter()
        Dim recipient As New KmImport.MoneyImportBO(NewProcedureWithBank(), #3/31/2024#)
        Dim program = DirectCast(DB.g_Connection, NpgsqlConnection)
        Using watcher = DirectCast(DirectCast(program, ICloneable).Clone(), NpgsqlConnection), command As New NpgsqlCommand("SELECT query FROM pg_stat_activity WHERE pid = @pid", watcher)
            watcher.Open()
            command.Parameters.AddWithValue("pid", program.ProcessID)
            Dim statement = CStr(command.ExecuteScalar())
            Assert.Contains("DeptorContacts", statement)
            Assert.DoesNotContain(DBCommon.GetGuid(DBCommon.ContactType.Bank).ToString(), statement)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _infobase.Dispose()
        _database.Dispose()
    End Sub
End Class
