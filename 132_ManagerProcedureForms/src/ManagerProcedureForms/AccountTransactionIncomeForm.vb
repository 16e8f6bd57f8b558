' Shows the account transaction income page in the form's embedded browser: the constructor stores
' the account id and sets DPI scaling, then the load handler navigates, sets the input context
' menu and reports the form title.
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Account
Namespace ManagerProcedureForms
<System.Runtime.InteropServices.ComVisible(True)>
Public Class AccountTransactionIncomeForm
    Inherits WebBrowserFormBase
    Implements IAccountTransactionIncome


    Private ReadOnly Property CurrentAmaState As WorkspaceState
        Get
            ' CType throws InvalidCastException if the shared controller instance is not a
            ' MainController.
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property
    Sub New(accountId As Guid)
        Me.InitializeComponent()

        ' The layout counts as designed at 120 DPI, so controls scale by the ratio of the
        ' display's DPI to 120.
        AutoScaleDimensions = New Drawing.SizeF(120.0!, 120.0!)
        AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi
        _accountId = accountId


    End Sub

    Private _accountId As Guid

    Public Sub HandleFormLoad(sender As Object, e As EventArgs)


        Me.WebBrowser.Navigate(PathHelper.AccountTransactionIncomePath)

        Me.SetContextMenuItemForInputElement()

        Me.SendScreenToGoogleAnalitycs(Me.Text)
    End Sub

End Class
End Namespace
