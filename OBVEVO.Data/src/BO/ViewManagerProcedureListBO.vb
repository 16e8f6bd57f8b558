Imports OBVEVO.Data.viewManagerProcedureListDSTableAdapters

Namespace BO

    ''' <summary>The procedures as the procedure selector lists them.</summary>
    Public NotInheritable Class ViewManagerProcedureListBO

        Private Sub New()
        End Sub

        Private Shared Function Read(ByVal connection As IDbConnection, ByVal showClosed As Boolean, ByVal managerId As Guid?) As viewManagerProcedureListDS
            Dim result As New viewManagerProcedureListDS()
            Dim adapter As New ViewManagerProcedureListTableAdapter() With {.Connection = connection}
            adapter.Fill(result.ViewManagerProcedureList, showClosed, managerId)
            Return result
        End Function

        Public Shared Function GetManagerProcedureList(ByVal showClosed As Boolean) As viewManagerProcedureListDS
            Return Read(Nothing, showClosed, Nothing)
        End Function

        Public Shared Function GetManagerProcedureList(ByVal connection As IDbConnection, ByVal showClosed As Boolean) As viewManagerProcedureListDS
            Return Read(connection, showClosed, Nothing)
        End Function

        Public Shared Function GetManagerProcedureListByManager(ByVal showClosed As Boolean, ByVal managerId As Guid) As viewManagerProcedureListDS
            Return Read(Nothing, showClosed, managerId)
        End Function

        Public Shared Function GetManagerProcedureListByManager(ByVal connection As IDbConnection, ByVal showClosed As Boolean, ByVal managerId As Guid) As viewManagerProcedureListDS
            Return Read(connection, showClosed, managerId)
        End Function

    End Class

End Namespace
