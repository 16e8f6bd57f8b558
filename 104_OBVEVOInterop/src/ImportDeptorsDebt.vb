' Entry point for debtor-debt import. Init pairs the MassaDeptorsDebt type with a
' MassaDeptorsDebtHome on the shared connection for the current manproc, and ShowDialog shows the
' Massa wizard modally over the owner form and returns its dialog result.
Imports OBVEVO.Common


Namespace OBVEVO.Interop
Public Class ImportDeptorsDebt
    Inherits ImportFromExcel

    Public Sub New(owner_form As System.Windows.Forms.Form)
        MyBase.New(owner_form)
    End Sub

    Protected Overrides Function Init() As GALRIRIX.Economic.Import.ImportSettings
        Dim type_World = GetType(Economic.Objects.Massa.MassaDeptorsDebt)

        Dim import_settings = New Economic.Objects.Import.Massa.ImportSettingsMassa(type_World) With
            {
                .Home = New MassaDeptorsDebtHome(Data.DB.g_Connection, _manproc_id),
                .SelectPanelItem = New MassaSelectPanelItem(_manproc_id),
                .TitleWizard = "Импорт дебиторской задолженности"
            }

        Return import_settings
    End Function

    Protected Overrides Function ShowDialog(import_settings As Economic.Import.ImportSettings) As System.Windows.Forms.DialogResult
        ' The Using block disposes the wizard once it closes, after its dialog result has been
        ' taken for the return value.
        Using form = New Economic.Objects.Import.Massa.WizardForm(import_settings)
            Return form.ShowDialog(Me._owner_form)
        End Using
    End Function

End Class
End Namespace
