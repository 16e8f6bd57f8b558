' Entry point for NDS import. Init creates Massa import settings for MassaNDS with a MassaNDSHome
' on the shared connection and the current manproc, and ShowDialog opens the Massa wizard modally
' over the owner form.
Imports OBVEVO.Common

Namespace OBVEVO.Interop
Public Class ImportNDS
    Inherits ImportFromExcel

    Public Sub New(owner_form As System.Windows.Forms.Form)
        MyBase.New(owner_form)
    End Sub

    ''' <summary>
    ''' Called by the base Import after _manproc_id is set, so the home and the select panel get the
    ''' right manproc.
    ''' </summary>
    Protected Overrides Function Init() As GALRIRIX.Economic.Import.ImportSettings
        Dim type_world = GetType(Economic.Objects.Massa.MassaNDS)

        Dim import_settings = New Economic.Objects.Import.Massa.ImportSettingsMassa(type_world) With
            {
                .Home = New MassaNDSHome(Data.DB.g_Connection, _manproc_id),
                .SelectPanelItem = New MassaSelectPanelItem(_manproc_id),
                .TitleWizard = "Импорт НДС"
            }

        Return import_settings
    End Function

    Protected Overrides Function ShowDialog(import_settings As Economic.Import.ImportSettings) As System.Windows.Forms.DialogResult
        Using form = New Economic.Objects.Import.Massa.WizardForm(import_settings)

            Return form.ShowDialog(Me._owner_form)
        End Using
    End Function

End Class
End Namespace
