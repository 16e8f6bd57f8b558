Imports GARTARO.Filters.Core

Namespace FO

    ''' <summary>The filters of the contacts (Contact): names, INN, OGRN, address, phone, e-mail, accredited.</summary>
    Public NotInheritable Class ContactFO
        Inherits BaseFO

        Private Shared ReadOnly _builder As SpecsBuilder = Build()
        Private Shared _accredited As BFISpec
        Private Shared ReadOnly _instance As New ContactFO()

        Private Shared Function Build() As SpecsBuilder
            Dim b As New SpecsBuilder("Contact", "Контакты")
            b.Text("lastname", "Фамилия или наименование")
            b.Text("firstname", "Имя")
            b.Text("middlename", "Отчество")
            b.Text("inn", "ИНН")
            b.Text("ogrn", "ОГРН")
            b.Text("city", "Город")
            b.Text("a_address", "Адрес")
            b.Text("phone", "Телефон")
            b.Text("email", "Электронная почта")
            b.Text("description", "Примечание")
            _accredited = b.Flag("isAccredited", "Аккредитован")
            Return b
        End Function

        Private Sub New()
            MyBase.New(_builder.Specs, "Все контакты")
            AddPredefined(FOHelper.Filter(F, "Аккредитованные", _accredited.CreateField(True, True)))
        End Sub

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return _builder.Specs
            End Get
        End Property

        Public Shared ReadOnly Property Instance As ContactFO
            Get
                Return _instance
            End Get
        End Property

    End Class

    ''' <summary>The filters of the debtor's property (DeptorsProperty): number, name, owner, values, notes.</summary>
    Public NotInheritable Class DeptorsPropertyFO
        Inherits BaseFO

        Private Shared ReadOnly _builder As SpecsBuilder = Build()
        Private Shared ReadOnly _instance As New DeptorsPropertyFO()

        Private Shared Function Build() As SpecsBuilder
            Dim b As New SpecsBuilder("DeptorsProperty", "Имущество должника")
            b.Number("PropNumber", "Номер")
            b.Text("PropName", "Наименование")
            b.Text("PropOwner", "Собственник")
            b.Number("PropPriceBalance", "Балансовая стоимость", NFISpec.NFISubFormat.Currency)
            b.Number("PropPriceEstimation", "Оценочная стоимость", NFISpec.NFISubFormat.Currency)
            b.Number("PropPricePermanent", "Рыночная стоимость", NFISpec.NFISubFormat.Currency)
            b.Text("PropNote", "Примечание")
            Return b
        End Function

        Private Sub New()
            MyBase.New(_builder.Specs, "Всё имущество")
        End Sub

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return _builder.Specs
            End Get
        End Property

        Public Shared ReadOnly Property Instance As DeptorsPropertyFO
            Get
                Return _instance
            End Get
        End Property

    End Class

    ''' <summary>The filters of the orders (MailOrder): date, number, document, notes.</summary>
    Public NotInheritable Class MailOrderFO
        Inherits BaseFO

        Private Shared ReadOnly _builder As SpecsBuilder = Build()
        Private Shared ReadOnly _instance As New MailOrderFO()

        Private Shared Function Build() As SpecsBuilder
            Dim b As New SpecsBuilder("MailOrder", "Приказы")
            b.Date("send_date", "Дата")
            b.Text("mail_number", "Номер")
            b.Text("document_name", "Наименование документа")
            b.Text("notes", "Примечание")
            Return b
        End Function

        Private Sub New()
            MyBase.New(_builder.Specs, "Все приказы")
        End Sub

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return _builder.Specs
            End Get
        End Property

        Public Shared ReadOnly Property Instance As MailOrderFO
            Get
                Return _instance
            End Get
        End Property

    End Class

    ''' <summary>The filters of the other documents (MailOther): date, number, counterparty, document, notes.</summary>
    Public NotInheritable Class MailOtherFO
        Inherits BaseFO

        Private Shared ReadOnly _builder As SpecsBuilder = Build()
        Private Shared ReadOnly _instance As New MailOtherFO()

        Private Shared Function Build() As SpecsBuilder
            Dim b As New SpecsBuilder("MailOther", "Прочие документы")
            b.Date("send_date", "Дата")
            b.Text("mail_number", "Номер")
            b.Text("contact_name", "Контрагент")
            b.Text("document_name", "Наименование документа")
            b.Text("notes", "Примечание")
            Return b
        End Function

        Private Sub New()
            MyBase.New(_builder.Specs, "Все прочие документы")
        End Sub

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return _builder.Specs
            End Get
        End Property

        Public Shared ReadOnly Property Instance As MailOtherFO
            Get
                Return _instance
            End Get
        End Property

    End Class

End Namespace
