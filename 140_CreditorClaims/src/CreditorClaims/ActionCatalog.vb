' Groups the toolbar and menu actions of the creditor claims screens: ActionNames holds the string
' keys, and ActionDefinitions builds one OBVEVO.UIBase.Action per key. Each definition takes its
' name from an ActionNames constant, so the key string and its Action object stay in step. Both
' classes only hold constants and shared fields, so there is no call order to keep.
Namespace CreditorClaims
Public Class ActionCatalog
    ''' <summary>
    ''' Each value is its constant's identifier without the Name suffix. Changing a value also
    ''' changes the name carried by the matching Action below, because the definitions read these
    ''' constants.
    ''' </summary>
    Public Class ActionNames 'ToolBarAction

        Public Const RefreshName As String = "Refresh"
        Public Const EditGridSettingsName As String = "EditGridSettings"
        Public Const NewTemplateName As String = "NewTemplate"
        Public Const EditTemplateName As String = "EditTemplate"
        Public Const TemplatePropertiesName As String = "TemplateProperties"
        Public Const CloneTemplateName As String = "CloneTemplate"
        Public Const DeleteTemplateName As String = "DeleteTemplate"
        Public Const TemplateLookupName As String = "TemplateLookup"
        Public Const OpenUserTemplateFolderName As String = "OpenUserTemplateFolder"

    End Class

    ''' <summary>
    ''' The fields are Shared and created once, when the class is first used. Every caller reading a
    ''' field gets that same instance, not a new one.
    ''' </summary>
    Public Class ActionDefinitions
        ''' <summary>
        ''' Placeholder with empty name, caption and icon. It is the only definition passing a
        ''' fourth argument, ActionTypes.Empty, which the toolbars and menus show as a separator.
        ''' </summary>
        Public Shared EmptyAction As New OBVEVO.UIBase.Action(String.Empty, String.Empty, String.Empty, OBVEVO.UIBase.ActionTypes.Empty)
        ''' <summary>
        ''' This is the three-argument form: name key, caption shown to the user, and icon file
        ''' name. Unlike EmptyAction it passes no action type.
        ''' </summary>
        Public Shared RefreshAction As New OBVEVO.UIBase.Action(ActionNames.RefreshName, "Обновить", "refresh.gif")
        Public Shared EditGridSettingsAction As New OBVEVO.UIBase.Action(ActionNames.EditGridSettingsName, "Свойства таблицы", "grouping.png")
        Public Shared NewTemplateAction As New OBVEVO.UIBase.Action(ActionNames.NewTemplateName, "Новый шаблон", "new.gif")
        Public Shared EditTemplateAction As New OBVEVO.UIBase.Action(ActionNames.EditTemplateName, "Открыть шаблон в MS Word", "Doc-Word.png")
        Public Shared OpenUserTemplateFolderAction As New OBVEVO.UIBase.Action(ActionNames.OpenUserTemplateFolderName, "Показать в папке", "folder_open.gif")
        Public Shared TemplatePropertiesAction As New OBVEVO.UIBase.Action(ActionNames.TemplatePropertiesName, "Свойства шаблона", "edit.gif")
        Public Shared CloneTemplateAction As New OBVEVO.UIBase.Action(ActionNames.CloneTemplateName, "Клонировать шаблон", "clone_template.png")
        Public Shared DeleteTemplateAction As New OBVEVO.UIBase.Action(ActionNames.DeleteTemplateName, "Удалить шаблон", "del.gif")
    End Class

End Class
End Namespace
