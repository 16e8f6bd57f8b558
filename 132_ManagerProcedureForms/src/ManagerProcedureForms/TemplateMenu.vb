' Holds the command keys and the prebuilt menu actions for working with templates. ActionNames
' keeps the string keys, and TemplateActions pairs each key with a Russian caption and an icon
' file name. The actions are Shared fields, so every reference to one of them returns the same
' object.
Namespace ManagerProcedureForms
    Public Class TemplateMenu
        ''' <summary>
        ''' The keys are plain strings, so a mistyped literal still compiles but matches nothing.
        ''' Comparing against these constants keeps each action's key and its command name the same.
        ''' </summary>
        Public Class ActionNames
            Public Const RefreshCommand = "Refresh"
            Public Const EditGridSettingsCommand = "EditGridSettings"
            Public Const NewTemplateCommand = "NewTemplate"
            Public Const EditTemplateCommand = "EditTemplate"
            Public Const TemplatePropertiesCommand = "TemplateProperties"
            Public Const CloneTemplateCommand = "CloneTemplate"
            Public Const DeleteTemplateCommand = "DeleteTemplate"
            Public Const TemplateLookupCommand = "TemplateLookup"
            Public Const OpenUserTemplateFolderCommand = "OpenUserTemplateFolder"
        End Class

        ''' <summary>
        ''' Each action here passes its ActionNames key, the caption shown to the user and an icon
        ''' file name, in that order.
        ''' </summary>
        Public Class TemplateActions
            ''' <summary>
            ''' EmptyAction passes empty strings for the key, caption and icon. It is the only
            ''' action that also passes an action type, ActionTypes.Empty.
            ''' </summary>
            Public Shared EmptyAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("", "", "", OBVEVO.UIBase.ActionTypes.Empty)
            Public Shared RefreshAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(ActionNames.RefreshCommand, "Обновить", "refresh.gif")
            Public Shared EditGridSettingsAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(ActionNames.EditGridSettingsCommand, "Свойства таблицы", "grouping.png")
            Public Shared NewTemplateAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(ActionNames.NewTemplateCommand, "Новый шаблон", "new.gif")
            Public Shared EditTemplateAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(ActionNames.EditTemplateCommand, "Открыть шаблон в MS Word", "Doc-Word.png")
            Public Shared OpenUserTemplateFolderAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(ActionNames.OpenUserTemplateFolderCommand, "Показать в папке", "folder_open.gif")
            Public Shared TemplatePropertiesAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(ActionNames.TemplatePropertiesCommand, "Свойства шаблона", "edit.gif")
            Public Shared CloneTemplateAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(ActionNames.CloneTemplateCommand, "Клонировать шаблон", "clone_template.png")
            Public Shared DeleteTemplateAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(ActionNames.DeleteTemplateCommand, "Удалить шаблон", "del.gif")
        End Class
    End Class
End Namespace
