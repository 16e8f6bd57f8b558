' Holds the string ids shared by actions and command handlers. An action is built with one of
' these ids, and the controller matches the same id to decide what to run and whether the command
' is enabled or checked. The prefix ids are extended with a filter name or settings key to build
' per-item commands.
Namespace CreditorClaims
Public NotInheritable Class CommandNames2

    Public Const NextRowCommand As String = "SelectNextRow"
    Public Const PrevRowCommand As String = "SelectPrevRow"
    Public Const SelectAllCommand As String = "SelectAll"

    Public Const RefreshCommand As String = "Refresh"
    Public Const StateChangedCommand As String = "StateChanged"
    Public Const FiltersCommand As String = "Filters"
    ''' <summary>
    ''' A filter command id is this prefix followed by the filter name. "SecondFilter." contains
    ''' "Filter." only at position 6, so a prefix test at position 0 never confuses the two.
    ''' </summary>
    Public Const FilterPrefix As String = "Filter."
    Public Const SecondFilterPrefix As String = "SecondFilter."

    ''' <summary>Редактор усоловий фильтрации</summary>
    Public Const FilterEditorCommand As String = "FilterEditor"

    Public Const GridSettingsMenuCommand As String = "GridSettingsMenu"
    Public Const SystemGridSettingsPrefix As String = "SystemGridSettings."
    ''' <summary>
    ''' Name of the built-in grid settings. The settings menu marks it as checked when no settings
    ''' are current, and an id containing it selects the view's default settings.
    ''' </summary>
    Public Const DefaultSettingsName As String = "По умолчанию"

    Public Const GridSettingsCommand As String = "GridSettings"
    Public Const WithoutGroupingSettingsCommand As String = "WithoutGroupingSettings"

    Public Const PrintCommand As String = "Print"
    Public Const PrintEnvelopeCommand As String = "PrintEnvelope"
    Public Const PrintEnvelopeLegalCommand As String = "PrintEnvelopeLegalAddress"
    Public Const PrintEnvelopeHomeCommand As String = "PrintEnvelopeHomeddress"
    Public Const PrintEnvelopeReporterCommand As String = "PrintEnvelopeReporterAddress"
    Public Const PrintInventoryCommand As String = "PrintInventory"
    Public Const AddCommentCommand As String = "AddComment"

    Public Const GridReportCommand As String = "GridReport"
    Public Const GridReportWordCommand As String = "GridReportWord"
    Public Const ExportExcelCommand As String = "ExportExcel"
    Public Const MenuExportExcelCommand As String = "MenuExportExcel"

End Class
End Namespace
