' A web-browser form for an account transaction's income: it stores the transaction id given at
' construction, and when its load handler runs it opens the income page, sets up the context menu
' for input elements and reports the form caption as the screen name.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports OBVEVO.AMADesktopState
Imports OBVEVO.WebForms.Helpers.Browser
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Gecko
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Contextmenu
Imports OBVEVO.Data
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Account

Namespace CreditorClaims
    <ComVisible(True)>
    Public Class AccountTransactionIncomeForm
        Inherits OBVEVO.WebForms.WebBrowserFormBase
        Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Account.IAccountTransactionIncome

        Private _transactionId As Guid

        Private ReadOnly Property AMAState As WorkspaceState
            Get
                ' Throws InvalidCastException if the shared controller instance is not a
                ' MainController.
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        Public Sub New(transactionId As Guid)
            MyBase.New()

            InitializeComponent()

            ' Set after InitializeComponent, so these override the designer values; 120 DPI is
            ' 125% of the 96 DPI default.
            Me.AutoScaleDimensions = New SizeF(120.0!, 120.0!)
            Me.AutoScaleMode = AutoScaleMode.Dpi
            _transactionId = transactionId
        End Sub

        Public Sub OnFormLoad(sender As Object, e As System.EventArgs)
            WebBrowser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.AccountTransactionIncomePath)
            SetContextMenuItemForInputElement()
            SendScreenToGoogleAnalitycs(DirectCast(Me, Form).Text)
        End Sub

    End Class
End Namespace
