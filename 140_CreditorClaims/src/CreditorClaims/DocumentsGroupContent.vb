' Defines a grid of documents listed with their group, and a set of document command names.
' DocumentGroupsView shows two columns, document name and group, and groups rows by the group
' column by default. Its controller always comes from ActionDocumentController's shared instance,
' and its view state is an ActionDocumentViewState. DocumentCommands holds the command name
' strings as constants.
Imports OBVEVO.Common.CS.UI.Grids
Imports Xceed.Grid

Namespace CreditorClaims

    Public Class DocumentGroupsView
        Inherits ExtGridControl

        ''' <summary>
        ''' Columns are shown in this order: the document name column first, then the group column.
        ''' Both are sorted ascending.
        ''' </summary>
        Private Shared ColumnsInfo As ColumnInfo() = {
            New ColumnInfo("dd_document_name", "Название документа", 400, True, True, SortDirection.Ascending, 0),
            New ColumnInfo("g_groupname", "Группа", 300, True, False, SortDirection.Ascending, 1)
            }

        Public Sub New()
            MyBase.IsShowInstruction = True
        End Sub

        ''' <summary>
        ''' The getter ignores anything stored through the setter and returns the shared
        ''' ActionDocumentController instance.
        ''' </summary>
        Public Overrides Property Controller As OBVEVO.UIBase.IController
            Get
                Return ActionDocumentController.ActionControllerInstance
            End Get
            Set(ByVal value As OBVEVO.UIBase.IController)
                MyBase.Controller = value
            End Set
        End Property

        ''' <summary>
        ''' Each read builds a new state object from the grid's current condition.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState As GridViewState
            Get
                Return New ActionDocumentViewState(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState As GridViewState
            Get
                ' This casts the stored State, so it fails if that state is not an
                ' ActionDocumentViewState.
                Return CType(Me.State, ActionDocumentViewState)
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultGroups As System.Collections.IList
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultGroupColumn As String
            Get
                ' This must match the group column name in ColumnsInfo.
                Return "g_groupname"
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultColumns As System.Collections.IList
            Get
                Return ColumnsInfo
            End Get
        End Property

        Public Overrides ReadOnly Property GridName As String
            Get
                Return "DocumentsGroup grid"
            End Get
        End Property
    End Class

    Public NotInheritable Class DocumentCommands
        Public Const NewTemplateDocument As String = "NewTemplateDoc"
        Public Const DeleteDocument As String = "DeleteDoc"
        Public Const ShowDocument As String = "ShowDocument"
        Public Const PrintPlan As String = "PrintPlan"
    End Class
End Namespace
