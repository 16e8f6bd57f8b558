' Shows a browser-hosted page for editing one account's money-transaction properties in a
' fixed-size dialog centred on its parent. The constructor runs InitializeForm, which sizes the
' window and wires HandleFormLoad to Load, then stores the account identifier. Navigation to the
' page path, the input context menu and the analytics screen report all wait until the form loads.
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Account

Namespace CreditorClaims
''' <summary>
''' Marks the class as visible to COM, so its public members can be reached through COM interop.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class AccountTransactionTransferForm
    Inherits OBVEVO.WebForms.WebBrowserFormBase
    Implements IAccountTransactionTransfer

    Private accountId As Guid 'Идентификатор счета, для которого редактируется свойства операций

    Private ReadOnly Property AMAState As WorkspaceState
        Get
            ' Throws InvalidCastException if the controller instance does not implement
            ' MainController.
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Public Sub New(ByVal accountIdValue As System.Guid)
        InitializeForm()
        ' Runs after InitializeForm, so this 120-DPI scaling basis replaces the 96-DPI basis set
        ' there.
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.accountId = accountIdValue
    End Sub

    Private Sub InitializeForm()
        'Дефолтные размеры формы
        Dim dw As Integer = 1264
        Dim dh As Integer = 842

        'Определяем текущий DPI у пользователя и соответственно пропорционально изменяем ширину и высоту
        Using g As Graphics = Me.CreateGraphics()
            Dim dpiX As Integer = CInt(g.DpiX)
            Dim ratio As Double = 1.0
            ' Only screens above 96 DPI change the ratio. At 144 DPI it is 1.5, so 1264×842
            ' becomes 843×561 after CInt rounding, while 96 DPI or less keeps 1.
            If dpiX > 96 Then
                ratio = dpiX / 96.0
            End If
            dw = CInt(dw / ratio)
            dh = CInt(dh / ratio)
        End Using
        Me.AutoScaleDimensions = New Drawing.SizeF(96, 96)
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New Drawing.Size(1018, 710)
        Me.Location = New Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        AddHandler Me.Load, New System.EventHandler(AddressOf Me.HandleFormLoad)
        Me.Name = "FormAccountTransactionSummaryTransferProps"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства денежных операций"
        Me.ResumeLayout(False)

    End Sub

    Public Sub HandleFormLoad(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.WebBrowser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.AccountTransactionTransferPath)
        Me.SetContextMenuItemForInputElement()
        Me.SendScreenToGoogleAnalitycs(Me.Text)
    End Sub

End Class
End Namespace
