' State of the procedure managers' grid, built around the current grid row. Row is a public field
' set from outside. ManagerID and ManagerName read the "manager_id" and "lastname" cells from that
' row. ManagerID returns Guid.Empty when no row is set. ManagerName reads the row without that
' check.
Imports GARTARO.Common
Imports GARTARO.Common.CS.UI.Grids
Imports GARTARO.Common.CS.UI.Grids.Web
Imports AMA.ManagerTask
Imports GARTARO.UserPermission
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.FO
Imports OBVEVO.Documents
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase

Namespace CreditorClaims
''' <summary>
''' Состояние руководителей процедуры.
''' </summary>
Public Class ManagerState : Inherits BaseState

    ''' <summary>
    ''' Строка таблицы.
    ''' </summary>
    Public Row As Xceed.Grid.DataRow

    ''' <summary>
    ''' ИД руководителя
    ''' </summary>
    Public ReadOnly Property ManagerID() As Guid
        Get
            If Row Is Nothing Then
                Return Guid.Empty
            Else
                ' Row must be a CellRow, or DirectCast throws. CType throws if the cell does not
                ' hold a Guid.
                Return CType(DirectCast(Row, Xceed.Grid.CellRow).Cells("manager_id").Value, System.Guid)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Фамилия руководителя
    ''' </summary>
    Public ReadOnly Property ManagerName() As String
        Get
            ' With Row set to Nothing, the cast yields Nothing and reading Cells throws
            ' NullReferenceException.
            Return CType(DirectCast(Row, Xceed.Grid.CellRow).Cells("lastname").Value, String)
        End Get
    End Property

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub
End Class
End Namespace
