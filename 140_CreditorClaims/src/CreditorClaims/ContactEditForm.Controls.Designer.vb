Namespace CreditorClaims
Partial Class ContactEditForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblAddress As Label
    Friend WithEvents lblDirector As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents tblAnalyticsQueries As OBVEVO.UIBase.BaseXceedListControl
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents tlpCompanyInfo As TableLayoutPanel
    Friend WithEvents tlpGeneralInfo As TableLayoutPanel
    Friend WithEvents tlpPersonalInfo As TableLayoutPanel
    Friend WithEvents tlpPropsGeneral As TableLayoutPanel
    Friend WithEvents lblCountry As Label
    Friend WithEvents tbCountry As TextBox
    Friend WithEvents tlpBankInfo As TableLayoutPanel
    Friend WithEvents tlpBankStructured As TableLayoutPanel
    Friend WithEvents lblBankBIK As Label
    Friend WithEvents lblBankKorrschet As Label
    Friend WithEvents lblBankSchet As Label
    Friend WithEvents lblBankBranchName As Label
    Friend WithEvents lblBank As Label
    Friend WithEvents lblBankLicschet As Label
    Friend WithEvents lblFax As Label
    Friend WithEvents tbFax As TextBox
    Friend WithEvents tbPhoneCode As TextBox
    Friend WithEvents lblPhoneCode As Label
    Friend WithEvents tlpContactNumberInfo As TableLayoutPanel
    Friend WithEvents lblSex As Label
    Friend WithEvents tlpContactInfo As TableLayoutPanel
    Friend WithEvents tbEmail As TextBox
    Friend WithEvents lblEmail As Label
    Friend WithEvents tbPhoneNumber As TextBox
    Friend WithEvents tbMobile As TextBox
    Friend WithEvents lblPhoneNumber As Label
    Friend WithEvents lblMobile As Label
    Friend WithEvents tlpRegAddress As TableLayoutPanel
    Friend WithEvents tlpPostAddress As TableLayoutPanel
    Friend WithEvents lblCountry2 As Label
    Friend WithEvents tbCountry2 As TextBox
    Friend WithEvents lblAddress2 As Label
    Friend WithEvents lblCity2 As Label
    Friend WithEvents lblRegion2 As Label
    Friend WithEvents lblPostIndex2 As Label
    Friend WithEvents tbAddress2 As TextBox
    Friend WithEvents tbCity2 As TextBox
    Friend WithEvents cbRegion2 As ComboBox
    Friend WithEvents tbPostIndex2 As TextBox
    Friend WithEvents lblCity As Label
    Friend WithEvents lblRegion As Label
    Friend WithEvents lblPostIndex As Label
    Friend WithEvents tbAddress As TextBox
    Friend WithEvents tbCity As TextBox
    Friend WithEvents cbRegion As ComboBox
    Friend WithEvents tbPostIndex As TextBox
    Friend WithEvents lblBIK As Label
    Friend WithEvents txtBIK As TextBox
    Friend WithEvents btnExtractFromEGRUL As Button
    Friend WithEvents lblKod As Label
    Friend WithEvents txtKod As TextBox
End Class
End Namespace
