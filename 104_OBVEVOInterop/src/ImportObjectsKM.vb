' Entry point for importing MassaObject items. Init binds that type to an ObjectsKMHome over the
' shared connection and the current manproc, and ShowDialog displays the Massa wizard modally,
' owned by the form given to the constructor.
Imports OBVEVO.Common

Namespace OBVEVO.Interop
Public Class ImportObjectsKM
    Inherits ImportFromExcel

    Public Sub New(owner_form As System.Windows.Forms.Form)
        MyBase.New(owner_form)
    End Sub

    Protected Overrides Function Init() As GALRIRIX.Economic.Import.ImportSettings
        Dim type_objects = GetType(Economic.Objects.Massa.MassaObject)

        ' The select panel item is scoped to the same manproc as the home.
        Dim import_settings = New Economic.Objects.Import.Massa.ImportSettingsMassa(type_objects) With
            {
                .Home = New ObjectsKMHome(Data.DB.g_Connection, _manproc_id),
                .SelectPanelItem = New MassaSelectPanelItem(_manproc_id),
                .TitleWizard = "Импорт объектов конкурсной массы"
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
