' Holds the fields and dispose logic of a Windows Forms dialog that implements two interfaces from
' OBVEVO.WebForms.Interfaces and is exposed to COM through ComVisible(True). Its controls include
' tab pages, embedded WebBrowser panes, toolbars, an editable grid, a picture box, a document
' preview host and two ElementHost containers that embed WPF content in the WinForms layout.
' Alongside the controls it keeps per-instance procedure state: the procedure dataset and current
' row, a debtor row, a form mode, several Guid identifiers, a continuation date and a read-only
' project group. Disposal first releases the component container and then always hands off to the
' base Form.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Namespace ManagerProcedureForms
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), ComVisible(True)> _
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements OBVEVO.WebForms.Interfaces.IManagerProcedurePropsExternal
    Implements OBVEVO.WebForms.Interfaces.IManagerProcedureForm


#Region " Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure MyBase.Dispose still runs if disposing the component container
        ' throws, so the base form releases its own resources either way.
        Try
            ' Managed components are released only on an explicit Dispose call; when disposing is
            ' False they are left alone.
            If disposing Then
                ' The container can be Nothing when no designer component needed one, so the check
                ' keeps Dispose from raising a NullReferenceException.
                If Not (Me._components Is Nothing) Then
                    Me._components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents listRepr As RepresentativeListView2
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As StandardImageButton
    Friend WithEvents btnOk As StandardImageButton
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents mnuSortPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSortSubsidiaryPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents btnMove As StandardImageButton
    Friend WithEvents btnClose As StandardImageButton
    Friend WithEvents ilsCommands As System.Windows.Forms.ImageList
#End Region

    Friend WithEvents tabOther As System.Windows.Forms.TabPage
    Friend WithEvents tabPropsRep As System.Windows.Forms.TabPage
    Friend WithEvents tabMemo As System.Windows.Forms.TabPage
    Friend WithEvents tabTeam As System.Windows.Forms.TabPage
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents ctlTeamGrid As SingleClickEditGrid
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
    Friend WithEvents btnPackageRequests As RedImageButton
    Friend WithEvents tabMeasure As System.Windows.Forms.TabPage
    ''' <summary>
    ''' ElementHost is the WinForms control that hosts a WPF element, so the measure list user
    ''' control can sit inside this tab page.
    ''' </summary>
    Friend WithEvents ehMeasureList As System.Windows.Forms.Integration.ElementHost
    ''' <summary>
    ''' This field is not declared WithEvents, so Handles clauses cannot bind to its events; any
    ''' handlers must be attached with AddHandler.
    ''' </summary>
    Friend _measureList As OBVEVO.UIBase.UCMeasureList
    Friend WithEvents lblOtherInformation As System.Windows.Forms.Label
    Friend WithEvents lblNoteInformation As System.Windows.Forms.Label
    Friend WithEvents tabSubsidiary As System.Windows.Forms.TabPage
    Friend WithEvents ehSubsidiaryTabPage As System.Windows.Forms.Integration.ElementHost
    ''' <summary>
    ''' Like the measure list, this WPF tab content is embedded through its ElementHost and, lacking
    ''' WithEvents, needs AddHandler to receive events.
    ''' </summary>
    Friend _subsidiaryTab2 As GARTARO.Subsidiary.UCSubsidiaryTabPage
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
    Friend WithEvents tabNote As System.Windows.Forms.TabPage
    Friend WithEvents tabAttacedFiles As System.Windows.Forms.TabPage
    Friend WithEvents wbAttacedFiles As System.Windows.Forms.WebBrowser
    Friend WithEvents previewHandlerHost As OBVEVO.Common.CS.UI.DocumentPreview.PreviewHandlerHost
    Friend WithEvents photoPreview As System.Windows.Forms.PictureBox
    Friend WithEvents tlpTabMemo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpTabNote As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents oldPacketRequest As StandardImageButton
    Friend WithEvents ucTabWorkGroupAdvert As WorkGroupAdvertPanel

    ''' <summary>
    ''' The logger is Shared, so every instance of the form writes through one logger named after
    ''' the ManagerProcedureForm type.
    ''' </summary>
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerProcedureForm))

    Private _lookupFilter As OBVEVO.UIBase.Lookup.LookupFilter

    ''' <summary>
    ''' This is a composite format string with a single {0} placeholder, so String.Format must be
    ''' given at least one argument to fill it.
    ''' </summary>
    Private Const NewProcedureFormat As String = _
        "Новая процедура по {0}"

    Private _previousProcedureTypeId As System.Guid
    Private _closingProcedureId As System.Guid
    Private _linkedProcedureId As System.Guid
    ''' <summary>
    ''' An Integer field starts at 0 until something assigns it, so 0 is the mode a new instance
    ''' begins with.
    ''' </summary>
    Private _formMode As Integer
    Private _procedureDataSet As OBVEVO.Data.ManagerProcedureDS
    Private _procedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
    Private _deptorRow As OBVEVO.Data.DeptorDS.DeptorRow
    Private _continueDate As System.DateTime
    ''' <summary>
    ''' ReadOnly allows assignment only in the declaration or a constructor of this class, so the
    ''' reference stays fixed for the form's lifetime; the object it points to can still change.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    ''' <summary>
    ''' The value is comma separated, so splitting it on "," gives exactly two names, "ViewRefresh"
    ''' and "ViewSort".
    ''' </summary>
    Private Const ViewCommandNames As String = "ViewRefresh,ViewSort"
    ''' <summary>
    ''' Without WithEvents, the worker's DoWork, ProgressChanged and RunWorkerCompleted events must
    ''' be wired up with AddHandler.
    ''' </summary>
    Private _backgroundWorker As System.ComponentModel.BackgroundWorker
End Class
End Namespace
