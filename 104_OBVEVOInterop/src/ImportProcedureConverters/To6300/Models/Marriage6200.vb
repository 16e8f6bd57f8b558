Namespace OBVEVO.Interop.ImportProcedureConverters.To6300.Models

    ''' <summary>
    ''' Данные о браке.
    '''  Структура версии 6.2.0.
    ''' </summary>
    Friend Class Marriage6200

        ''' <summary>
        ''' Дата в формате dd.MM.yyyy
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("dateOfMarriage")>
        Public Property DateOfMarriage As String
        ''' <summary>
        ''' Дата в формате dd.MM.yyyy
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("dateOfDivorce")>
        Public Property DateOfDivorce As String

        <Newtonsoft.Json.JsonProperty("existContract")>
        Public Property ExistContract As Boolean

        ''' <summary>
        ''' A non-blank contractName, contractNumber or contractDate makes the converter write a
        ''' marriage contract for this spouse. A date that does not parse leaves the contract date
        ''' empty.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("contractName")>
        Public Property ContractName As String

        ''' <summary>
        ''' Дата в формате dd.MM.yyyy
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("contractDate")>
        Public Property ContractDate As String

        <Newtonsoft.Json.JsonProperty("contractNumber")>
        Public Property ContractNumber As String

    End Class

End Namespace
