' Template for the Excel import commands. Import stores the manproc id and asks the subclass for
' its settings. It then adds the shared help button, help URL and recent-settings folder, and lets
' the subclass show the wizard.
Imports OBVEVO.Common

Namespace OBVEVO.Interop
Public MustInherit Class ImportFromExcel

    Protected _owner_form As System.Windows.Forms.Form = Nothing
    Protected _manproc_id As Guid


    Protected MustOverride Function Init() As Economic.Import.ImportSettings
    Protected MustOverride Function ShowDialog(import_settings As Economic.Import.ImportSettings) As System.Windows.Forms.DialogResult


    Public Sub New(owner_form As System.Windows.Forms.Form)
        _owner_form = owner_form
    End Sub


    ''' <summary>
    ''' The order matters. Init implementations read _manproc_id, so it is assigned first.
    ''' InitBaseSettings runs after Init, so any values Init gave those three settings are replaced.
    ''' </summary>
    Public Function Import(ByVal manproc_id As Guid) As System.Windows.Forms.DialogResult
        _manproc_id = manproc_id

        Dim import_settings = Me.Init()
        InitBaseSettings(import_settings)

        Return Me.ShowDialog(import_settings)
    End Function

    Protected Sub InitBaseSettings(import_settings As Economic.Import.ImportSettings)
        import_settings.IsButtonHelpVisible = True
        import_settings.PathToDirectoryWithRecentSettings = Settings.Instance.AImportSettingsPath
        import_settings.CmdButtonHelp = Global.Interop.Instruction.InstructionUrlHelper.GetUrl(Global.Interop.Instruction.InstructionUrlIds.ImportFromExcel)
    End Sub
End Class
End Namespace
