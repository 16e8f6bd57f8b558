Partial Module DBCommon

    ''' <summary>
    ''' The document kinds the claim form offers for a claim's ground (CreditorClaimForm adds
    ''' "Трудовой договор" itself in its wage modes).
    ''' </summary>
    Public ReadOnly Property ClaimDocumentTypes As Object()
        Get
            Return New Object() {"Договор", "Договор займа"}
        End Get
    End Property

End Module
