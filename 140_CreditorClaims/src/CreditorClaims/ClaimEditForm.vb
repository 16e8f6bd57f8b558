' Declares one part of a Windows Forms dialog that edits a creditor claim. It holds the form's
' constants, per-instance state, the dataset objects it works with, and its designer-created
' controls. The constructor builds the controls and then attaches the command image list to the
' toolbar. Dispose releases the designer component container before the base form cleans up.
Namespace CreditorClaims
<Global.System.Runtime.InteropServices.ComVisible(True)> _
Partial Public Class ClaimEditForm
    Inherits System.Windows.Forms.Form

#Region " Const "

    Private Const NoneValue As Byte = 0
    Private Const DefaultHeight As Integer = 180

#End Region

#Region " declare "

    ''' <summary>
    ''' Shared, so every instance of the form writes through this single logger, which is keyed to
    ''' the form's type.
    ''' </summary>
    Private Shared ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ClaimEditForm))

    ''' <summary>
    ''' ReadOnly fields such as this one can be assigned only in their declaration or in a
    ''' constructor of this class. After construction they keep that value for the life of the form.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    Private ReadOnly _claimId As Guid = Guid.Empty

    Private _queue As Byte = 0
    Private _creditorId As Guid = Guid.Empty
    Private _accountId As Guid = Guid.Empty
    Private _commitment As String = String.Empty

    ''' <summary>
    ''' A public field rather than a property, so callers can reach or replace the holder directly.
    ''' It is created when the form is constructed, so it is not Nothing unless someone reassigns
    ''' it.
    ''' </summary>
    Public FormSettings As New FormSettingsHolder
    ''' <summary>
    ''' Because this field is ReadOnly, the dataset instance itself can never be swapped, although
    ''' its rows can change. The fields below it are not ReadOnly and can be replaced with new
    ''' instances.
    ''' </summary>
    Private ReadOnly _creditorRegistry As New OBVEVO.Data.CreditorRegistryDS
    Private _creditorRegistry2 As New OBVEVO.Data.CreditorRegistryDS
    Private _accountData As New OBVEVO.Data.AccountDS
    Private _accountDataCopy As New OBVEVO.Data.AccountDS

    Private _selectionList As List(Of GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty.SelectionInfo)
    Private _initialSelection As List(Of GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty.SelectionInfo)
    Private ReadOnly _isCopyMode As Boolean = False
    Private ReadOnly _numberLine As String = String.Empty
    Private ReadOnly _isNew As Boolean
    Private _claimSum As Decimal = 0
    Private _hasChanges As Boolean = False
    Private _linkedTransactionId As Guid = Guid.Empty
    Private _logPrefix As String = String.Empty
    Private _claimDate As String = String.Empty
    'Карточка мер по взысканию по текущему кредитору 
    Private _manProcRowCache As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow

#End Region

    ''' <summary>
    ''' InitializeComponent must run first because it creates ctlToolBar and ilsCommands. The
    ''' toolbar's ImageList is cleared before the list is assigned, so the assignment is a real
    ''' change of value rather than setting the same reference again.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = ilsCommands
    End Sub

    ''' <summary>
    ''' The component container is disposed only when disposing is True, meaning Dispose was called
    ''' explicitly rather than from finalization. It is checked for Nothing because the designer may
    ''' not have created it. The base call always runs so that the form's own resources are
    ''' released.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets the Handles clauses on methods of this class subscribe to these controls'
    ''' events. Friend makes the controls reachable from anywhere in the assembly.
    ''' </summary>
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tbpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents panTop As System.Windows.Forms.Panel
    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblClaimDate As System.Windows.Forms.Label
    Friend WithEvents txtClaim As System.Windows.Forms.TextBox
    Friend WithEvents lblClaim As System.Windows.Forms.Label
    Friend WithEvents lblClaimSumTitle As System.Windows.Forms.Label
    Friend WithEvents DatePicker2 As OBVEVO.Common.DatePicker
    Friend WithEvents ilsCommands As System.Windows.Forms.ImageList
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents mnuSortPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents ToolBarButton7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnAdd As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnChange As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDel As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSort As System.Windows.Forms.ToolBarButton
    Friend WithEvents txtClaimSum As OBVEVO.Common.CurrencyTextBox
    Friend WithEvents mtbClaimDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblClaimSum As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblPaidSum As System.Windows.Forms.Label
    Friend WithEvents lblRestSum As System.Windows.Forms.Label
    Friend WithEvents linkCreditor As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents lblCommitment As System.Windows.Forms.Label
    Friend WithEvents lblCreditor As System.Windows.Forms.Label
    Friend WithEvents lblClaimSumUnits As System.Windows.Forms.Label
    Friend WithEvents pvCreditor As OBVEVO.Common.PointValidate
    Friend WithEvents txtNumberLine As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label

End Class
End Namespace
