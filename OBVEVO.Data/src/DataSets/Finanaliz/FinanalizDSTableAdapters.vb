Namespace FinanalizDSTableAdapters

    ''' <summary>Reads and writes the financial analyses of the procedures (Finanaliz rows; active marks the one the reports take).</summary>
    Public Class FinanalizTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Finanaliz", "SELECT F.* FROM Finanaliz AS F", "finanaliz_id")
        End Sub

        Public Function FillWhere2(ByVal table As FinanalizDS.FinanalizDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, If(String.IsNullOrEmpty(condition), "", condition & " ") & "ORDER BY F.date_created", values)
        End Function

    End Class

End Namespace

Namespace FInanalizDataNbDSTableAdapters

    ''' <summary>Reads and writes the balance data of the analyses on their dates, in the lines of the forms since 2011 (FinanalizDataNb rows).</summary>
    Public Class FinanalizDataNbTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("FinanalizDataNb", "SELECT FD.* FROM FinanalizDataNb AS FD", "data_id")
        End Sub

        Public Function FillWhere2(ByVal table As FInanalizDataNbDS.FinanalizDataNbDataTable, ByVal condition As String, ByVal ParamArray values As Object()) As Integer
            Return FillWhere(table, condition & " ORDER BY FD.date_pick", values)
        End Function

    End Class

End Namespace
