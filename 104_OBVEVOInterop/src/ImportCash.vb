' Entry point for cash import. Init builds Massa import settings for the MassaCash type, backed by
' a MassaCashHome on the shared connection for the current manproc, and ShowDialog runs the Massa
' wizard modally over the owner form.
Imports OBVEVO.Common

Namespace OBVEVO.Interop
Public Class ImportCash
    Inherits ImportFromExcel

    Public Sub New(owner_form As System.Windows.Forms.Form)
        MyBase.New(owner_form)
    End Sub

    ''' <summary>
    ''' Relies on _manproc_id, which the base Import method assigns before it calls Init.
    ''' </summary>
    Protected Overrides Function Init() As GALRIRIX.Economic.Import.ImportSettings
        Dim type_World = GetType(Economic.Objects.Massa.MassaCash)

        Dim import_settings = New Economic.Objects.Import.Massa.ImportSettingsMassa(type_World) With
            {
                .Home = New MassaCashHome(Data.DB.g_Connection, _manproc_id),
                .SelectPanelItem = New MassaSelectPanelItem(_manproc_id),
                .TitleWizard = "Импорт денежных средств"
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
