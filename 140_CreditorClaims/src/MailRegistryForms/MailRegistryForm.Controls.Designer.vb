Namespace MailRegistryForms
Partial Class MailRegistryForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnlControls As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tbpMain As System.Windows.Forms.TabPage
    Friend WithEvents tolValidation As System.Windows.Forms.ToolTip
    Friend WithEvents pnlMailRegistryProps As System.Windows.Forms.Panel
    Friend WithEvents linkPostTransaction As System.Windows.Forms.LinkLabel
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDocumentName As System.Windows.Forms.TextBox
    Friend WithEvents mtbSendDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dtpSendDate As OBVEVO.Common.DatePicker
    Friend WithEvents lblSendDate As System.Windows.Forms.Label
    Friend WithEvents lblRegistryNumber As System.Windows.Forms.Label
    Friend WithEvents txtRegistryNumber As System.Windows.Forms.TextBox
    Friend WithEvents pnlRegistryAttach As System.Windows.Forms.Panel
    Friend WithEvents pnlAttachControls As System.Windows.Forms.Panel
    Friend WithEvents tlbRegistryControls As System.Windows.Forms.ToolStrip
    Friend WithEvents btnDeleteMailOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPrintRegistry As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents mnuPrintRegistryForm1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrintRegistryForm2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrintRegistryForm103 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrintRegistryForm103xls As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbSaveInFileStorage As System.Windows.Forms.CheckBox
    Friend WithEvents btnGeneratePrMail As System.Windows.Forms.Button
    Friend WithEvents btnGetPostalNumbers As System.Windows.Forms.Button
    Friend WithEvents lblShippingAmount As System.Windows.Forms.Label
    Friend WithEvents lblShippingName As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents lblShippingNameValue As LinkLabel
    Friend WithEvents lblShippingAmountValue As System.Windows.Forms.Label
    Friend WithEvents lblTypeNotice As System.Windows.Forms.Label
    Friend WithEvents txtTypeNoticeReadOnly As System.Windows.Forms.TextBox
    Friend WithEvents btnF103 As System.Windows.Forms.Button
    Friend WithEvents btnEnvelopes As System.Windows.Forms.Button
    Friend WithEvents btnNotifications As System.Windows.Forms.Button
    Friend WithEvents lblShippingNameValueEmpty As System.Windows.Forms.Label
    Friend WithEvents txtTypePaymentReadOnly As System.Windows.Forms.TextBox
    Friend WithEvents lblTypePayment As System.Windows.Forms.Label
    Friend WithEvents cmbTypePayment As System.Windows.Forms.ComboBox
    Friend WithEvents txtTypeEnvelopeReadOnly As System.Windows.Forms.TextBox
    Friend WithEvents lblTypeEnvelope As System.Windows.Forms.Label
    Friend WithEvents cmbTypeEnvelope As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblRecipientsCount As System.Windows.Forms.Label
    Friend WithEvents lblTotalWeight As System.Windows.Forms.Label
    Friend WithEvents lblDeclaredValue As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbOps As System.Windows.Forms.ComboBox
    Friend WithEvents lblWeightType As System.Windows.Forms.Label
    Friend WithEvents txtWeightType As System.Windows.Forms.TextBox
    Friend WithEvents labelGram As System.Windows.Forms.Label
    Friend WithEvents cmbNoReturn As System.Windows.Forms.ComboBox
    Friend WithEvents lblNoReturn As System.Windows.Forms.Label
    Friend WithEvents pbNoReturn As System.Windows.Forms.PictureBox
    Friend WithEvents ttHelp As System.Windows.Forms.ToolTip
    Friend WithEvents cmbTypeNotice As ComboBox
End Class
End Namespace
