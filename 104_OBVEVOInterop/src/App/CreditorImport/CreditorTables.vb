' Groups four import table slots, each Nothing until a table is assigned, so callers must check
' before use.
Namespace App.CreditorImport
    Friend Class CreditorTables
        Friend CreditorTableOne As OBVEVO.Interop.ImportCreditorTable = Nothing
        Friend CreditorTableTwo As OBVEVO.Interop.ImportCreditorTable = Nothing
        Friend CreditorTableThree As OBVEVO.Interop.ImportCreditorTable = Nothing
        Friend CreditorTableFour As OBVEVO.Interop.ImportCreditorTable = Nothing
    End Class
End Namespace
