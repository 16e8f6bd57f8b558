Namespace CreditorClaims
    ''' <summary>
    ''' String ids of list commands, matched by value in EnabledCommand and DoCommand. Values must
    ''' stay unique and unchanged.
    ''' </summary>
    Public NotInheritable Class MailCommands

        Public Const NewMail As String = "NewMail" ' Новый договор

        Public Const ShowMailProps As String = "ShowMailProps" ' Показать запись 
        Public Const DeleteMail As String = "DeleteMail" ' Удалить запись
        Public Const CreateMailRegistry As String = "CreateMailRegistry" ' Создать реестр
        Public Const FilterMail As String = "FilterMail" ' Отфильтровать договоры

        Public Const CopyMail As String = "CopyMail" ' Копировать

        Public Const IsReturn As String = "IsReturn" ' Возврат письма
        Public Const ResponseToMailOut As String = "ResponseToMailOut" ' Ответ на письмо от....
        Public Const ToPacketRequest As String = "ToPacketRequest" ' Выставить пакетный запрос
        Public Const ToBankOut As String = "ToBankOut" ' Cформировать исходящее письмо в банк

        ''' <summary>
        ''' The value, not the constant name, is what gets matched, so its spelling must be kept as
        ''' it is.
        ''' </summary>
        Public Const GenerateFile As String = "GenereateFile"
        Public Const ExportExcel As String = "ExportExcel"

        Public Const AddMark As String = "AddMark"
        Public Const ClearMark As String = "ClearMark" ' Удалить отметку
        Public Const EditMark As String = "EditMark"
        Public Const AddMarkMenu As String = "AddMarkMenu" ' Добавить отметку


    End Class
End Namespace
