Namespace CreditorClaims
''' <summary>
''' Holds only constants. Each value is an action name and must stay distinct from the others.
''' </summary>
Public NotInheritable Class ActionNames2
    'Новое мероприятие
    Public Const NewActionName As String = "NewAction"
    'Новый шаблон документа 
    Public Const NewTemplateDocName As String = "NewTemplateDoc"
    'Добавить документ
    Public Const AddDocName As String = "AddDoc"
    'Свойства документа
    Public Const ShowDocumentName As String = "ShowDocument"
    'Свойства мероприятия
    Public Const ShowActionName As String = "ShowAction"
    'Удаление мероприятия
    Public Const DeleteActionName As String = "DeleteAction"
    'Удаление документа
    Public Const DeleteDocName As String = "DeleteDoc"
    ' Напечатать план
    Public Const PrintPlanName As String = "PrintPlan"
    ' Печать мероприятий по ФО
    Public Const PrintBuildingRegistryName As String = "PrintBuildingRegistry"
    'Сделано
    Public Const DoneName As String = "Done"

End Class
End Namespace
