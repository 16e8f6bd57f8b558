' Abstract grid section that lets subclasses supply its default groups and columns. After the view
' is built, it puts custom cell viewers on the status, type and image_status columns. Before data
' loads, it gives both date columns a date-parsing comparer. While rows are added, any row whose
' status code maps to InProcess is drawn in bold.
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Common.Cs.DataMap
Imports Xceed.Grid

Namespace ManagerProcedureForms
Public MustInherit Class AnalyticsGridBase
    Inherits GridSectionControl

    Public Sub New()
        ' The handler is attached in the constructor, so it sees every row added to the grid,
        ' including those from the first load.
        AddHandler ContentViewGrid.Grid.AddingDataRow, New AddingDataRowEventHandler(AddressOf Grid_AddingDataRow)
    End Sub

    Protected Overrides Sub InitView()
        MyBase.InitView()

    End Sub

    Public Overrides Property Controller As UIBase.IController
        Get
            Return AnalyticsController.AnalyticsControllerInstance
        End Get
        Set(value As UIBase.IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected MustOverride Function CreateDefaultGroups() As IList
    ''' <summary>
    ''' Each read calls the subclass factory again.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultGroups As IList
        Get
            Return Me.CreateDefaultGroups()
        End Get
    End Property

    Protected MustOverride Function CreateDefaultColumns() As IList
    Public Overrides ReadOnly Property DefaultColumns As IList
        Get
            Return Me.CreateDefaultColumns()
        End Get
    End Property

    Public Overrides Sub BuildView(ByVal filterByProcedure As Boolean)
        MyBase.BuildView(filterByProcedure)
        ' Columns that a subclass's layout lacks are skipped.
        Dim c4 As Column = ContentViewGrid.Grid.Columns.Item("status")
        If c4 IsNot Nothing Then
            c4.CellViewer = (New StatusCellViewer())
        End If
        Dim f4 As Column = ContentViewGrid.Grid.Columns.Item("type")
        If f4 IsNot Nothing Then
            f4.CellViewer = (New TypeCellViewer())
        End If
        Dim status = ContentViewGrid.Grid.Columns.Item("image_status")
        If status IsNot Nothing Then
            status.CellViewer = (New ImageStatusCellViewer())
        End If
    End Sub

    Protected Overrides Sub OnBeforeGridDataLoad()
        ' With this comparer, dates stored as strings sort by date rather than by text.
        Me.ContentViewGrid.Grid.Columns.Item("date_complete").DataComparer = (New DateStringComparer2())
        Me.ContentViewGrid.Grid.Columns.Item("date_start").DataComparer = (New DateStringComparer2())
    End Sub

    Private boldRowFont As Font
    Private boldRowBaseFont As Font

    Private Sub Grid_AddingDataRow(ByVal sender As Object, ByVal e As AddingDataRowEventArgs)
        Dim gc As GridControl = DirectCast(sender, GridControl)
        If CodeAndDescriptionAttribute.GetValueByCode(GetType(StatusRequest), e.DataRow.Cells("status").Value.ToString()) = StatusRequest.InProcess Then
            ' The bold font is rebuilt only when the grid's font object changes, so one Font
            ' instance is shared by all InProcess rows.
            If boldRowFont Is Nothing OrElse boldRowBaseFont IsNot gc.Font Then
                boldRowBaseFont = gc.Font
                boldRowFont = New Font(gc.Font, FontStyle.Bold)
            End If
            For Each gridCell As Cell In e.DataRow.Cells
                gridCell.Font = boldRowFont
            Next
        End If
    End Sub
End Class
End Namespace
