' Fills a selection list with every manager procedure and reports back which ones the user
' checked. On load, the procedures are fetched, sorted and passed to SelectionItems1 with three
' column definitions. The two links send select-all and unselect-all commands to that list.
' SelectionRows reads the checked rows from the list's own selection state, so it only has content
' after Load has run.
Option Strict On
Option Explicit On


Namespace CreditorClaims
Public Class ProcedureSelectionStep

    ''' <summary>
    ''' Despite its name, this holds the whole sorted list that was loaded, not the user's choice.
    ''' </summary>
    Protected _selectedRows() As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = Nothing

    Public Sub New()

        MyBase.New()

        InitializeComponent()

    End Sub

    Public ReadOnly Property SelectionRows() As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow()
        Get
            ' Cast fails during enumeration if the selection state holds an item that is not a
            ' ManagerProcedureRow.
            Return SelectionItems1.SelectionState.SelectionRows.Cast(Of OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow)().ToArray()
        End Get
    End Property

    Private Sub StepSelectionColumns_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim NameMember As ColumnInfo2() = New ColumnInfo2() {
                New ColumnInfo2("p_shortname", "Тип", GetType(System.String), 50),
                New ColumnInfo2("d_name", "Предприятие", GetType(System.String), 300),
                New ColumnInfo2("m_shortname", "Управляющий", GetType(System.String), 120)
        }

        Dim ManagerProcedures As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetAll(False, Nothing)
        ' procedure_id breaks ties, so rows for the same enterprise keep a fixed order.
        _selectedRows = (From x As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
                          In ManagerProcedures.ManagerProcedure
                       Order By x.d_name, x.procedure_id).ToArray

        Me.SelectionItems1.LoadItems(_selectedRows, NameMember)
    End Sub


    Private Sub linkSelectAll_Click(sender As System.Object, e As System.EventArgs) Handles linkSelectAll.Click
        Me.SelectionItems1.Controller.DoCommand("SelectAll")

    End Sub

    Private Sub linkUnselectAll_Click(sender As System.Object, e As System.EventArgs) Handles linkUnselectAll.Click
        Me.SelectionItems1.Controller.DoCommand("UnselectAll")

    End Sub
End Class
End Namespace
