Namespace AssemblyRepresentativeDSTableAdapters

    ''' <summary>
    ''' Reads and writes the participants of the procedures' meetings (AssemblyRepresentative rows;
    ''' status is BO.StatusRepr, creditor_contact_id the creditor one represents).
    ''' </summary>
    Public Class AssemblyRepresentativeTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("AssemblyRepresentative", "SELECT AR.* FROM AssemblyRepresentative AS AR", "repr_id")
        End Sub

        Public Function FillById(ByVal table As AssemblyRepresentativeDS.AssemblyRepresentativeDataTable, ByVal reprId As Guid) As Integer
            Return FillWhere(table, "AR.repr_id = @p0", reprId)
        End Function

        Public Function FillByManProcId(ByVal table As AssemblyRepresentativeDS.AssemblyRepresentativeDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "AR.manproc_id = @p0 ORDER BY AR.name", manProcId)
        End Function

        Public Function FillByStatuses(ByVal table As AssemblyRepresentativeDS.AssemblyRepresentativeDataTable, ByVal manProcId As Guid, ByVal statuses As Integer()) As Integer
            Return FillWhere(table, "AR.manproc_id = @p0 AND AR.status IN (" & String.Join(", ", statuses.Select(Function(s, i) "@p" & (i + 1))) & ") ORDER BY AR.name",
                             {CObj(manProcId)}.Concat(statuses.Cast(Of Object)()).ToArray())
        End Function

        Public Function DeleteById(ByVal reprId As Guid) As Integer
            Return Execute("DELETE FROM AssemblyRepresentative WHERE repr_id = @p0", reprId)
        End Function

    End Class

End Namespace
