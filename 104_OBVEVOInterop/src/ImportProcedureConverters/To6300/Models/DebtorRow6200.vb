Namespace OBVEVO.Interop.ImportProcedureConverters.To6300.Models

    ''' <summary>
    ''' Строка таблицы "Должники".
    ''' Структура версии 6.2.0.
    ''' </summary>
    Friend Class DebtorRow6200

        'FEDRESURS.Deptor.deptor_id
        Public Property DebtorId As Guid
        'FEDRESURS.Deptor.sex
        Public Property Sex As Boolean
        'FEDRESURS.Deptor.name
        Public Property Name As String

    End Class

End Namespace
