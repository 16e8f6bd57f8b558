' Holds the view state of the procedure template list: the grid row the user selected, and that
' row's procedure ID. ProcedureID returns Guid.Empty when no row is selected; otherwise it reads
' the row's "procedure_id" cell.
Imports Xceed.Grid
Imports OBVEVO.UIBase

Namespace CreditorClaims
''' <summary>
''' ProcedureTemplateState
''' </summary>
Public Class ProcedureTemplateState
    Inherits BaseState

    ''' <summary>
    ''' ProcedureID - идентификатор выбранного типа процедуры
    ''' </summary>
    Public ReadOnly Property ProcedureID() As Guid
        Get
            If SelectedRow Is Nothing Then
                Return Guid.Empty
            Else
                Return CType(SelectedRow.Cells("procedure_id").Value, Guid)
            End If
        End Get
    End Property

    Public SelectedRow As Xceed.Grid.DataRow

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub  

End Class
End Namespace
