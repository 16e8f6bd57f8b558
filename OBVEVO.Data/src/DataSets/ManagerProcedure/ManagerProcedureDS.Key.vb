' The null check of the procedure's key, which the obledor (rosa) row mapper of 038 calls like the other
' columns' checks; the key column itself never holds DBNull in a stored row.
Partial Public Class ManagerProcedureDS
    Partial Public Class ManagerProcedureRow
        Public Function Ismanproc_idNull() As Boolean
            Return Me.IsNull(Me.tableManagerProcedure.manproc_idColumn)
        End Function
    End Class
End Class
