Imports OBVEVO.Common

Namespace BO

    ''' <summary>The links of a procedure (ProcedureLink: the procedure and the kind of link, LinkTypes).</summary>
    Public NotInheritable Class LinkBO

        Private Sub New()
        End Sub

        ''' <summary>True when the procedure has a link of the kind.</summary>
        Public Shared Function ProcedureLinks(ByVal manProcId As Guid, ByVal linkType As LinkTypes) As Boolean
            Return Convert.ToInt64(New BOQuery().Value("SELECT COUNT(*) FROM ProcedureLink WHERE manproc_id = @p0 AND link_type = @p1", manProcId, CInt(linkType))) > 0
        End Function

    End Class

End Namespace
