Namespace ManagerProcedureForms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Class ManagerReportPreviewForm
        Inherits System.Windows.Forms.Form

        'Форма переопределяет dispose для очистки списка компонентов.
        <System.Diagnostics.DebuggerNonUserCode()>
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

        'Может быть изменено с помощью конструктора форм.
        'Не изменяйте его с помощью редактора исходного кода.
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.wbManagerReportPreview = New GARTARO.WebView2Adapter.UCWebView2Container()
            Me.SuspendLayout()
            '
            'wbManagerReportPreview
            '
            Me.wbManagerReportPreview.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.wbManagerReportPreview.Dock = System.Windows.Forms.DockStyle.Fill
            Me.wbManagerReportPreview.IsAvailableBrowserWarnMessages = False
            Me.wbManagerReportPreview.IsAvailableConsoleMessages = True
            Me.wbManagerReportPreview.IsAvailableRuntimeErrorMessages = True
            Me.wbManagerReportPreview.IsBuiltInErrorPageEnabled = False
            Me.wbManagerReportPreview.IsWebBrowserContextMenuAvailable = False
            Me.wbManagerReportPreview.Location = New System.Drawing.Point(0, 0)
            Me.wbManagerReportPreview.Name = "wbManagerReportPreview"
            Me.wbManagerReportPreview.ObjectForScriptingName = "external"
            Me.wbManagerReportPreview.Size = New System.Drawing.Size(1274, 872)
            Me.wbManagerReportPreview.TabIndex = 0
            Me.wbManagerReportPreview.UserAgent = ""
            '
            'ManagerReportPreviewForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.ClientSize = New System.Drawing.Size(1274, 872)
            Me.Controls.Add(Me.wbManagerReportPreview)
            Me.MinimizeBox = False
            Me.MinimumSize = New System.Drawing.Size(1170, 911)
            Me.Name = "FormManagerReportPreviewPersonal"
            Me.ShowIcon = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Просмотр предварительного отчёта"
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents wbManagerReportPreview As GARTARO.WebView2Adapter.UCWebView2Container

    End Class
End Namespace
