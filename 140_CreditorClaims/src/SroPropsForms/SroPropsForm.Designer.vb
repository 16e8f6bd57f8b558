Namespace SroPropsForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SroPropsForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WebViewHost = New GARTARO.WebView2Adapter.UCWebView2Container()
        Me.SuspendLayout()
        '
        'WebViewHost
        '
        Me.WebViewHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebViewHost.IsAvailableBrowserWarnMessages = False
        Me.WebViewHost.IsAvailableConsoleMessages = True
        Me.WebViewHost.IsAvailableRuntimeErrorMessages = True
        Me.WebViewHost.IsBuiltInErrorPageEnabled = False
        Me.WebViewHost.IsWebBrowserContextMenuAvailable = False
        Me.WebViewHost.Location = New System.Drawing.Point(0, 0)
        Me.WebViewHost.Name = "ucWebView2"
        Me.WebViewHost.ObjectForScriptingName = "external"
        Me.WebViewHost.Size = New System.Drawing.Size(760, 358)
        Me.WebViewHost.TabIndex = 0
        Me.WebViewHost.UserAgent = ""
        '
        'FormSROProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(760, 358)
        Me.Controls.Add(Me.WebViewHost)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSROProps"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Информация о СРО"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WebViewHost As GARTARO.WebView2Adapter.UCWebView2Container
End Class
End Namespace
