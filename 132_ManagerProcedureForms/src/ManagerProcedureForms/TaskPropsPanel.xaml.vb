' A WPF panel showing task properties for one manager procedure by hosting a Windows Forms
' ManagerTaskPropsControl. The constructor creates that control, and Grid_Loaded places it into
' WebBrowserGrid. SetBrowserCredentials can be called before the panel loads because the control
' already exists.
Imports System.Windows
Imports System.Windows.Controls
Imports OBVEVO.Data

Namespace ManagerProcedureForms
Public Class TaskPropsPanel
    Inherits System.Windows.Controls.UserControl

#Region "Fields"

    Private _deptorId As Guid
    Private _manProcId As Guid
    Private _rPSSAccountsView As ManagerTaskPropsControl

#End Region

#Region "ctor"

    Public Sub New(manProcId As Guid)
        InitializeComponent()

        ' Requires the procedure lookup to return at least one row; Rows(0) throws on an empty
        ' table.
        Dim jrow = DirectCast(BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.Rows(0), ManagerProcedureDS.ManagerProcedureRow)

        _deptorId = jrow.deptor_id
        _manProcId = manProcId

        ' Created here rather than on load so SetBrowserCredentials has a target from construction
        ' onward.
        _rPSSAccountsView = New ManagerTaskPropsControl(_deptorId, Me._manProcId)
    End Sub

#End Region

#Region "private implementation"

    Private Sub Grid_Loaded(sender As Object, e As RoutedEventArgs)
        ' The Windows Forms control can only sit in the WPF tree inside a WindowsFormsHost.
        Dim wfHost As New Windows.Forms.Integration.WindowsFormsHost
        wfHost.Child = _rPSSAccountsView
        WebBrowserGrid.Children.Add(wfHost)
    End Sub

#End Region

#Region "public procedures"

    Public Sub SetBrowserCredentials(taskProps As String, elrolorMessageText As String)
        _rPSSAccountsView.TaskProps = taskProps
        _rPSSAccountsView.ElrolorMessageText = elrolorMessageText
    End Sub

#End Region

End Class
End Namespace
