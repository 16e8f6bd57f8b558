Imports log4net

''' <summary>The log of how long the program's steps take; written when the WriteOptimizationLog option is on.</summary>
Public NotInheritable Class OptimizationLog

    Private Sub New()
    End Sub

    Public Shared ReadOnly Log As ILog = LogManager.GetLogger("OptimizationLog")

    Public Shared Sub InfoFormat(format As String, ParamArray args As Object())
        If Settings.Instance.WriteOptimizationLog Then Log.InfoFormat(format, args)
    End Sub
End Class

''' <summary>How a contact is linked to a procedure.</summary>
Public Enum LinkTypes
    IP = 0
    SRO = 1
    CO_OWNERSHIP = 2
End Enum
