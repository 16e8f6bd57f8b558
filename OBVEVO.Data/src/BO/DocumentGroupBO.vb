Imports OBVEVO.Data.DocumentGroupDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The groups of document templates (DocumentGroup) and the groups of the meetings' documents:
    ''' the creditors' meetings (10, and 13 for the user's ballots), the meetings of participants
    ''' of construction (14, and 15 for their ballots), the workers' meetings (16) and the sessions
    ''' of the committee of creditors (17).
    ''' </summary>
    Public NotInheritable Class DocumentGroupBO

        Public Shared ReadOnly DocumentOnAssembly As New List(Of Guid) From {GroupId(10), GroupId(13)}
        Public Shared ReadOnly DocumentsOnBuildings As New List(Of Guid) From {GroupId(14), GroupId(15)}
        Public Shared ReadOnly DocumentsOnWorkerCreditors As New List(Of Guid) From {GroupId(16)}
        Public Shared ReadOnly DocumentsOnCommCreditors As New List(Of Guid) From {GroupId(17)}

        Private Sub New()
        End Sub

        Private Shared Function GroupId(ByVal number As Integer) As Guid
            Return New Guid(number, 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
        End Function

        Public Shared Function GetAll() As DocumentGroupDS
            Dim result As New DocumentGroupDS()
            Call New DocumentGroupTableAdapter().Fill(result.DocumentGroup)
            Return result
        End Function

        ''' <summary>The id of the group of that name (Guid.Empty for none).</summary>
        Public Shared Function GetGroupIdByName(ByVal name As String) As Guid
            Dim id As Object = New BOQuery().Value("SELECT documentgroup_id FROM DocumentGroup WHERE name = @p0", name)
            Return If(id Is Nothing, Guid.Empty, DirectCast(id, Guid))
        End Function

    End Class

End Namespace
