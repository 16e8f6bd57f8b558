Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SupportActivationForm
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
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.linkDordadorRu = New System.Windows.Forms.LinkLabel()
        Me.linkProfileRsitrRu = New System.Windows.Forms.LinkLabel()
        Me.lblOrder = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.linkSupport = New System.Windows.Forms.LinkLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(542, 17)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Данная функция недоступна без действующей технической поддержки"
        '
        'linkDordadorRu
        '
        Me.linkDordadorRu.AutoSize = True
        Me.linkDordadorRu.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.linkDordadorRu.LinkArea = New System.Windows.Forms.LinkArea(31, 38)
        Me.linkDordadorRu.Location = New System.Drawing.Point(12, 35)
        Me.linkDordadorRu.Name = "linkDordadorRu"
        Me.linkDordadorRu.Size = New System.Drawing.Size(253, 21)
        Me.linkDordadorRu.TabIndex = 1
        Me.linkDordadorRu.TabStop = True
        Me.linkDordadorRu.Text = "Оплатить услугу можно на сайте vendor.example"
        Me.linkDordadorRu.UseCompatibleTextRendering = True
        '
        'linkProfileRsitrRu
        '
        Me.linkProfileRsitrRu.AutoSize = True
        Me.linkProfileRsitrRu.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.linkProfileRsitrRu.LinkArea = New System.Windows.Forms.LinkArea(2, 15)
        Me.linkProfileRsitrRu.Location = New System.Drawing.Point(252, 35)
        Me.linkProfileRsitrRu.Name = "linkProfileRsitrRu"
        Me.linkProfileRsitrRu.Size = New System.Drawing.Size(130, 21)
        Me.linkProfileRsitrRu.TabIndex = 2
        Me.linkProfileRsitrRu.TabStop = True
        Me.linkProfileRsitrRu.Text = "в личном кабинете."
        Me.linkProfileRsitrRu.UseCompatibleTextRendering = True
        '
        'lblOrder
        '
        Me.lblOrder.AutoSize = True
        Me.lblOrder.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblOrder.Location = New System.Drawing.Point(12, 56)
        Me.lblOrder.Name = "lblOrder"
        Me.lblOrder.Size = New System.Drawing.Size(218, 14)
        Me.lblOrder.TabIndex = 3
        Me.lblOrder.Text = "Заказать счет можно по телефонам:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label3.Location = New System.Drawing.Point(12, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(118, 14)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "+7 (3000) 00 00 01"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label4.Location = New System.Drawing.Point(12, 98)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(118, 14)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "+7 (400) 000 00 02"
        '
        'linkSupport
        '
        Me.linkSupport.AutoSize = True
        Me.linkSupport.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.linkSupport.LinkArea = New System.Windows.Forms.LinkArea(20, 17)
        Me.linkSupport.Location = New System.Drawing.Point(15, 119)
        Me.linkSupport.Name = "linkSupport"
        Me.linkSupport.Size = New System.Drawing.Size(250, 21)
        Me.linkSupport.TabIndex = 6
        Me.linkSupport.TabStop = True
        Me.linkSupport.Text = "Или напишите нам на " & Global.OBVEVO.Common.Settings.Instance.InfoEmail
        Me.linkSupport.UseCompatibleTextRendering = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 142)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(0, 6, 5, 5)
        Me.Panel1.Size = New System.Drawing.Size(570, 36)
        Me.Panel1.TabIndex = 7
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(355, 6)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(0)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(210, 25)
        Me.btnOk.TabIndex = 15
        Me.btnOk.Text = "Активировать техническую поддержку"
        '
        'FormActivateSupportMessage
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(570, 178)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.linkSupport)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblOrder)
        Me.Controls.Add(Me.linkProfileRsitrRu)
        Me.Controls.Add(Me.linkDordadorRu)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormActivateSupportMessage"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblTitle As Label
    Friend WithEvents linkDordadorRu As LinkLabel
    Friend WithEvents linkProfileRsitrRu As LinkLabel
    Friend WithEvents lblOrder As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents linkSupport As LinkLabel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnOk As Button
End Class
End Namespace
