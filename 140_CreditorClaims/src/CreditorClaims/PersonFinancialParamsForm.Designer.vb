Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PersonFinancialParamsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PersonFinancialParamsForm))
        Me.WebBrowserFinanalizPerson = New System.Windows.Forms.WebBrowser()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.linkResultFA = New System.Windows.Forms.LinkLabel()
        Me.LabelResults = New System.Windows.Forms.Label()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'WebBrowserFinanalizPerson
        '
        Me.WebBrowserFinanalizPerson.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowserFinanalizPerson.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowserFinanalizPerson.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowserFinanalizPerson.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowserFinanalizPerson.Name = "WebBrowserFinanalizPerson"
        Me.WebBrowserFinanalizPerson.Size = New System.Drawing.Size(788, 270)
        Me.WebBrowserFinanalizPerson.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.linkResultFA)
        Me.Panel1.Controls.Add(Me.LabelResults)
        Me.Panel1.Controls.Add(Me.ButtonOk)
        Me.Panel1.Controls.Add(Me.ButtonCancel)
        Me.Panel1.Controls.Add(Me.WebBrowserFinanalizPerson)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(788, 464)
        Me.Panel1.TabIndex = 3
        '
        'linkResultFA
        '
        Me.linkResultFA.AutoSize = True
        Me.linkResultFA.Location = New System.Drawing.Point(98, 309)
        Me.linkResultFA.MaximumSize = New System.Drawing.Size(520, 0)
        Me.linkResultFA.Name = "linkResultFA"
        Me.linkResultFA.Size = New System.Drawing.Size(507, 91)
        Me.linkResultFA.TabIndex = 5
        Me.linkResultFA.TabStop = True
        Me.linkResultFA.Text = resources.GetString("linkResultFA.Text")
        '
        'LabelResults
        '
        Me.LabelResults.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelResults.AutoSize = True
        Me.LabelResults.Location = New System.Drawing.Point(98, 283)
        Me.LabelResults.Name = "LabelResults"
        Me.LabelResults.Size = New System.Drawing.Size(418, 13)
        Me.LabelResults.TabIndex = 4
        Me.LabelResults.Text = "Сведения о проведении анализа финансового состояния должника в отчете АУ:"
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Location = New System.Drawing.Point(444, 429)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(251, 23)
        Me.ButtonOk.TabIndex = 3
        Me.ButtonOk.Text = "Оформить финансовый анализ документом"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(701, 429)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Отмена"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'FormFinanalizPersonParams
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(788, 464)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFinanalizPersonParams"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Формирование финансового анализа"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WebBrowserFinanalizPerson As WebBrowser
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ButtonOk As Button
    Friend WithEvents ButtonCancel As Button
    Friend WithEvents LabelResults As Label
    Friend WithEvents linkResultFA As LinkLabel
End Class
End Namespace
