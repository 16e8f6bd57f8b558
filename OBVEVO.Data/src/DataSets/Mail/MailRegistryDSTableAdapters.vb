Namespace MailRegistryDSTableAdapters

    ''' <summary>Reads and writes the registers of outgoing mail handed to the post (MailRegistry rows).</summary>
    Public Class MailRegistryTableAdapter
        Inherits TableAdapterBase

        Public Const SelectText As String = "SELECT MailRegistry.* FROM MailRegistry"

        Public Sub New()
            MyBase.New("MailRegistry", SelectText, "registry_id")
        End Sub

        Public Function FillById(ByVal table As MailRegistryDS.MailRegistryDataTable, ByVal manProcId As Guid, ByVal registryId As Guid) As Integer
            Return FillWhere(table, "MailRegistry.manproc_id = @p0 AND MailRegistry.registry_id = @p1", manProcId, registryId)
        End Function

        Public Function GetMailCount(ByVal manProcId As Guid, ByVal registryId As Guid) As Object
            Return Scalar("SELECT mail_count FROM MailRegistry WHERE manproc_id = @p0 AND registry_id = @p1", manProcId, registryId)
        End Function

        ''' <summary>Sets columns of one register.</summary>
        Public Function UpdateColumns(ByVal registryId As Guid, ByVal columns As String(), ByVal ParamArray values As Object()) As Integer
            Dim sets As String = String.Join(", ", columns.Select(Function(c, i) c & " = @p" & i))
            Return Execute("UPDATE MailRegistry SET " & sets & " WHERE registry_id = @p" & columns.Length, values.Concat({CObj(registryId)}).ToArray())
        End Function

        Public Function DeleteById(ByVal registryId As Guid, ByVal manProcId As Guid) As Integer
            Return Execute("DELETE FROM MailRegistry WHERE registry_id = @p0 AND manproc_id = @p1", registryId, manProcId)
        End Function

    End Class

End Namespace
