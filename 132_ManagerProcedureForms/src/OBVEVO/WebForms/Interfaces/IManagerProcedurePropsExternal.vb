Imports OBVEVO.Data

Namespace OBVEVO.WebForms.Interfaces

    ''' <summary>
    ''' The procedure card (ManagerProcedureForm) as its property pages see it.
    ''' </summary>
    Public Interface IManagerProcedurePropsExternal
        ReadOnly Property ManProcId As Guid
        ReadOnly Property ProcedureId As Guid
        ReadOnly Property ManagerProcedurePropsRow As ManagerProcedureDS.ManagerProcedureRow
        Sub OpenKadArbitr(caseNumber As String)
        Sub SetTabReady(tabName As String)
    End Interface

End Namespace
