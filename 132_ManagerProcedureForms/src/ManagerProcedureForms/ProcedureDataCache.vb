Namespace ManagerProcedureForms
    ''' <summary>
    ''' Data kept for the selected procedure between reads. MainController clears it whenever the
    ''' procedure changes or the procedure list is read again, so nothing from the previous
    ''' procedure is shown for the new one.
    ''' </summary>
    Public NotInheritable Class ProcedureDataCache
        Private Shared ReadOnly _instance As New ProcedureDataCache()
        Private ReadOnly _data As New Dictionary(Of String, Object)

        Public Shared ReadOnly Property Instance As ProcedureDataCache
            Get
                Return _instance
            End Get
        End Property

        Public Sub ClearData()
            SyncLock _data
                _data.Clear()
            End SyncLock
        End Sub
    End Class
End Namespace
