Namespace CreditorClaims
Partial Class DebtorForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Friend WithEvents mtbDeathDate As System.Windows.Forms.MaskedTextBox
	Friend WithEvents Label27 As System.Windows.Forms.Label
	Friend WithEvents dpGivenDate As OBVEVO.Common.DatePicker
	Friend WithEvents mtbDeceasedInfoGivenDate As System.Windows.Forms.MaskedTextBox
	Friend WithEvents txtDeceasedInfoNumber As System.Windows.Forms.TextBox
	Friend WithEvents Label26 As System.Windows.Forms.Label
	Friend WithEvents txtDeceasedInfoSeries As System.Windows.Forms.TextBox
	Friend WithEvents Label24 As System.Windows.Forms.Label
	Friend WithEvents cbDeregistered As System.Windows.Forms.CheckBox
	Friend WithEvents tabReceivingPayments As System.Windows.Forms.TabPage
    Friend WithEvents UcReceivingPaymentsTab1 As OBVEVO.Data.CS.UCReceivingPaymentsTab
	Friend WithEvents UcDebtorAccountsTab1 As OBVEVO.Data.CS.UCDebtorAccountsTab
	Friend WithEvents lnkNameDeclension As OBVEVO.NameDeclension.Forms.Controls.LinkNameDeclension
	Friend WithEvents btnOldPacketRequest As System.Windows.Forms.Button
	Friend WithEvents lblPhysicalPasswordData As System.Windows.Forms.Label
    Friend WithEvents linkCopyPassport As System.Windows.Forms.LinkLabel
	Friend WithEvents lnkPassport As OBVEVO.Data.CS.PassportLinkLabel
	Friend WithEvents pnlPhysicalStatus As System.Windows.Forms.Panel
	Friend WithEvents PanelWithStatusPhysical As System.Windows.Forms.Panel
	Friend WithEvents rbIsEmployable As System.Windows.Forms.RadioButton
	Friend WithEvents rbIsPensioner As System.Windows.Forms.RadioButton
	Friend WithEvents lblStatusPhysical As System.Windows.Forms.Label
	Friend WithEvents pnlMailData As System.Windows.Forms.Panel
	Friend WithEvents lblPhysicalInfo As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents lblStatus As System.Windows.Forms.Label
	Friend WithEvents lnStatus As System.Windows.Forms.Label
    Friend WithEvents lnkPhysical As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkStatus As System.Windows.Forms.LinkLabel
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents lnkDeath As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents lblPassport As System.Windows.Forms.Label
    Friend WithEvents lnkAll As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlMainJuridical As System.Windows.Forms.Panel
    Friend WithEvents lblIFNS As System.Windows.Forms.Label
    Friend WithEvents pnlEGRUL As System.Windows.Forms.Panel
    Friend WithEvents lblNumber As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents pnlDirector As System.Windows.Forms.Panel
    Friend WithEvents lblDirector As System.Windows.Forms.Label
    Friend WithEvents lnkCopyAll As System.Windows.Forms.LinkLabel
    Friend WithEvents tabDocuments As System.Windows.Forms.TabPage
	Friend WithEvents UcDocumentScansTab1 As Global.GARTARO.FileStore.Forms.UCDocumentScansTab

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        If Not UcDebtorAccountsTab1.Disposing AndAlso Not UcDebtorAccountsTab1.IsDisposed Then
            Try
                RemoveHandler UcDebtorAccountsTab1.PreviewOpenBankRequest, AddressOf ReloadView
            Catch
            End Try
        End If
        MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents btnOk As System.Windows.Forms.Button
	Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
	Friend WithEvents tipChangeCategory As System.Windows.Forms.ToolTip
	Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents imglButton As System.Windows.Forms.ImageList
    Friend WithEvents btnPackageSpousesWards As System.Windows.Forms.Button
    Friend WithEvents btnExtractFromEGRUL As System.Windows.Forms.Button
    Friend WithEvents tipPreviousNamesDocumentsLabel As System.Windows.Forms.ToolTip
    Private _components As System.ComponentModel.IContainer
#End Region
End Class
End Namespace
