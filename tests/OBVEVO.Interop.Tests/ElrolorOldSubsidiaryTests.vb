Imports System.Globalization
Imports System.Windows.Forms
Imports GARTARO.Subsidiary.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.Interop

''' <summary>
''' The EFRSB menu's four subsidiary-liability messages (MainController's commands call Elrolor's) put the claims
''' of the procedure's older list, one JSON field as the subsidiary module writes it (ProsecutionBO.UpdateOldProsecutions),
''' into the text of the message editor; the editor is read, then cancelled.
''' </summary>
<Collection("database")>
Public Class ElrolorOldSubsidiaryTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manager As Guid = Guid.NewGuid()
    Private ReadOnly _debtor As Guid = Guid.NewGuid()
    Private ReadOnly _procedure As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
    Private ReadOnly _sum As String = String.Format(New CultureInfo("ru-RU"), "{0:#,0.00}", 1500000D)

    Public Sub New()
        ' the program runs with the Russian culture (dates as dd.MM.yyyy)
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("ru-RU")
        Dim court = Guid.NewGuid(), manProcId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, inn, snils, c_address, memberof, sro_ogrn, sro_inn, sro_address) " &
                               "VALUES (@p0, 'Петров', 'Пётр', 'Петрович', true, '771234567890', '12345678901', 'г. Москва, ул. Тверская, д. 1', 'Ассоциация СРО «Содействие»', '1025203032150', '5260111600', 'г. Москва, ул. Садовая, д. 3')", _manager)
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name, fullname, inn, ogrn, okpo, phone_code, phone, post_index, region1, city, a_address, city2, a_address2) " &
                               "VALUES (@p0, 'ООО «Ромашка»', 'Общество с ограниченной ответственностью «Ромашка»', '7701234567', '1027700000001', '', '', '', '125009', 'г. Москва', 'г. Москва', 'ул. Садовая, д. 2', 'г. Москва', 'ул. Садовая, д. 2')", _debtor)
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, type_id, lastname) VALUES (@p0, @p1, 'Арбитражный суд города Москвы')", court, DBCommon.GetGuid(DBCommon.ContactType.Court))
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, contact_id, verdict_id, verdict_def_id, procedure_start, beginFoundation, begin_foundation_court, appointFoundation, appoint_foundation_court, is_iomanager) " &
                               "VALUES (@p0, @p1, @p2, @p3, @p4, 'А40-1234/2018', 'А40-1234/2018', @p5, 0, '', -1, '', false)", manProcId, _manager, _procedure, _debtor, court, #9/1/2018#)
        Call New ProsecutionBO(DB.g_Connection, manProcId).UpdateOldProsecutions({New SubsidiaryInfo With {.Номер = 1, .ПривлечённыеЛица = "Иванова И.И., Сидорова С.С.",
            .ДатаТребований = #3/15/2019#, .СуммаТребований = 1500000D, .Результат = "Привлечь к субсидиарной ответственности", .НесколькоПривлекаемыхЛиц = True}})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub

    ''' <summary>Runs a message command of the menu; the text of the editor it opens.</summary>
    Private Function EditorText(command As Action(Of Guid, Guid, Guid, IWin32Window)) As String
        Dim text As String = Nothing
        Using owner As New Form(), timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim editor = Application.OpenForms.OfType(Of FormElrolorMessageEdit)().FirstOrDefault()
                                       If editor Is Nothing Then Return
                                       text = editor.GetMessageText
                                       editor.DialogResult = DialogResult.Cancel
                                   End Sub
            timer.Start()
            command(_manager, _procedure, _debtor, owner)
        End Using
        Return text
    End Function

    <Fact>
    Public Sub TheDeclarationNamesTheOlderClaimsDatePersonsAndSum()
        Dim text = EditorText(AddressOf Elrolor.ElrolorDeclarationPersonSusidiaryMessage)

        Assert.Contains("Настоящим сообщаю, что 15.03.2019 г.", text)
        Assert.Contains("о привлечении Иванова И.И., Сидорова С.С. к субсидиарной ответственности солидарно по обязательствам ООО «Ромашка».", text)
        Assert.Contains("Размер ответственности: " & _sum & " руб.", text)
    End Sub

    <Fact>
    Public Sub TheCourtActNamesTheOlderClaimsResultPersonsAndSum()
        Dim text = EditorText(AddressOf Elrolor.DoElrolorActPersonSubsidiaryMessage)

        Assert.Contains("о привлечении Иванова И.И., Сидорова С.С. к субсидиарной ответственности удовлетворено. Размер ответственности составил " & _sum & " руб. солидарно.", text)
    End Sub

    <Fact>
    Public Sub TheChangeOfTheCreditorsChoiceNamesTheOlderClaimsPersons()
        Dim text = EditorText(AddressOf Elrolor.ElrolorChangeCreditorChoiceRightSubsidiaryMessage)

        Assert.Contains("право требования к Иванова И.И., Сидорова С.С. о привлечении к субсидиарной ответственности", text)
    End Sub

    <Fact>
    Public Sub TheCreditorsChoiceNamesTheOlderClaimsPersonsAndSum()
        Dim text = EditorText(AddressOf Elrolor.DoElrolorCreditorChoiceRightSubsidiaryMessage)

        Assert.Contains("доказано наличие оснований для привлечения  Иванова И.И., Сидорова С.С. к субсидиарной ответственности по обязательствам ООО «Ромашка». Размер ответственности составил " & _sum & " руб. солидарно.", text)
    End Sub
End Class
