Imports System.Windows.Forms
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Interop

''' <summary>
''' The import of the estate's money from 1C 7.7 cancelled by the user in its progress dialog, over a base with
''' many bank accounts so that the pass is still running when Cancel is pressed.
''' </summary>
<Collection("database")>
Public Class EstateImport1CCancelTests
    Implements IDisposable

    Private Const Accounts As Integer = 3000
    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _infobase As Infobase1C

    Public Sub New()
        Dim items As New Text.StringBuilder(), entries As New Text.StringBuilder()
        For i = 1 To Accounts
            items.AppendFormat("<item code='{0}' description='Расчетный'><v name='Номер'>40702810{1:D12}</v><v name='БанкОрганизации'>044525225</v><v name='ТипСчета'>Расчетный</v></item>", i, i)
            entries.AppendFormat("<entry date='2024-03-05' debit='51' debitSubconto='БанковскиеСчета:{0}' credit='62' sum='1000'/>", i)
        Next
        _infobase = New Infobase1C(
            "<infobase calculatedTo='2024-03-31'><enum name='ГруппыОС'><value id='Здания' present='Здания'/></enum><enum name='ВидыСчетов'><value id='Расчетный' present='Расчетный'/></enum>" &
            "<catalog name='Банки'><attr name='Адрес' type='s'/><attr name='Телефоны' type='s'/><attr name='КоррСчет' type='s'/>" &
            "<item code='044525225' description='ПАО Банк'><v name='КоррСчет'>30101810400000000225</v></item></catalog>" &
            "<catalog name='БанковскиеСчета'><attr name='Номер' type='s'/><attr name='БанкОрганизации' type='Справочник.Банки'/><attr name='ТипСчета' type='Перечисление.ВидыСчетов'/>" &
            items.ToString() & "</catalog>" & entries.ToString() & "</infobase>")
    End Sub

    <Fact>
    Public Sub ACancelledMoneyImportSavesNoBalance()
        Dim manProcId = Guid.NewGuid(), deptorId = Guid.NewGuid(), bankId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО Ромашка')", deptorId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2)", manProcId, deptorId, #1/1/2024#)
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, type_id, lastname, firstname, middlename) VALUES (@p0, @p1, 'ПАО Банк', '044525225', '30101810400000000225')",
                bankId, DBCommon.GetGuid(DBCommon.ContactType.Bank))
        SchemaDatabase.Execute("INSERT INTO DeptorContacts (deptor_id, contact_id) VALUES (@p0, @p1)", deptorId, bankId)
        SchemaDatabase.Execute("INSERT INTO DeptorAccount (deptor_account_id, deptor_id, account_contact_id, account, is_close) " &
                "SELECT gen_random_uuid(), @p0, @p1, '40702810' || lpad(i::text, 12, '0'), false FROM generate_series(1, @p2) i", deptorId, bankId, Accounts)

        Using owner As New Form()
            ' The choice dialog as in the import of money; then, once the balances are coming in, Cancel in the
            ' progress dialog, answered Yes.
            Dim stage = 0
            Dim timer As New Timer() With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       Dim open = Application.OpenForms.Cast(Of Form)().ToList()
                                       Dim choice = open.OfType(Of FormMassaImport1C)().FirstOrDefault()
                                       Dim progress = open.OfType(Of FormProgress)().FirstOrDefault(Function(f) f.Visible)
                                       Dim question = open.FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox") AndAlso f.Visible)
                                       If stage = 0 AndAlso choice IsNot Nothing Then
                                           stage = 1
                                           DirectCast(choice.Controls.Find("ComboBoxKmImport", True)(0), ComboBox).SelectedItem = "Денежные средства"
                                           choice.Controls.Find("txtDate", True)(0).Text = "31.03.2024"
                                           choice.DialogResult = DialogResult.OK
                                       ElseIf stage = 1 AndAlso progress IsNot Nothing AndAlso progress.Controls.OfType(Of Label)().First().Text.StartsWith("Остатки") Then
                                           stage = 2
                                           ' Clicked after this tick returns, so the timer still ticks while the question is open.
                                           Dim cancel = progress.Controls.OfType(Of Button)().First()
                                           progress.BeginInvoke(New Action(AddressOf cancel.PerformClick))
                                       ElseIf stage = 2 AndAlso question IsNot Nothing Then
                                           stage = 3
                                           timer.Stop()
                                           question.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick()
                                       End If
                                   End Sub
            timer.Start()
            Using import As New Km_Import_1c(owner, manProcId)
                import.Import()
                Assert.Equal(3, stage)
            End Using
        End Using

        Assert.Empty(BO.ItemListBO.GetByGroup(manProcId, DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets)).ItemList)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _infobase.Dispose()
        _database.Dispose()
    End Sub
End Class
