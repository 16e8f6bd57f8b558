Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArbitrationAppealForm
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
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtAppealRe = New System.Windows.Forms.TextBox()
        Me.txtAppealResultText = New System.Windows.Forms.TextBox()
        Me.txtAppealResultNumber = New System.Windows.Forms.TextBox()
        Me.mtbAppealDate = New System.Windows.Forms.MaskedTextBox()
        Me.dpAppealDate = New OBVEVO.Common.DatePicker()
        Me.txtAppealText = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ucAppealLook = New OBVEVO.UIBase.UCObjectPicker()
        Me.ucAppealContact = New OBVEVO.UIBase.UCObjectPicker()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(463, 398)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(565, 398)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtAppealRe
        '
        Me.txtAppealRe.Location = New System.Drawing.Point(183, 331)
        Me.txtAppealRe.Name = "txtAppealRe"
        Me.txtAppealRe.Size = New System.Drawing.Size(478, 20)
        Me.txtAppealRe.TabIndex = 7
        '
        'txtAppealResultText
        '
        Me.txtAppealResultText.Location = New System.Drawing.Point(183, 235)
        Me.txtAppealResultText.Multiline = True
        Me.txtAppealResultText.Name = "txtAppealResultText"
        Me.txtAppealResultText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAppealResultText.Size = New System.Drawing.Size(478, 90)
        Me.txtAppealResultText.TabIndex = 6
        '
        'txtAppealResultNumber
        '
        Me.txtAppealResultNumber.Location = New System.Drawing.Point(183, 209)
        Me.txtAppealResultNumber.Name = "txtAppealResultNumber"
        Me.txtAppealResultNumber.Size = New System.Drawing.Size(478, 20)
        Me.txtAppealResultNumber.TabIndex = 5
        '
        'mtbAppealDate
        '
        Me.mtbAppealDate.Location = New System.Drawing.Point(183, 61)
        Me.mtbAppealDate.Mask = "00/00/0000"
        Me.mtbAppealDate.Name = "mtbAppealDate"
        Me.mtbAppealDate.Size = New System.Drawing.Size(96, 20)
        Me.mtbAppealDate.TabIndex = 2
        Me.mtbAppealDate.ValidatingType = GetType(Date)
        '
        'dpAppealDate
        '
        Me.dpAppealDate.DateFormat = OBVEVO.Common.Util.DateFormat.Default
        Me.dpAppealDate.Location = New System.Drawing.Point(282, 62)
        Me.dpAppealDate.Name = "dpAppealDate"
        Me.dpAppealDate.Size = New System.Drawing.Size(16, 16)
        Me.dpAppealDate.TabIndex = 6
        '
        'txtAppealText
        '
        Me.txtAppealText.Location = New System.Drawing.Point(183, 87)
        Me.txtAppealText.Multiline = True
        Me.txtAppealText.Name = "txtAppealText"
        Me.txtAppealText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAppealText.Size = New System.Drawing.Size(478, 90)
        Me.txtAppealText.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 334)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(132, 13)
        Me.Label9.TabIndex = 29
        Me.Label9.Text = "Сведения о пересмотре:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 238)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(106, 13)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "Принятое решение:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 212)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(147, 13)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Дата документа по итогам:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 185)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(168, 13)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "Орган, рассмотревший жалобу:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 64)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(146, 13)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "Дата поступления жалобы:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 90)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 13)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Суть жалобы:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(124, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Сведения о заявителе:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(398, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Жалоба на действие (бездействие) арбитражного управляющего"
        '
        'ucAppealLook
        '
        Me.ucAppealLook.BackColor = System.Drawing.Color.Transparent
        Me.ucAppealLook.Location = New System.Drawing.Point(183, 183)
        Me.ucAppealLook.Margin = New System.Windows.Forms.Padding(2)
        Me.ucAppealLook.Name = "ucAppealLook"
        Me.ucAppealLook.Size = New System.Drawing.Size(478, 24)
        Me.ucAppealLook.TabIndex = 4
        '
        'ucAppealContact
        '
        Me.ucAppealContact.BackColor = System.Drawing.Color.Transparent
        Me.ucAppealContact.Location = New System.Drawing.Point(183, 35)
        Me.ucAppealContact.Margin = New System.Windows.Forms.Padding(2)
        Me.ucAppealContact.Name = "ucAppealContact"
        Me.ucAppealContact.Size = New System.Drawing.Size(478, 24)
        Me.ucAppealContact.TabIndex = 1
        '
        'FormManagerAppealPropsPerson
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(676, 440)
        Me.Controls.Add(Me.ucAppealLook)
        Me.Controls.Add(Me.ucAppealContact)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtAppealRe)
        Me.Controls.Add(Me.txtAppealResultText)
        Me.Controls.Add(Me.txtAppealResultNumber)
        Me.Controls.Add(Me.mtbAppealDate)
        Me.Controls.Add(Me.dpAppealDate)
        Me.Controls.Add(Me.txtAppealText)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormManagerAppealPropsPerson"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Жалоба на АУ"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents txtAppealRe As TextBox
    Friend WithEvents txtAppealResultText As TextBox
    Friend WithEvents txtAppealResultNumber As TextBox
    Friend WithEvents mtbAppealDate As MaskedTextBox
    Friend WithEvents dpAppealDate As OBVEVO.Common.DatePicker
    Friend WithEvents txtAppealText As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ucAppealContact As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents ucAppealLook As OBVEVO.UIBase.UCObjectPicker
End Class
End Namespace
