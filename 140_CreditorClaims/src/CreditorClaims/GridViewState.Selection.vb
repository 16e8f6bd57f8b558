Namespace CreditorClaims
    Partial Public Class GridViewState

        ''' <summary>Forgets the selected rows without notifying the toolbar; the next read of SelectedRows gives an empty list.</summary>
        Public Sub ClearSelectedRows()
            m_SelectedRows = Nothing
        End Sub
    End Class
End Namespace
