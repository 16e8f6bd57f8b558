Namespace BO

    Partial Public NotInheritable Class ManagerProcedureBO

        ''' <summary>
        ''' Makes the meeting the current one of its kind in the procedure of the manager, procedure
        ''' type and debtor: creditors' meetings in assembly_id, builders' in builder_assembly_id,
        ''' committee sessions in comm_assembly_id, workers' in worker_assembly_id.
        ''' </summary>
        Public Shared Sub SetCurrentAssemblyIdByType(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal assemblyId As Guid, ByVal type As AssemblyType, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim column As String
            Select Case type
                Case AssemblyType.Builders : column = "builder_assembly_id"
                Case AssemblyType.Committee : column = "comm_assembly_id"
                Case AssemblyType.Workers : column = "worker_assembly_id"
                Case Else : column = "assembly_id"
            End Select
            Dim adapter As New UpperTableAdapter("ManagerProcedure", "SELECT * FROM ManagerProcedure", "manproc_id") With {.Transaction = transaction}
            adapter.Run("UPDATE ManagerProcedure SET " & column & " = @p0 WHERE manager_id = @p1 AND procedure_id = @p2 AND deptor_id = @p3",
                        assemblyId, managerId, procedureId, deptorId)
        End Sub

    End Class

End Namespace
