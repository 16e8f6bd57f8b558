Namespace BO

    ''' <summary>The states of the estate items (ItemList.data_state_id), fixed ids as the reference ids of DBCommon.</summary>
    Public NotInheritable Class DataStateBO

        ''' <summary>The first group of the id of the state of a deleted item.</summary>
        Private Const DeletedState As Integer = 2

        Private Sub New()
        End Sub

        Public Shared Function GetDeletedState() As Guid
            Return New Guid(DeletedState, 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
        End Function

    End Class

End Namespace
