' Declares the COM-visible dialog that edits one creditor claim. It holds the controls of its
' general and history tabs, its toolbar buttons, and the private state that describes the claim
' being edited. The constructor builds the controls and then attaches the command image list to
' both toolbars. Dispose releases the component container before handing off to the base form. The
' Guid, flag, amount and data-set fields keep the claim's identity, its load and change status and
' working copies of registry data for the rest of the class.
Imports OBVEVO.CreditorRegistry.Models

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class CreditorClaimForm2
    Inherits System.Windows.Forms.Form
    Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor

#Region "Приватные переменные"

    ''' <summary>
    ''' Holds the non-visual components owned by the form; Dispose releases it only on an explicit
    ''' dispose, and only when it is not Nothing.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so that handler methods can bind to these controls through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tbpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tbpHistory As System.Windows.Forms.TabPage
    Friend WithEvents panTop As System.Windows.Forms.Panel
    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblDateIn As System.Windows.Forms.Label
    Friend WithEvents lblClaimNo As System.Windows.Forms.Label
    Friend WithEvents txtClaim As System.Windows.Forms.TextBox
    Friend WithEvents lblBuildingSum As System.Windows.Forms.Label
    Friend WithEvents txtBuildingSum As OBVEVO.Common.CurrencyTextBox
    Friend WithEvents lblBuildingSumUnits As System.Windows.Forms.Label
    Friend WithEvents lblBuildingRest As System.Windows.Forms.Label
    Friend WithEvents txtBuildingRest As OBVEVO.Common.CurrencyTextBox
    Friend WithEvents lblBuildingRestUnits As System.Windows.Forms.Label
    Friend WithEvents lblClaim As System.Windows.Forms.Label
    Friend WithEvents lblIncludeReason As System.Windows.Forms.Label
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents dtpDateIn As OBVEVO.Common.DatePicker
    Friend WithEvents ilsCommands As System.Windows.Forms.ImageList
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents mnuSortPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents ToolBarButton7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnAdd As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnChange As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDel As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSort As System.Windows.Forms.ToolBarButton

#End Region

#Region "Объявления"

    ''' <summary>
    ''' Guid.Empty means no claim is bound yet; with _isNewRecord starting as True, a freshly
    ''' constructed form describes a new, unsaved claim.
    ''' </summary>
    Private _claimId As Guid = Guid.Empty
    Private _creditorType As Byte = 0
    Private _excludeStatus As Byte = 1
    Private _managerProcedureId As Guid = Guid.Empty
    Private _buildingKeyId As Guid = Guid.Empty
    Private _isNewRecord As Boolean = True
    Private _isDirty As Boolean
    Private _isLoading As Boolean
    ''' <summary>
    ''' Starts at Date.MaxValue, so any real date compares earlier than this initial value.
    ''' </summary>
    Private _lastChangeDate As Date = Date.MaxValue
    Private _isValidated As Boolean = False
    Private _claimNoText2 As String = String.Empty
    Private _claimProcedureText As String = String.Empty
    ''' <summary>
    ''' Each data set is a separate instance created with the form, so edits to the working registry
    ''' data do not touch the original copy or the group data.
    ''' </summary>
    Private _registryData As OBVEVO.Data.CreditorRegistryDS = New OBVEVO.Data.CreditorRegistryDS
    Private _originalDataSet As OBVEVO.Data.CreditorRegistryDS = New OBVEVO.Data.CreditorRegistryDS
    Private _groupRegistryData As OBVEVO.Data.CreditorRegistryDS = New OBVEVO.Data.CreditorRegistryDS
    Private _coOwnerIds As List(Of Guid) = New List(Of Guid)
    Private _contactIds As List(Of Guid) = New List(Of Guid)
    Private _numberLineValue As Integer = 0
    Private _isCoOwnersChanged As Boolean = False
    Private _isBuildingChanged As Boolean
    Private _isReasonChanged As Boolean
    Private _isCommentChanged As Boolean
    Private _contactId As Guid = Guid.Empty
    Private _arbitrationCourtMatch As String = String.Empty
    Private _creditorAddressText As String = String.Empty
    Private _contactDetails As OBVEVO.Analytics.Serialization.ContactFull = Nothing
    Private _creditorModel As Кредитор = Nothing
    Private _buildingSumValue As Decimal
    Private _buildingRestValue As Decimal
    Private _includeSumValue As Decimal
    Private _excludeSumValue As Decimal
    Private _excludeReasonText2 As String = String.Empty
    Private _logDescription As String = String.Empty
    Private _dateInText2 As String = String.Empty
    Private _scaleFactor As Double = 1
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    Private _isReadOnly As Boolean = False

    ''' <summary>
    ''' One logger shared by every instance and named after this form type.
    ''' </summary>
    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(CreditorClaimForm2))

#End Region

    Public Sub New()
        InitializeComponent()
        ' Clearing the list first makes the next assignment a real change even if the same list is
        ' already attached, so the toolbar takes up ilsCommands afresh; the co-owners toolbar is
        ' handled the same way.
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = ilsCommands
        ctlCoOwnersToolbar.ImageList = Nothing
        ctlCoOwnersToolbar.ImageList = ilsCommands
    End Sub

    ''' <summary>
    ''' Managed components are released only when disposing is True, while the base form's Dispose
    ''' runs in every case.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
