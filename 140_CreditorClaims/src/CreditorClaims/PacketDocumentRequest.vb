Imports Newtonsoft.Json

Namespace CreditorClaims
    ''' <summary>
    ''' JsonProperty strings are the JSON keys, so properties can be renamed safely, but changing an
    ''' attribute string changes the serialized format.
    ''' </summary>
    Public Class PacketDocumentRequest
        <JsonProperty("docNames")>
        Public Property DocNames As List(Of String)

        <JsonProperty("content")>
        Public Property Content As String

        'список параметров content
        <JsonProperty("contentList")>
        Public Property ContentList As List(Of String)

        <JsonProperty("pathToSave")>
        Public Property PathToSave As String

        <JsonProperty("openAfterSave")>
        Public Property OpenAfterSave As Boolean

        <JsonProperty("saveAsOne")>
        Public Property SaveAsOne As Boolean

        ''' <summary>
        ''' Option flags missing from incoming JSON stay False.
        ''' </summary>
        <JsonProperty("spouseFIO")>
        Public Property SpouseFIO As String

        ''' <summary> Добавить паспорт управляющего, согласно новому требованию </summary>
        <JsonProperty("addManagerPassport")>
        Public Property AddManagerPassport As Boolean

        ''' <summary> Добавить получение копии судебного акта нового требования эфрсб </summary>
        <JsonProperty("addCourtDoc")>
        Public Property AddCourtDoc As Boolean
    End Class
End Namespace
