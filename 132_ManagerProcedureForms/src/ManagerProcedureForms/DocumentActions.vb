' String keys for document and activity commands: new activity, new template, add, show, delete,
' print plan, print building registry and done. The class holds only constants, so callers read
' the values through the class name.
Namespace ManagerProcedureForms
Public NotInheritable Class DocumentActions
	Public Const NewActionKey As String = "NewAction"
	Public Const NewTemplateDocKey As String = "NewTemplateDoc"
	Public Const AddDocKey As String = "AddDoc"
	Public Const ShowDocumentKey As String = "ShowDocument"
	Public Const ShowActionKey As String = "ShowAction"
	Public Const DeleteActionKey As String = "DeleteAction"
	Public Const DeleteDocKey As String = "DeleteDoc"
	Public Const PrintPlanKey As String = "PrintPlan"
	Public Const PrintBuildingRegistryKey As String = "PrintBuildingRegistry"
	Public Const DoneKey As String = "Done"
End Class
End Namespace
