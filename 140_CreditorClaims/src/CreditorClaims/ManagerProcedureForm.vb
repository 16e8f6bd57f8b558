Imports System.ComponentModel
Imports OBVEVO.Domain
Imports OBVEVO.BaseClasses
Imports OBVEVO.BaseClasses.Grid
Imports OBVEVO.Data.ManagerProcedureTeamDSTableAdapters
Imports OBVEVO.Domain.Documents
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.ManagerTashList
Imports OBVEVO.PacketRequest.Data.Interfaces
Imports OBVEVO.PacketRequest.Forms.Data.Interfaces
Imports OBVEVO.PacketRequest.Forms.Interfaces
Imports OBVEVO.Subsidiary
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces

Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements IManagerProcedurePropsExternal, IManagerProcedureForm

#Region "Fields"
    ''' <summary>
    ''' This is the container whose components are disposed together with the form. Dispose checks
    ''' it for Nothing before using it.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Controls are declared WithEvents so that Handles clauses can attach to them. Assigning a new
    ''' instance to one of these fields moves its Handles-bound handlers to the new object and
    ''' detaches them from the old one.
    ''' </summary>
    Friend WithEvents listRepr As RepresentativeListView2
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As ImageActionButton
    Friend WithEvents btnOk As ImageActionButton
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents mnuSortPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSortSubsidiaryPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents btnMove As ImageActionButton
    Friend WithEvents btnClose As ImageActionButton
    Friend WithEvents ilsCommands As System.Windows.Forms.ImageList
    Friend WithEvents tabOther As System.Windows.Forms.TabPage
    Friend WithEvents tabPropsRep As System.Windows.Forms.TabPage
    Friend WithEvents tabMemo As System.Windows.Forms.TabPage
    Friend WithEvents tabTeam As System.Windows.Forms.TabPage
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents ctlTeamGrid As SingleClickDataGrid
    Friend WithEvents ctlToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents btnAddSpecialist As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnEditSpecialist As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDeleteSpecialist As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton8 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSort As System.Windows.Forms.ToolBarButton
    Friend WithEvents tabProjectGroup As System.Windows.Forms.TabPage
    Friend WithEvents tabProps As System.Windows.Forms.TabControl
    Friend WithEvents tabAbuse As System.Windows.Forms.TabPage
    Friend WithEvents lstAppeals As System.Windows.Forms.ListBox
    Friend WithEvents tlbAppeals As System.Windows.Forms.ToolBar
    Friend WithEvents btnAddAppeal As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnEditAppeal As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDeleteAppeal As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnPackageRequests As RedImageActionButton
    Friend WithEvents tabMeasure As System.Windows.Forms.TabPage
    Friend WithEvents ehMeasureList As System.Windows.Forms.Integration.ElementHost
    ''' <summary>
    ''' This field and SubsidiaryTabPage are not WithEvents, so no Handles clause can bind to their
    ''' events. Any handler for them has to be attached with AddHandler.
    ''' </summary>
    Friend _measureList As OBVEVO.UIBase.UCMeasureList
    Friend WithEvents lblOtherInformation As System.Windows.Forms.Label
    Friend WithEvents lblNoteInformation As System.Windows.Forms.Label
    Friend WithEvents tabSubsidiary As System.Windows.Forms.TabPage
    Friend WithEvents ehSubsidiaryTabPage As System.Windows.Forms.Integration.ElementHost
    Friend SubsidiaryTabPage As GARTARO.Subsidiary.UCSubsidiaryTabPage
    Friend WithEvents pnlAppealsList As System.Windows.Forms.Panel
    Friend WithEvents pnlAppealsToolbar As System.Windows.Forms.Panel
    Friend WithEvents lblProjectGroupTitle As System.Windows.Forms.Label
    Friend WithEvents btnChangerProcedureProjectGroup As System.Windows.Forms.Button
    Friend WithEvents lblProjectGroupTitleLabel As System.Windows.Forms.Label
    Friend WithEvents tabPublishInfo As System.Windows.Forms.TabPage
    Friend WithEvents wbAdditionalInfo As System.Windows.Forms.WebBrowser
    Friend WithEvents tabPropsGeneral As System.Windows.Forms.TabPage
    Friend WithEvents wbPublishInfo As System.Windows.Forms.WebBrowser
    Friend WithEvents wbMainInfo As System.Windows.Forms.WebBrowser
    Friend WithEvents wbManProcTeam As System.Windows.Forms.WebBrowser
    Friend WithEvents lblAdvert1 As System.Windows.Forms.Label
    Friend WithEvents lnkSendEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents lblAdvert3 As System.Windows.Forms.Label
    Friend WithEvents lnkAboutEnterprise As System.Windows.Forms.LinkLabel
    Friend WithEvents lblAdvert2 As System.Windows.Forms.Label
    Friend WithEvents tabNote As System.Windows.Forms.TabPage
    Friend WithEvents tabAttacedFiles As System.Windows.Forms.TabPage
    Friend WithEvents wbAttacedFiles As System.Windows.Forms.WebBrowser
    Friend WithEvents previewHandlerHost As OBVEVO.Common.CS.UI.DocumentPreview.PreviewHandlerHost
    Friend WithEvents photoPreview As System.Windows.Forms.PictureBox
    Friend WithEvents tlpTabMemo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpTabNote As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents oldPacketRequest As ImageActionButton

    ''' <summary>
    ''' This is a String.Format pattern with one placeholder, {0}, so it takes exactly one argument.
    ''' The fixed Russian text reads "New procedure for".
    ''' </summary>
    Private Const NewProcedureTitleFormat As String = "Новая процедура по {0}"
    Private _filter As OBVEVO.UIBase.Lookup.LookupFilter
    ''' <summary>
    ''' Guid fields start as Guid.Empty until they are assigned.
    ''' </summary>
    Private OriginalDeptorId As System.Guid
    Private OriginalManagerId As System.Guid
    Private _newProcedureTypeId As System.Guid
    Private _procedureState As Integer
    Private _managerProcedureData As OBVEVO.Data.ManagerProcedureDS
    Private _managerProcedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
    Private _deptorRow As OBVEVO.Data.DeptorDS.DeptorRow
    Private ContinueDate As System.DateTime
    ''' <summary>
    ''' Being ReadOnly, this can only be assigned in its declaration or in a constructor of this
    ''' class.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    ''' <summary>
    ''' These are comma-separated command keys. Splitting on "," gives "ViewRefresh" and "ViewSort".
    ''' A space after a comma would become part of the next key, so new keys go in without spaces.
    ''' </summary>
    Private Const ViewCommandKeys As String = "ViewRefresh,ViewSort"
    Private _backgroundWorker As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' The logger is Shared, so all instances of the form write through one logger named after this
    ''' type.
    ''' </summary>
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerProcedureForm))
#End Region

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Form always releases its handle and child
        ' controls, even if disposing the components throws.
        Try
            ' When disposing is False the call comes from the finalizer, and other managed objects
            ' must not be touched. _components can also be Nothing when the designer created no
            ' components.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
