' Wraps an Xceed grid as an IView for the document-parameter grid, pairing it with a
' DocumentGridController and a DocumentGridState created on first use, and describing five default
' columns.
Imports OBVEVO.UIBase

Namespace CreditorClaims
    Public Class DocumentGridView
        Implements IView


        Public Grid As Xceed.Grid.GridControl


        Private _controller As DocumentGridController = Nothing
        Private _state As DocumentGridState = Nothing

        ''' <summary>
        ''' Only name and value get visible widths, 180 and 350; document_id, datasource and
        ''' dataname are given width 0.
        ''' </summary>
        Private Shared _defaultColumns() As OBVEVO.Common.CS.UI.Grids.ColumnInfo = { _
            New OBVEVO.Common.CS.UI.Grids.ColumnInfo("name", "Параметры документа", 180, True, True), _
            New OBVEVO.Common.CS.UI.Grids.ColumnInfo("value", "", 350, True, True), _
            New OBVEVO.Common.CS.UI.Grids.ColumnInfo("document_id", "document_id", 0, True, False), _
            New OBVEVO.Common.CS.UI.Grids.ColumnInfo("datasource", "datasource", 0, True, False), _
            New OBVEVO.Common.CS.UI.Grids.ColumnInfo("dataname", "dataname", 0, True, False) _
            }

        Public Sub New(ByVal grid As Xceed.Grid.GridControl)
            Me.Grid = grid
        End Sub

        Public Overridable Property Controller() As IController Implements IView.Controller
            Get
                Return _controller
            End Get
            Set(ByVal value As IController)
                ' DirectCast accepts Nothing but throws for any controller other than a
                ' DocumentGridController.
                _controller = DirectCast(value, DocumentGridController)
            End Set
        End Property


        Public ReadOnly Property DefaultColumns() As System.Collections.IList
            Get
                ' Returns the shared array itself, so a change made through this list reaches
                ' every instance.
                Return _defaultColumns
            End Get
        End Property

        ''' <summary> Состояние </summary>
        Public Property State() As IState Implements IView.State
            Get
                ' Created on first read so the view always has a state; the setter replaces it and
                ' accepts only a DocumentGridState or Nothing.
                If _state Is Nothing Then _state = New DocumentGridState(Me)
                Return _state
            End Get
            Set(ByVal value As IState)
                _state = DirectCast(value, DocumentGridState)
            End Set
        End Property

    End Class
End Namespace
