Imports OBVEVO.Domain.CreditorMeetings.Document

Namespace ManagerProcedureForms
    ''' <summary>
    ''' Keeps the meeting members chosen on the page (ListKey) for the bulletin package. When the
    ''' template form has loaded its parameters, WriteUchsobrIds writes those members into them as
    ''' the meeting participants ("uchsobr"), as AssemblyController's AfterFoprmClosedHandler does.
    ''' </summary>
    Public Class UchsobrCollector
        Public Owner As AssemblyController
        Public ListKey As String

        Public Sub WriteUchsobrIds(form As ActionEditForm)
            Dim members = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PrintMemberInfo())(ListKey)
            form.ShowIdListDialog("uchsobr", members.GroupBy(Function(x) x.TypeName).SelectMany(Function(g) g.Select(Function(x) x.Id)).ToList(), 0)
        End Sub
    End Class
End Namespace
