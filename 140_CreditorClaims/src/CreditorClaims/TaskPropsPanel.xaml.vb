' A WPF panel that hosts a WinForms ManagerTaskPropsPanel for one manager procedure. The
' constructor looks up the procedure's debtor and creates the inner panel, Grid_Loaded places it
' in a WindowsFormsHost, and SetProcedureParams passes text straight to the inner panel's fields.
Namespace CreditorClaims
Partial Public Class TaskPropsPanel

    Private _debtorId As Guid
    Private _managerProcedureId As Guid
    Private _propsPanel As ManagerTaskPropsPanel

    Public Sub New(ByVal managerProcedureId As Guid)
        InitializeComponent()
        ' Expects at least one procedure row for the id. With none, Rows(0) throws and the panel
        ' is not built.
        Dim procedure As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = CType(OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(managerProcedureId).ManagerProcedure.Rows(0), OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow)
        _debtorId = procedure.deptor_id
        _managerProcedureId = managerProcedureId
        _propsPanel = New ManagerTaskPropsPanel(_debtorId, _managerProcedureId)
    End Sub

    Private Sub Grid_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim host As New System.Windows.Forms.Integration.WindowsFormsHost()
        host.Child = _propsPanel
        WebBrowserGrid.Children.Add(host)
    End Sub

    ''' <summary>
    ''' The inner panel already exists once the constructor has run, so this can be called before
    ''' the grid has loaded.
    ''' </summary>
    Public Sub SetProcedureParams(ByVal taskProps As String, ByVal elrolorMessageText As String)
        _propsPanel._taskProps = taskProps
        _propsPanel._elrolorMessageText = elrolorMessageText
    End Sub

End Class
End Namespace
