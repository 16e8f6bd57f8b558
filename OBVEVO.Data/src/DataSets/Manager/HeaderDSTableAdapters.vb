Namespace HeaderDSTableAdapters

    ''' <summary>Reads and writes the document headers of the managers (Header rows: the chosen header document and the logo).</summary>
    Public Class HeaderTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Header", "SELECT H.* FROM Header AS H", "manager_id")
        End Sub

        Public Function FillByManagerId(ByVal table As HeaderDS.HeaderDataTable, ByVal managerId As Guid) As Integer
            Return FillWhere(table, "H.manager_id = @p0", managerId)
        End Function

    End Class

End Namespace
