Namespace ManagerProcedureForms
    ''' <summary>
    ''' Both members default to empty instances, so an unfilled model serializes as an empty object
    ''' and an empty list, never null.
    ''' </summary>
    Public Class ProcedureSelectionModel
        ''' <summary>
        ''' Текущая процедура
        ''' </summary>
        Public Property CurrentProcedure As New ProcedureDescriptor
        ''' <summary>
        ''' Доступные процедуры
        ''' </summary>
        Public Property AvailableProcedures As IEnumerable(Of AvailableProcedure) = New List(Of AvailableProcedure)

        Public Class ProcedureDescriptor
            ''' <summary>
            ''' Идентификатор типа процедуры
            ''' </summary>
            Public Property TypeId As Guid
        End Class

        Public Class AvailableProcedure
            ''' <summary>
            ''' Название процедуры
            ''' </summary>
            Public Property ProcedureName As String
            ''' <summary>
            ''' Идентификатор типа процедуры
            ''' </summary>
            Public Property TypeId As Guid
        End Class
    End Class
End Namespace
