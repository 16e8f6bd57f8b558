Namespace BO

    Partial Public NotInheritable Class AssemblyBO

        ''' <summary>
        ''' The type of a meeting row already read (117's report from its data buffer), as
        ''' GetAssemblyType(assemblyId) reads it from the table: a creditors' meeting when unset.
        ''' </summary>
        Public Shared Function GetAssemblyType(ByVal assembly As AssemblyDS.AssemblyRow) As AssemblyType
            Return If(assembly.IstypeNull(), AssemblyType.Creditors, CType(assembly.type, AssemblyType))
        End Function

    End Class

End Namespace
