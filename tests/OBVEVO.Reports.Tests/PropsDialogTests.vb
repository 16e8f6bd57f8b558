Imports OBVEVO.Reports

''' <summary>
''' The list dialog of a document field (FormChangeProps) for the outcome of the procedure.
''' </summary>
Public Class PropsDialogTests

    <Fact>
    Public Sub TheChosenProcedureResultIsReadBackAsItsDescription()
        Dim fields As New DataTable()
        fields.Columns.Add("name")
        fields.Columns.Add("datasource")
        fields.Columns.Add("dataname")
        fields.Rows.Add("Итог процедуры", "preconstructed", "procedureresult")
        Using grid As New Xceed.Grid.GridControl()
            grid.DataSource = fields
            Using dialog As New FormChangeProps(Nothing, Nothing, Guid.Empty, Guid.Empty, Guid.Empty, Guid.Empty, 0, "", grid) With {.IsUnderTesting = True}
                dialog.Show()
                dialog.SelectItem(1)

                Assert.Equal("Признание должника банкротом и открытие конкурсного производства", dialog.SelectedItem)
            End Using
        End Using
    End Sub
End Class
