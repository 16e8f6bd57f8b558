Namespace DataMart.Profile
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
        Me.ucWebView2 = New GARTARO.WebView2Adapter.UCWebView2Container()
        Me.SuspendLayout()
        '
        'ucWebView2
        '
        Me.ucWebView2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucWebView2.IsAvailableBrowserWarnMessages = False
        Me.ucWebView2.IsAvailableConsoleMessages = True
        Me.ucWebView2.IsAvailableRuntimeErrorMessages = True
        Me.ucWebView2.IsBuiltInErrorPageEnabled = False
        Me.ucWebView2.IsWebBrowserContextMenuAvailable = False
        Me.ucWebView2.Location = New System.Drawing.Point(0, 0)
        Me.ucWebView2.Name = "ucWebView2"
        Me.ucWebView2.ObjectForScriptingName = "external"
        Me.ucWebView2.Size = New System.Drawing.Size(760, 358)
        Me.ucWebView2.TabIndex = 0
        Me.ucWebView2.UserAgent = ""
        '
        'FormSROProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(760, 358)
        Me.Controls.Add(Me.ucWebView2)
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

    Friend WithEvents ucWebView2 As GARTARO.WebView2Adapter.UCWebView2Container
End Class
End Namespace
