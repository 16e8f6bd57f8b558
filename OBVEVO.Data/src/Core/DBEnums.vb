''' <summary>
''' The kinds of court acts (CourtDocuments.type) the new-procedure form prefers when it picks the act that opened
''' a procedure. The stored types are the court register's codes (026 DataExchangeDocType); the numbers of these two
''' kinds collide with none of them.
''' </summary>
Public NotInheritable Class DBEnums

    Public Enum ManagerCourtDocumentType
        FactualMaterials = 101
        Petition = 102
    End Enum

End Class
