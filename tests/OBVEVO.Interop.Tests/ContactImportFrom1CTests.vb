Imports System.Windows.Forms
Imports OBVEVO.Data
Imports OBVEVO.Interop

''' <summary>
''' The import of the banks and counterparties of a 1C 7.7 infobase into the contacts
''' (ContactImportFrom1C with its progress window), 1C being the stand-in over a registered base.
''' </summary>
<Collection("database")>
Public Class ContactImportFrom1CTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _infobase As Infobase1C

    Public Sub New()
        _infobase = New Infobase1C(
            "<infobase calculatedTo='2024-03-31'>" &
            "<enum name='ВидыКонтрагентов'><value id='Физ' present='Физическое лицо'/><value id='Юр' present='Юридическое лицо'/></enum>" &
            "<catalog name='Банки'><attr name='Адрес'/><attr name='Телефоны'/><attr name='КоррСчет'/>" &
            "<item code='044525225' description='ПАО Сбербанк'><v name='Адрес'>117997, г. Москва, ул. Вавилова, 19</v>" &
            "<v name='Телефоны'>(495) 500-55-50</v><v name='КоррСчет'>30101810400000000225</v></item></catalog>" &
            "<catalog name='РасчетныеСчета'><attr name='Номер'/><attr name='БанкОрганизации' type='Справочник.Банки'/>" &
            "<item code='1' description='Основной'><v name='Номер'>40702810900000000001</v><v name='БанкОрганизации'>044525225</v></item></catalog>" &
            "<catalog name='Контрагенты'><attr name='ПолнНаименование'/><attr name='ПочтовыйАдрес'/><attr name='ЮридическийАдрес'/>" &
            "<attr name='Телефоны'/><attr name='ИНН'/><attr name='ОсновнойСчет' type='Справочник.РасчетныеСчета'/>" &
            "<attr name='ВидКонтрагента' type='Перечисление.ВидыКонтрагентов'/>" &
            "<item code='005' description='Ромашка'><v name='ПолнНаименование'>ООО Ромашка</v>" &
            "<v name='ЮридическийАдрес'>170100, г. Тверь, ул. Советская, 5</v><v name='ИНН'>6901234566/690101001</v>" &
            "<v name='ОсновнойСчет'>1</v><v name='ВидКонтрагента'>Юр</v></item>" &
            "<item code='006' description='Иванов'><v name='ПолнНаименование'>ИП Иванов  Иван Иванович</v>" &
            "<v name='ПочтовыйАдрес'>170001, г. Тверь, ул. Ленина, 1</v><v name='ИНН'>690200112202</v><v name='ВидКонтрагента'>Юр</v></item>" &
            "</catalog></infobase>")
    End Sub

    <Fact>
    Public Sub BanksAndCounterpartiesBecomeContacts()
        Dim import As New ContactImportFrom1C()
        Using owner As New Form()
            Assert.True(import.Import(owner))
        End Using

        Dim contacts = BO.ContactBO.GetAll("", Nothing).Contact.ToDictionary(Function(c) c.lastname)
        Assert.Equal(3, contacts.Count)
        ' A bank keeps its BIK and correspondent account in the name fields, as the bank lookups read them.
        Dim bank = contacts("ПАО Сбербанк")
        Assert.Equal(("044525225", "30101810400000000225", "495", "500-55-50"), (bank.firstname, bank.middlename, bank.phone_code, bank.phone))
        Dim company = contacts("ООО Ромашка")
        Assert.Equal(("6901234566", "690101001"), (company.inn, company.kpp))
        Assert.Equal(("044525225", "40702810900000000001"), (company.bank_bik, company.bank_schet))
        ' The ИП prefix makes a person of the entry and leaves the name's three words.
        Dim person = contacts("Иванов")
        Assert.Equal(DBCommon.GetGuid(DBCommon.ContactType.Person), person.type_id)
        Assert.Equal(("Иван", "Иванович"), (person.firstname, person.middlename))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _infobase.Dispose()
        _database.Dispose()
    End Sub
End Class
