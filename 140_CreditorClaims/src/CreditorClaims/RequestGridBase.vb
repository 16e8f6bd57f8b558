' Abstract request grid. Subclasses supply the default groups and columns. This class adds the
' status, type and status icon viewers, the date comparers and bold row styling. Viewers are set
' in LoadInterface, comparers in OnGridLoading, and bold fonts as each data row is added, through
' a handler subscribed in the constructor.
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.UIBase
Imports Xceed.Grid

Namespace CreditorClaims
Public MustInherit Class RequestGridBase

    Public Sub New()
        AddHandler Me.ContentViewGrid.Grid.AddingDataRow, AddressOf ContentViewGrid_AddingDataRowEventArgs
    End Sub

    Protected MustOverride Function BuildDefaultGroups() As IList
    Protected MustOverride Function BuildDefaultColumns() As IList

    Protected Overrides Sub InitView()
        MyBase.InitView()
    End Sub


    Public Overrides Property Controller As IController
        Get
            ' As in ExtBrowserControl, reads return the shared AnalyticsControllerInstance, not
            ' the value that was set.
            Return AnalyticsController.AnalyticsControllerInstance
        End Get
        Set(value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As IList
        Get
            ' Calls the builder on every read; nothing is cached here.
            Return BuildDefaultGroups()
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As IList
        Get
            Return BuildDefaultColumns()
        End Get
    End Property

    Public Overrides Sub LoadInterface(accessRightsEnabled As Boolean)
        MyBase.LoadInterface(accessRightsEnabled)

        Dim bind1 = Me.ContentViewGrid.Grid.Columns("status")
        ' Each viewer is attached only if its column exists, so a subclass may leave any of these
        ' columns out.
        If bind1 IsNot Nothing Then
            bind1.CellViewer = New StatusCellViewer
        End If

        Dim bind2 = Me.ContentViewGrid.Grid.Columns("type")
        If bind2 IsNot Nothing Then
            bind2.CellViewer = New TypeCellViewer
        End If

        Dim bind3 = Me.ContentViewGrid.Grid.Columns("image_status")
        If bind3 IsNot Nothing Then
            bind3.CellViewer = New StatusIconCellViewer
        End If
    End Sub


    Protected Overrides Sub OnGridLoading()
        ' These two columns have no existence check, so every subclass's columns must include
        ' date_complete and date_start.
        Me.ContentViewGrid.Grid.Columns("date_complete").DataComparer = New DateTimeComparer
        Me.ContentViewGrid.Grid.Columns("date_start").DataComparer = New DateTimeComparer
    End Sub

    Private _boldRowFont As Font
    Private _boldRowBaseFont As Font

    Private Sub ContentViewGrid_AddingDataRowEventArgs(ByVal sender As Object, ByVal e As AddingDataRowEventArgs)

        Dim Control As GridControl = sender
        Dim Row As CellRow = e.DataRow

        Dim result = CodeAndDescriptionAttribute.GetValueByCode(GetType(OBVEVO.Data.StatusRequest), Row.Cells("status").Value.ToString())
        Select Case result
            Case OBVEVO.Data.StatusRequest.InProcess
                ' The bold font is rebuilt only when it is missing or when the grid's Font object
                ' has changed, compared by reference, so in-process rows share one Font.
                If _boldRowFont Is Nothing OrElse _boldRowBaseFont IsNot Control.Font Then
                    _boldRowBaseFont = Control.Font
                    _boldRowFont = New Font(Control.Font, FontStyle.Bold)
                End If
                For Each cell As Cell In Row.Cells
                    cell.Font = _boldRowFont
                Next

        End Select

    End Sub

End Class
End Namespace
