Namespace CreditorClaims
Partial Class ItemEditForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents _groupsComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _arrowImages As System.Windows.Forms.ImageList
    Friend WithEvents _moneyPanel As System.Windows.Forms.Panel
    Friend WithEvents _sumBox As System.Windows.Forms.TextBox
    Friend WithEvents _currencyComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _type6ComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _continueCreationCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _photosTab As System.Windows.Forms.TabPage
    Friend WithEvents _photoToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents _attachedFilesListBox As System.Windows.Forms.ListBox
    Friend WithEvents _addPhotoButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _previewCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _photoListLabel As System.Windows.Forms.Label
    Friend WithEvents _openPhotoDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents _deletePhotoButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _showButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _commentTab As System.Windows.Forms.TabPage
    Friend WithEvents _commentBox As System.Windows.Forms.TextBox
    Friend WithEvents _assetTagComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _groupPointValidator As OBVEVO.Common.PointValidate
    Friend WithEvents _accountListBox As System.Windows.Forms.ListBox
    Friend WithEvents _cadastralNumberLabel As System.Windows.Forms.Label
    Friend WithEvents _cadastralNumberTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _appointmentObjectLabel As System.Windows.Forms.Label
    Friend WithEvents _appointmentObjectComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _addressObjectLabel As System.Windows.Forms.Label
    Friend WithEvents _rightTypeLabel As System.Windows.Forms.Label
    Friend WithEvents _rightTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _dateRegLabel As System.Windows.Forms.Label
    Friend WithEvents _dateRegMaskedBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents _numberRegLabel As System.Windows.Forms.Label
    Friend WithEvents _numberRegTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _foundationRegLabel As System.Windows.Forms.Label
    Friend WithEvents _foundationRegTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _regTerminationDateLabel As System.Windows.Forms.Label
    Friend WithEvents _regTerminationDateMaskedBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents _restrictionLabel As System.Windows.Forms.Label
    Friend WithEvents _restrictionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _addressObjectBox As System.Windows.Forms.TextBox
    Friend WithEvents _realEstatePanel As System.Windows.Forms.Panel
    Friend WithEvents _squareLabel As System.Windows.Forms.Label
    Friend WithEvents _squareBox As System.Windows.Forms.TextBox
    Friend WithEvents _squareLabel2 As System.Windows.Forms.Label
    Friend WithEvents _dateRegPicker As OBVEVO.Common.DatePicker
    Friend WithEvents _regTerminationDatePicker As OBVEVO.Common.DatePicker
    Friend WithEvents _newPreviewPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _documentPreviewHost As OBVEVO.Common.CS.UI.DocumentPreview.PreviewHandlerHost
    Friend WithEvents _openFolderButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _realEstateTab As System.Windows.Forms.TabPage
    Friend WithEvents _biddingPage As gartaro.datamart.UCExposure
    Friend WithEvents _biddingLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _regionLabel As System.Windows.Forms.Label
    Friend WithEvents _regionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _regionPanel As System.Windows.Forms.Panel
    Friend WithEvents _instructionLink As System.Windows.Forms.LinkLabel
    Friend WithEvents _objectPanel As System.Windows.Forms.Panel
End Class
End Namespace
