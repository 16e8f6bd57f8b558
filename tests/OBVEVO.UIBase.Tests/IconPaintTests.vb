Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports OBVEVO.Common.CS.USettings
Imports Xceed.SmartUI.Controls.ToolBar

''' <summary>
''' The controls that draw the program's icons: an "add" tool of a toolbar and the header of a grid's group.
''' </summary>
Public Class IconPaintTests

    <Fact>
    Public Sub AnAddToolAndAGroupHeaderPaintTheirIcons()
        Dim errors As New List(Of Exception)
        Dim onError As ThreadExceptionEventHandler = Sub(sender, e) errors.Add(e.Exception)
        AddHandler Application.ThreadException, onError
        Try
            Using form As New Form() With {.Width = 600, .Height = 300}
                Dim toolBar As New SmartToolBar() With {.Dock = DockStyle.Top, .Height = 40}
                toolBar.Items.Add(New CustomToolAdd(True) With {.Text = "Зарегистрировать требование"})

                Dim table As New DataTable()
                table.Columns.Add("name")
                table.Columns.Add("kind")
                table.Rows.Add("ООО Ромашка", "Кредиторы")
                table.Rows.Add("ИП Иванов", "Кредиторы")
                Dim settings As New GridSettings("IconPaint", "test", "default", True)
                settings.AddColumnSettings("name").Visible = True
                settings.AddColumnSettings("kind").Visible = True
                settings.SetGrouping("kind")
                Dim grid As New Xceed.Grid.GridControl() With {.Dock = DockStyle.Fill}
                StyleHelper.SetUpGrid(grid, settings, table)
                StyleHelper.RefreshView(grid, settings)

                form.Controls.Add(grid)
                form.Controls.Add(toolBar)
                form.Show()
                form.Refresh()
                Application.DoEvents()
                Assert.IsType(Of CustomGroupManagerRow)(grid.Groups(0).HeaderRows(0))
            End Using
        Finally
            RemoveHandler Application.ThreadException, onError
        End Try
        Assert.Empty(errors)
    End Sub

End Class
