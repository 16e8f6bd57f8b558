Imports System.Reflection
Imports OBVEVO.Data

''' <summary>
''' The outgoing-mail registry dialog (140 MailRegistryForms.MailRegistryForm) writes a change note to the registry's log
''' when an existing registry is saved (BuildChangeDescription): changed notes are told with their previous text.
''' </summary>
Public Class MailRegistryChangeLogTests

    <Fact>
    Public Sub The_change_note_tells_the_previous_notes_of_a_registry()
        Dim registry = New MailRegistryDS().MailRegistry.NewMailRegistryRow()
        registry.registry_number = "7"
        registry.registry_name = "Реестр писем"
        registry.notes = "старые заметки"
        Using form As New MailRegistryForms.MailRegistryForm()
            Dim flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
            GetType(MailRegistryForms.MailRegistryForm).GetField("_currentRegistryRow", flags).SetValue(form, registry)
            Dim texts As New Dictionary(Of String, String) From {{"txtRegistryNumber", "7"}, {"txtDocumentName", "Реестр писем"}, {"txtNotes", "новые заметки"}}
            For Each entry In texts
                DirectCast(GetType(MailRegistryForms.MailRegistryForm).GetProperty(entry.Key, flags).GetValue(form), System.Windows.Forms.Control).Text = entry.Value
            Next
            Dim note = CStr(GetType(MailRegistryForms.MailRegistryForm).GetMethod("BuildChangeDescription", flags).Invoke(form, Nothing))
            Assert.Contains("изменены заметки старые заметки на новые заметки", note)
        End Using
    End Sub

End Class
