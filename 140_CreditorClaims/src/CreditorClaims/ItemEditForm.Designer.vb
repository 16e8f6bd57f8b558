Namespace CreditorClaims
Partial Class ItemEditForm
  Inherits System.Windows.Forms.Form

  Public Sub New()
    InitializeComponent()
    OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
  End Sub

  'Форма переопределяет dispose для очистки списка компонентов.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    DetachCheckHandlers()
    Try
      RemoveHandler biddingPreparationPage.StateChanged, AddressOf SendPageStatistic
    Catch
    End Try
    If disposing Then
      If Not (_components Is Nothing) Then
        _components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Является обязательной для конструктора форм Windows Forms
  Private _components As System.ComponentModel.IContainer

  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents btnOk As System.Windows.Forms.Button
  Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
  Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
  Friend WithEvents TabGeneral As System.Windows.Forms.TabPage
  Friend WithEvents TabBiddingPreparation As System.Windows.Forms.TabPage
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents txtItemNumber As System.Windows.Forms.TextBox
  Friend WithEvents txtName As System.Windows.Forms.TextBox
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label13 As System.Windows.Forms.Label
  Friend WithEvents comboGroups As System.Windows.Forms.ComboBox
  Friend WithEvents imgArrows As System.Windows.Forms.ImageList
  Friend WithEvents pnlMoney As System.Windows.Forms.Panel
  Friend WithEvents txtSum As System.Windows.Forms.TextBox
  Friend WithEvents Label18 As System.Windows.Forms.Label
  Friend WithEvents Label19 As System.Windows.Forms.Label
  Friend WithEvents comboValuta As System.Windows.Forms.ComboBox
  Friend WithEvents comboType6Types As System.Windows.Forms.ComboBox
  Friend WithEvents Label21 As System.Windows.Forms.Label
  Friend WithEvents cbContinueCreation As System.Windows.Forms.CheckBox
  Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
  Friend WithEvents tbPhotoBar As System.Windows.Forms.ToolBar
  Friend WithEvents lstAttachedFiles As System.Windows.Forms.ListBox
  Friend WithEvents tbAddNewPhoto As System.Windows.Forms.ToolBarButton
  Friend WithEvents cbPredprosmotr As System.Windows.Forms.CheckBox
  Friend WithEvents txtSpisokFotografij As System.Windows.Forms.Label
  Friend WithEvents PhotoImageList As System.Windows.Forms.ImageList
  Friend WithEvents odOpenPhoto As System.Windows.Forms.OpenFileDialog
  Friend WithEvents tbDelPhoto As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbShow As System.Windows.Forms.ToolBarButton
  Friend WithEvents Label14 As System.Windows.Forms.Label
  Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
  Friend WithEvents txtComment As System.Windows.Forms.TextBox
  Friend WithEvents cmbAssestTag As System.Windows.Forms.ComboBox
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents pvGroup As OBVEVO.Common.PointValidate
  Friend WithEvents lstAccount As System.Windows.Forms.ListBox
  Friend WithEvents Label15 As System.Windows.Forms.Label
  Friend WithEvents lblKadastrNumber As System.Windows.Forms.Label
  Friend WithEvents txtKadastNumber As System.Windows.Forms.TextBox
  Friend WithEvents lblAppointmentObject As System.Windows.Forms.Label
  Friend WithEvents comboAppointmentObject As System.Windows.Forms.ComboBox
  Friend WithEvents lblAddressObject As System.Windows.Forms.Label
  Friend WithEvents lblVidRight As System.Windows.Forms.Label
  Friend WithEvents comboVidRight As System.Windows.Forms.ComboBox
  Friend WithEvents lblDateReg As System.Windows.Forms.Label
  Friend WithEvents mtbDateReg As System.Windows.Forms.MaskedTextBox
  Friend WithEvents lblNumberReg As System.Windows.Forms.Label
  Friend WithEvents txtNumberReg As System.Windows.Forms.TextBox
  Friend WithEvents lblFoundationReg As System.Windows.Forms.Label
  Friend WithEvents txtFoundationReg As System.Windows.Forms.TextBox
  Friend WithEvents lblDateRegTerminationRight As System.Windows.Forms.Label
  Friend WithEvents mtbDateRegTerminationRight As System.Windows.Forms.MaskedTextBox
  Friend WithEvents lblRestrictionRight As System.Windows.Forms.Label
  Friend WithEvents comboRestrictionRight As System.Windows.Forms.ComboBox
  Friend WithEvents txtAddressObject As System.Windows.Forms.TextBox
  Friend WithEvents panelRealEstate As System.Windows.Forms.Panel
  Friend WithEvents lblSquareObject As System.Windows.Forms.Label
  Friend WithEvents txtSquareObject As System.Windows.Forms.TextBox
  Friend WithEvents lblSquareObject2 As System.Windows.Forms.Label
  Friend WithEvents dtpDateReg As OBVEVO.Common.DatePicker
  Friend WithEvents dtpDateRegTerminationRight As OBVEVO.Common.DatePicker
  Friend WithEvents newPreview As System.Windows.Forms.PictureBox
  Friend WithEvents previewHandlerHost As OBVEVO.Common.CS.UI.DocumentPreview.PreviewHandlerHost
  Friend WithEvents tbOpenFileFolder As System.Windows.Forms.ToolBarButton
  Friend WithEvents TabPageForRealEstate As System.Windows.Forms.TabPage
  Friend WithEvents biddingPreparationPage As gartaro.datamart.UCExposure
  Friend WithEvents tblBiddingPreparation As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents lblRegion As System.Windows.Forms.Label
  Friend WithEvents cmbRegion As System.Windows.Forms.ComboBox
  Friend WithEvents pnlRegion As System.Windows.Forms.Panel
  Friend WithEvents lnkInstruction As System.Windows.Forms.LinkLabel
  Friend WithEvents pnlObject As System.Windows.Forms.Panel
  Friend WithEvents pnlIsWriteOff As System.Windows.Forms.Panel
  Friend WithEvents mtbWriteOffDate As System.Windows.Forms.MaskedTextBox
  Friend WithEvents Label22 As System.Windows.Forms.Label
  Friend WithEvents dtpWriteOffDate As OBVEVO.Common.DatePicker
  Friend WithEvents Label23 As System.Windows.Forms.Label
  Friend WithEvents txtWriteOffReason As System.Windows.Forms.TextBox
  Friend WithEvents pvClaims As OBVEVO.Common.PointValidate
  Friend WithEvents linkReasonForExclusion As System.Windows.Forms.LinkLabel
  Friend WithEvents linkExpensesProperty As System.Windows.Forms.LinkLabel
  Friend WithEvents cbOwnedByMortgagee As System.Windows.Forms.CheckBox
  Friend WithEvents cbAtBalance As System.Windows.Forms.CheckBox
  Friend WithEvents cbIsAvailable As System.Windows.Forms.CheckBox
  Friend WithEvents cbIsWriteOff As System.Windows.Forms.CheckBox
  Friend WithEvents cmbClaim As System.Windows.Forms.ComboBox
  Friend WithEvents lblItemDeptosit As System.Windows.Forms.Label
  Friend WithEvents cbItemDeposit As System.Windows.Forms.CheckBox
  Friend WithEvents cbExclude As System.Windows.Forms.CheckBox
  Friend WithEvents cbQuantityUnit As System.Windows.Forms.ComboBox
  Friend WithEvents Label11 As System.Windows.Forms.Label
  Friend WithEvents txtPriceEstimation As System.Windows.Forms.TextBox
  Friend WithEvents Label12 As System.Windows.Forms.Label
  Friend WithEvents Label9 As System.Windows.Forms.Label
  Friend WithEvents txtPricePermanent As System.Windows.Forms.TextBox
  Friend WithEvents Label10 As System.Windows.Forms.Label
  Friend WithEvents Label8 As System.Windows.Forms.Label
  Friend WithEvents txtPriceBalance As System.Windows.Forms.TextBox
  Friend WithEvents Label7 As System.Windows.Forms.Label
  Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents txtMadeYear As System.Windows.Forms.TextBox
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents txtInventoryNumber As System.Windows.Forms.TextBox
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents ItemSold1 As SoldItemPanel
  Friend WithEvents ItemOwnedbyMortgagee As ItemOwnedByMortgageeEditor
  Friend WithEvents tbAccountSearch As System.Windows.Forms.TextBox
  Friend WithEvents pnlInstruction As System.Windows.Forms.Panel

  Protected CollateralId As System.Guid = System.Guid.Empty
  Protected GroupId As System.Guid = System.Guid.Empty
  Protected EstateId As System.Guid = System.Guid.Empty
  Protected DeptorId As System.Guid = System.Guid.Empty
  Protected _groupType As Integer
  Protected IsNewItem As Boolean
  Protected IsCloneMode As Boolean
  Private _editedItemRow As OBVEVO.Data.ItemListDS.ItemListRow
  Protected ItemListData As OBVEVO.Data.ItemListDS
  Protected DeptorAccountData As OBVEVO.Data.DeptorAccountDS
  Private _accountItems As List(Of ClaimRecord)
  Private _claimInfos As List(Of GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models.ClaimInfoModel)
  Private _claimPaidInfo As New GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models.InfoForClaimPaidModel()
  Protected GroupIds As New List(Of System.Guid)
  Protected IsRetained As Boolean
  Protected IsLocked As Boolean
  Private _flag1 As Boolean
  Private _flag2 As Boolean = False
  Private _flag3 As Boolean = False
  Private _flag4 As Boolean = False
  Private _flag5 As Boolean = False
  Private _biddingDataPending As Boolean = False
  Private _flag7 As Boolean = False
  Private _lastGroupId As System.Nullable(Of System.Guid) = Nothing
  Private _flag8 As Boolean = False
  Private _biddingStatisticSent As Boolean = False
  Private _flag10 As Boolean = False
  Private _attachedFiles As GARTARO.Data.CS.AttachedFile.AttachedFile
  Public _realEstateInfo As OBVEVO.Domain.ItemInfo.RealEstateInfo
  Private _accountData As New OBVEVO.Data.AccountDS()
  Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
  Private _managerProcedureRecord As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
  Private _amaSection As OBVEVO.UI.AMASection
  Private _controller As OBVEVO.UIBase.IController
  Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ItemEditForm))
End Class
End Namespace
