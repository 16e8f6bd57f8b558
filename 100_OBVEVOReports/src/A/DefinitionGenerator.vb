' Builds a report generator that only forwards its identifiers to the base generator, passing
' ADeptorID ahead of AProcedureID, followed by fixed False, Nothing, False arguments.
Imports OBVEVO.Reports
Namespace Global.A
    Friend Class DefinitionGenerator
        Inherits OBVEVO.Reports.BaseGenerator

        Public Sub New(ByVal ADocumentID As Guid, ByVal AManProcID As Guid, ByVal AManagerID As Guid, ByVal AProcedureID As Guid, ByVal ADeptorID As Guid)
            MyBase.New(ADocumentID, AManProcID, AManagerID, ADeptorID, AProcedureID, False, Nothing, False)
        End Sub

    End Class
End Namespace
