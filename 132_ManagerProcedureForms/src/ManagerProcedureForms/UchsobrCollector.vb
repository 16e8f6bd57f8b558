Namespace ManagerProcedureForms
    ''' <summary>
    ''' Keeps the meeting members chosen on the page (ListKey) for the bulletin package. When the
    ''' template dialog completes, WriteUchsobrIds opens the bulletin page with those members, as
    ''' AssemblyController.PrintBulletins does with its own callback.
    ''' </summary>
    Public Class UchsobrCollector
        Public Owner As AssemblyController
        Public ListKey As String

        Public Sub WriteUchsobrIds(form As ActionEditForm)
            Owner.OpenWebDocumentBrowser("000000d1-0000-0000-0000-000000000000", ListKey)
        End Sub
    End Class
End Namespace
