Imports System.Data
Imports GARTARO.Filters.Core

Namespace FO

    ''' <summary>Builds a list's filter fields over one table of the database (its real name, as the list's select names it).</summary>
    Friend NotInheritable Class SpecsBuilder

        Private ReadOnly _table As String
        Private ReadOnly _title As String
        Public ReadOnly Specs As FilterItemsSpecs

        Public Sub New(ByVal table As String, ByVal title As String)
            _table = table
            _title = title
            Specs = New FilterItemsSpecs(AMADataMap.Current.Table(table, title))
        End Sub

        Public Function Text(ByVal column As String, ByVal title As String) As SFISpec
            Return New SFISpec(Specs, FOHelper.Column(_table, _title, column, SqlDbType.NVarChar, title), title)
        End Function

        Public Function Number(ByVal column As String, ByVal title As String, Optional ByVal format As NFISpec.NFISubFormat = NFISpec.NFISubFormat.Integer) As NFISpec
            Return New NFISpec(Specs, FOHelper.Column(_table, _title, column, If(format = NFISpec.NFISubFormat.Integer, SqlDbType.Int, SqlDbType.Decimal), title), title, format)
        End Function

        Public Function [Date](ByVal column As String, ByVal title As String) As DFISpec
            Return New DFISpec(Specs, FOHelper.Column(_table, _title, column, SqlDbType.DateTime, title), title)
        End Function

        Public Function Flag(ByVal column As String, ByVal title As String) As BFISpec
            Return New BFISpec(Specs, FOHelper.Column(_table, _title, column, SqlDbType.Bit, title), title)
        End Function

    End Class

    ''' <summary>The filters of the incoming mail (MailIn): date received, number, sender, document, notes, in the report.</summary>
    Public NotInheritable Class MailInFO
        Inherits BaseFO

        Private Shared ReadOnly _builder As SpecsBuilder = Build()
        Private Shared _inReport As BFISpec
        Private Shared ReadOnly _instance As New MailInFO()

        Private Shared Function Build() As SpecsBuilder
            Dim b As New SpecsBuilder("MailIn", "Входящая корреспонденция")
            b.Date("receipt_date", "Дата получения")
            b.Text("mail_number", "Номер")
            b.Text("sender", "Отправитель")
            b.Text("document_name", "Наименование документа")
            b.Text("notes", "Примечание")
            _inReport = b.Flag("include_report", "Включается в отчёт")
            Return b
        End Function

        Private Sub New()
            MyBase.New(_builder.Specs, "Вся входящая корреспонденция")
            AddPredefined(FOHelper.Filter(F, "Включаемая в отчёт", _inReport.CreateField(True, True)))
        End Sub

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return _builder.Specs
            End Get
        End Property

        Public Shared ReadOnly Property Instance As MailInFO
            Get
                Return _instance
            End Get
        End Property

    End Class

    ''' <summary>The filters of the outgoing mail (MailOut): date sent, number, document, track number, notes, returned, in the report.</summary>
    Public NotInheritable Class MailOutFO
        Inherits BaseFO

        Private Shared ReadOnly _builder As SpecsBuilder = Build()
        Private Shared _inReport As BFISpec
        Private Shared _returned As BFISpec
        Private Shared ReadOnly _instance As New MailOutFO()

        Private Shared Function Build() As SpecsBuilder
            Dim b As New SpecsBuilder("MailOut", "Исходящая корреспонденция")
            b.Date("send_date", "Дата отправки")
            b.Text("mail_number", "Номер")
            b.Text("document_name", "Наименование документа")
            b.Text("post_track_number", "Почтовый идентификатор")
            b.Text("notes", "Примечание")
            _returned = b.Flag("is_return", "Возвращено отправителю")
            _inReport = b.Flag("include_report", "Включается в отчёт")
            Return b
        End Function

        Private Sub New()
            MyBase.New(_builder.Specs, "Вся исходящая корреспонденция")
            AddPredefined(FOHelper.Filter(F, "Включаемая в отчёт", _inReport.CreateField(True, True)))
            AddPredefined(FOHelper.Filter(F, "Возвращённая отправителю", _returned.CreateField(True, True)))
        End Sub

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return _builder.Specs
            End Get
        End Property

        Public Shared ReadOnly Property Instance As MailOutFO
            Get
                Return _instance
            End Get
        End Property

    End Class

    ''' <summary>The filters of the registers of sent mail (MailRegistry): number, name, date sent, kind of mail, notes.</summary>
    Public NotInheritable Class MailRegistryFO
        Inherits BaseFO

        Private Shared ReadOnly _builder As SpecsBuilder = Build()
        Private Shared ReadOnly _instance As New MailRegistryFO()

        Private Shared Function Build() As SpecsBuilder
            Dim b As New SpecsBuilder("MailRegistry", "Реестры почтовых отправлений")
            b.Number("registry_number", "Номер реестра")
            b.Text("registry_name", "Наименование реестра")
            b.Date("send_date", "Дата отправки")
            b.Text("mail_type", "Вид отправления")
            b.Text("notes", "Примечание")
            Return b
        End Function

        Private Sub New()
            MyBase.New(_builder.Specs, "Все реестры")
        End Sub

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return _builder.Specs
            End Get
        End Property

        Public Shared ReadOnly Property Instance As MailRegistryFO
            Get
                Return _instance
            End Get
        End Property

    End Class

    ''' <summary>The filters of the agreements (MailOther rows): date, number, counterparty, document, sum, notes.</summary>
    Public NotInheritable Class MailAgreementFO
        Inherits BaseFO

        Private Shared ReadOnly _builder As SpecsBuilder = Build()
        Private Shared ReadOnly _instance As New MailAgreementFO()

        Private Shared Function Build() As SpecsBuilder
            Dim b As New SpecsBuilder("MailOther", "Договоры")
            b.Date("send_date", "Дата")
            b.Text("mail_number", "Номер")
            b.Text("contact_name", "Контрагент")
            b.Text("document_name", "Наименование документа")
            b.Number("summ", "Сумма", NFISpec.NFISubFormat.Currency)
            b.Text("notes", "Примечание")
            Return b
        End Function

        Private Sub New()
            MyBase.New(_builder.Specs, "Все договоры")
        End Sub

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return _builder.Specs
            End Get
        End Property

        Public Shared ReadOnly Property Instance As MailAgreementFO
            Get
                Return _instance
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The filters of the estate (ItemList): name, numbers, values, sold and excluded; ready-made:
    ''' not sold, sold, excluded from the estate.
    ''' </summary>
    Public NotInheritable Class ItemListFO
        Inherits BaseFO

        Private Shared ReadOnly _builder As SpecsBuilder = Build()
        Private Shared _sold As BFISpec
        Private Shared _excluded As BFISpec
        Private Shared ReadOnly _instance As New ItemListFO()

        Private Shared Function Build() As SpecsBuilder
            Dim b As New SpecsBuilder("ItemList", "Конкурсная масса")
            b.Text("name", "Наименование")
            b.Number("item_number", "Номер")
            b.Text("inventory_number", "Инвентарный номер")
            b.Number("price_balance", "Балансовая стоимость", NFISpec.NFISubFormat.Currency)
            b.Number("price_estimation", "Оценочная стоимость", NFISpec.NFISubFormat.Currency)
            b.Date("date_sold", "Дата реализации")
            _sold = b.Flag("item_sold", "Реализовано")
            _excluded = b.Flag("item_exclude", "Исключено из конкурсной массы")
            Return b
        End Function

        Private Sub New()
            MyBase.New(_builder.Specs, "Всё имущество")
            AddPredefined(FOHelper.Filter(F, "Нереализованное имущество", _sold.CreateField(False, True)))
            AddPredefined(FOHelper.Filter(F, "Реализованное имущество", _sold.CreateField(True, True)))
            AddPredefined(FOHelper.Filter(F, "Исключенное из конкурсной массы", _excluded.CreateField(True, True)))
        End Sub

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return _builder.Specs
            End Get
        End Property

        Public Shared ReadOnly Property Instance As ItemListFO
            Get
                Return _instance
            End Get
        End Property

    End Class

End Namespace

''' <summary>
''' The filters of the accounting lists (AccountTransaction rows): date, sum, category and
''' subcategory, payer, document, basis, notes, shown in the report; the second choice: all, those
''' shown in the report, those left out of it.
''' </summary>
Public NotInheritable Class AccountingFO
    Inherits FO.BaseFO

    Private Shared ReadOnly _builder As FO.SpecsBuilder = Build()
    Private Shared _inReport As GARTARO.Filters.Core.BFISpec
    Private Shared ReadOnly _instance As New AccountingFO()

    Private Shared Function Build() As FO.SpecsBuilder
        Dim b As New FO.SpecsBuilder("AccountTransaction", "Операции по счетам")
        b.Date("transaction_date", "Дата операции")
        b.Number("amount", "Сумма", GARTARO.Filters.Core.NFISpec.NFISubFormat.Currency)
        b.Text("category", "Категория")
        b.Text("subcategory", "Подкатегория")
        b.Text("payer", "Плательщик (получатель)")
        b.Text("docnum", "Номер документа")
        b.Date("docdate", "Дата документа")
        b.Text("payment_basing", "Основание платежа")
        b.Text("notes", "Примечание")
        _inReport = b.Flag("show_in_report", "Отображается в отчёте")
        Return b
    End Function

    Private Sub New()
        MyBase.New(_builder.Specs, "Все операции")
        AddSecond(New GARTARO.Filters.Core.NamedCustomDBFilter(F, "Все"))
        AddSecond(FO.FOHelper.Filter(F, "Отображаемые в отчёте", _inReport.CreateField(True, True)))
        AddSecond(FO.FOHelper.Filter(F, "Не отображаемые в отчёте", _inReport.CreateField(False, True)))
    End Sub

    Public Shared ReadOnly Property F As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return _builder.Specs
        End Get
    End Property

    ''' <summary>The same fields as F.</summary>
    Public Shared ReadOnly Property MyFilterSpecs As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return _builder.Specs
        End Get
    End Property

    Public Shared ReadOnly Property Instance As AccountingFO
        Get
            Return _instance
        End Get
    End Property

End Class
