Namespace CreditorClaims
Partial Class ContactEditForm
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    Friend WithEvents tbLastName As System.Windows.Forms.TextBox
    Friend WithEvents lblLName As System.Windows.Forms.Label
    Friend WithEvents tbShortName As System.Windows.Forms.TextBox
    Friend WithEvents lblShortName As System.Windows.Forms.Label
    Friend WithEvents txtFullName As System.Windows.Forms.TextBox
    Friend WithEvents lblFullName As System.Windows.Forms.Label
    Friend WithEvents tabPropsGeneral As System.Windows.Forms.TabPage
    Friend WithEvents rFemale As System.Windows.Forms.RadioButton
    Friend WithEvents rMale As System.Windows.Forms.RadioButton
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents imglButton As System.Windows.Forms.ImageList
    Friend WithEvents tabMemo As System.Windows.Forms.TabPage
    Friend WithEvents tbDescription As System.Windows.Forms.TextBox
    Friend WithEvents tabContactInfo As System.Windows.Forms.TabPage
    Friend WithEvents tbBankSchet As System.Windows.Forms.TextBox
    Friend WithEvents tbBankKorrschet As System.Windows.Forms.TextBox
    Friend WithEvents tbBankBIK As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblContactKpp As System.Windows.Forms.Label
    Friend WithEvents txtINN As System.Windows.Forms.TextBox
    Friend WithEvents txtKPP As System.Windows.Forms.TextBox
    Friend WithEvents cbIsAccredited As System.Windows.Forms.CheckBox
    Friend WithEvents txtOgrn As System.Windows.Forms.TextBox
    Friend WithEvents lblOgrn As System.Windows.Forms.Label
    Friend WithEvents DeptorBindingList As DebtorBindingList
    Friend WithEvents chLinkCurrentDebtor As System.Windows.Forms.CheckBox
    Friend WithEvents cmDeptors As System.Windows.Forms.ContextMenu
    Friend WithEvents tbBankLicschet As System.Windows.Forms.TextBox
    Friend WithEvents tbBankBranchName As System.Windows.Forms.TextBox
    Friend WithEvents tbBankRequisites As System.Windows.Forms.TextBox
    Friend WithEvents rbBankStructured As System.Windows.Forms.RadioButton
    Friend WithEvents rbBankNotStructured As System.Windows.Forms.RadioButton
    Friend WithEvents lnkBank As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkSearchBank As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents gbPostAddress As System.Windows.Forms.GroupBox
    Friend WithEvents chbCopy As System.Windows.Forms.CheckBox
    Friend WithEvents gbRegAddress As System.Windows.Forms.GroupBox
    Friend WithEvents btnFill As System.Windows.Forms.Button
    Friend WithEvents txtDirector As System.Windows.Forms.TextBox
    Friend WithEvents grpPassport As System.Windows.Forms.GroupBox
    Friend WithEvents cbPassport As System.Windows.Forms.ComboBox
    Friend WithEvents txtPassportGiven As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPassportNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPassportSeries As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tabBankInfo As System.Windows.Forms.TabPage
    Friend WithEvents btnCreateAnalyticsRequest As System.Windows.Forms.Button
    Friend WithEvents tabAnalytics As System.Windows.Forms.TabPage
    Friend WithEvents lnkCopyFullRegAddress As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkCopyFullPostAddress As System.Windows.Forms.LinkLabel
#End Region

End Class
End Namespace
