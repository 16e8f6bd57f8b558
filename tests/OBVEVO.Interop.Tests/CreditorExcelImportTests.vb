Imports System.Threading
Imports OBVEVO.Data
Imports OBVEVO.Interop

''' <summary>
''' The import of creditors from a claims register in Excel (ImportCreditor, as the creditor import
''' form runs it) in the mode that adds the register's creditors to the contacts.
''' </summary>
<Collection("database")>
Public Class CreditorExcelImportTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), "register-" & Guid.NewGuid().ToString("N") & ".xlsx")

    <Fact>
    Public Sub CreditorsOfTableOneBecomeContactsOnceByName()
        ExcelSheet.Write(_file,
            New Object() {"Реестр требований кредиторов"},
            New Object() {"Таблица 1"},
            New Object() {"№п/п", "Дата внесения записи о кредиторе", "№ кредитора по реестру", "Ф.И.О. кредитора", "Паспортные данные", "Адрес для направления почтовых уведомлений", "Банковские реквизиты", "Отметка о внесении изменений"},
            New Object() {1, 2, 3, 4, 5, 6, 7, 8},
            New Object() {1, "01.02.2020", 1, "Петров Петр Петрович", "4510 123456 выдан ОВД Тверского района", "125009, г. Москва, ул. Тверская, д. 1", Nothing, Nothing},
            New Object() {2, "01.02.2020", 2, "Сидорова Анна Ивановна", "4511 654321 выдан ОВД Арбат", "119002, г. Москва, ул. Арбат, д. 2", Nothing, Nothing},
            New Object() {3, "01.03.2020", 3, "Петров Петр Петрович", "4510 123456 выдан ОВД Тверского района", Nothing, Nothing, Nothing},
            New Object() {"Итого"})

        Dim import As New ImportCreditor(_file, False, Guid.NewGuid(), 1, 1, True, False)
        import.Import()
        Dim deadline = Date.Now.AddSeconds(60)
        Do Until import.ProcArgs.State = Common.CS.Sys.State.EndProcess
            Assert.True(Date.Now < deadline, "the import did not finish")
            Thread.Sleep(100)
        Loop

        Dim contacts = BO.ContactBO.GetAll("", Nothing).Contact.OrderBy(Function(c) c.lastname).ToList()
        Assert.Equal({"Петров", "Сидорова"}, contacts.Select(Function(c) c.lastname).ToArray())
        Assert.Equal({"Петр", "Анна"}, contacts.Select(Function(c) c.firstname).ToArray())
        Assert.True(contacts.All(Function(c) c.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)))
        Assert.Equal("123456", contacts(0).passport_number)
    End Sub

    <Fact>
    Public Sub ACreditorNotFoundInTheContactsDoesNotStopTheRestOfTheRegister()
        Dim ds As New ContactDS()
        Dim contact = BO.ContactBO.NewContactRow(ds)
        contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
        contact.lastname = "Сидорова"
        contact.firstname = "Анна"
        contact.middlename = "Ивановна"
        ds.Contact.AddContactRow(contact)
        BO.ContactBO.Create(ds)
        ExcelSheet.Write(_file,
            New Object() {"Реестр требований кредиторов"},
            New Object() {"Таблица 1"},
            New Object() {"№п/п", "Дата внесения записи о кредиторе", "№ кредитора по реестру", "Ф.И.О. кредитора", "Паспортные данные", "Адрес для направления почтовых уведомлений", "Банковские реквизиты", "Отметка о внесении изменений"},
            New Object() {1, 2, 3, 4, 5, 6, 7, 8},
            New Object() {1, "01.02.2020", 1, "Петров Петр Петрович", Nothing, Nothing, Nothing, Nothing},
            New Object() {2, "01.02.2020", 2, "Сидорова Анна Ивановна", Nothing, Nothing, Nothing, Nothing},
            New Object() {"Итого"})

        ' The register of queue 1, part 1, in the dry run that only writes the report.
        Dim import As New ImportCreditor(_file, True, Guid.NewGuid(), 1, 1, False, False)
        import.Import()
        Dim deadline = Date.Now.AddSeconds(60)
        Do Until import.ProcArgs.State = Common.CS.Sys.State.EndProcess
            Assert.True(Date.Now < deadline, "the import did not finish")
            Thread.Sleep(100)
        Loop

        Dim report = File.ReadAllText(import.LogReportFile, Text.Encoding.Default)
        Assert.Contains("Кредитор «Петров Петр Петрович» не найден", report)
        Assert.Contains("Кредитор «Сидорова Анна Ивановна» с номером 2 добавлен в реестр", report)
    End Sub

    <Fact>
    Public Sub TheImportFormClosesWithOkWhenTheImportEnds()
        ExcelSheet.Write(_file,
            New Object() {"Реестр требований кредиторов"},
            New Object() {"Таблица 1"},
            New Object() {"№п/п", "Дата внесения записи о кредиторе", "№ кредитора по реестру", "Ф.И.О. кредитора", "Паспортные данные", "Адрес для направления почтовых уведомлений", "Банковские реквизиты", "Отметка о внесении изменений"},
            New Object() {1, 2, 3, 4, 5, 6, 7, 8},
            New Object() {1, "01.02.2020", 1, "Петров Петр Петрович", Nothing, Nothing, Nothing, Nothing},
            New Object() {"Итого"})

        ' The register of queue 1, part 1, in the dry run, started with Next as the user does.
        Using form As New FormCreditorImport(Guid.NewGuid(), 1, 1, False)
            form.Show()
            form.Controls.Find("TextBoxPathExcel", True)(0).Text = _file
            DirectCast(form.Controls.Find("chbSafeMode", True)(0), Windows.Forms.CheckBox).Checked = True
            DirectCast(form.Controls.Find("btnNext", True)(0), Windows.Forms.Button).PerformClick()
            Dim deadline = Date.Now.AddSeconds(60)
            Do While form.Visible AndAlso Date.Now < deadline
                Windows.Forms.Application.DoEvents()
                Thread.Sleep(50)
            Loop
            Assert.False(form.Visible, "the form stayed open")
            Assert.Equal(Windows.Forms.DialogResult.OK, form.DialogResult)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(_file) Then File.Delete(_file)
        _database.Dispose()
    End Sub
End Class
