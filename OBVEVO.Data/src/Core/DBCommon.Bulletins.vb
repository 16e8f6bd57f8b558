Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.CreditorMeetings.Agenda

''' <summary>The ballots of the meetings: their template documents and names.</summary>
Partial Module DBCommon

    ''' <summary>
    ''' The template document of a ballot: the user's document for a user's ballot, else the
    ''' fixed document of the kind.
    ''' </summary>
    Public Function GetDocumentIdByBylletin(ByVal type As BulletinTypes, ByVal userDocumentId As Guid) As Guid
        Select Case type
            Case BulletinTypes.BulletinUser : Return userDocumentId
            Case BulletinTypes.Bulletin1 : Return New Guid(167, 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
            Case BulletinTypes.Bulletin2 : Return New Guid(168, 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
            Case BulletinTypes.Bulletin3 : Return New Guid(169, 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
            Case BulletinTypes.Bulletin4 : Return New Guid(170, 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
            Case BulletinTypes.Bulletin5 : Return New Guid(210, 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
            Case BulletinTypes.BulletinBuilder : Return New Guid(415, 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
            Case BulletinTypes.Bulletin8 : Return New Guid(419, 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
            Case BulletinTypes.Bulletin9 : Return New Guid(420, 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
            Case Else : Return Guid.Empty
        End Select
    End Function

    ''' <summary>The name of a ballot: the user's document's name for a user's ballot, else the kind's name.</summary>
    Public Function BulletinName(ByVal type As BulletinTypes, ByVal userDocumentId As Guid) As String
        If type = BulletinTypes.BulletinUser Then
            Dim name As String = DocumentBO.GetNameById(userDocumentId)
            If Not String.IsNullOrEmpty(name) Then Return name
        End If
        Return BulletinTypesHelper.BulletineName(type)
    End Function

    ''' <summary>The questions of an agenda whose ballot is made with the document.</summary>
    Public Function GetListAgendaByDocID(ByVal items As AssemblyBO.AgendaItem(), ByVal documentId As Guid) As ArrayList
        Dim result As New ArrayList()
        If items Is Nothing Then Return result
        For Each item As AssemblyBO.AgendaItem In items
            If item IsNot Nothing AndAlso GetDocumentIdByBylletin(item.BulletinType, item.IdBulletinUser) = documentId Then result.Add(item)
        Next
        Return result
    End Function

End Module
