Namespace AssemblyDSTableAdapters

    ''' <summary>Reads and writes the creditors' meetings of procedures (Assembly rows).</summary>
    Public Class AssemblyTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Assembly", "SELECT AS1.* FROM Assembly AS AS1", "assembly_id")
        End Sub

        Public Function FillById(ByVal table As AssemblyDS.AssemblyDataTable, ByVal assemblyId As Guid) As Integer
            Return FillWhere(table, "AS1.assembly_id = @p0", assemblyId)
        End Function

        Public Function FillByManProcId(ByVal table As AssemblyDS.AssemblyDataTable, ByVal manProcId As Guid) As Integer
            Return FillWhere(table, "AS1.manproc_id = @p0 ORDER BY AS1.assembly_date", manProcId)
        End Function

    End Class

End Namespace
