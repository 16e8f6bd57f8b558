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

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements IManagerProcedurePropsExternal, IManagerProcedureForm

#Region "Fields"
    ''' <summary>
    ''' This is the container whose components are disposed together with the form. Dispose checks
    ''' it for Nothing before using it.
    ''' </summary>

    ''' <summary>
    ''' Controls are declared WithEvents so that Handles clauses can attach to them. Assigning a new
    ''' instance to one of these fields moves its Handles-bound handlers to the new object and
    ''' detaches them from the old one.
    ''' </summary>
    ''' <summary>
    ''' This field and SubsidiaryTabPage are not WithEvents, so no Handles clause can bind to their
    ''' events. Any handler for them has to be attached with AddHandler.
    ''' </summary>
    Friend SubsidiaryTabPage As GARTARO.Subsidiary.UCSubsidiaryTabPage
    Friend WithEvents lblAdvert1 As System.Windows.Forms.Label
    Friend WithEvents lnkSendEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents lblAdvert3 As System.Windows.Forms.Label
    Friend WithEvents lnkAboutEnterprise As System.Windows.Forms.LinkLabel
    Friend WithEvents lblAdvert2 As System.Windows.Forms.Label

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
    Private _procedureState As Integer
    Private _managerProcedureData As OBVEVO.Data.ManagerProcedureDS
    Private _managerProcedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
    Private ContinueDate As System.DateTime
    ''' <summary>
    ''' Being ReadOnly, this can only be assigned in its declaration or in a constructor of this
    ''' class.
    ''' </summary>
    ''' <summary>
    ''' These are comma-separated command keys. Splitting on "," gives "ViewRefresh" and "ViewSort".
    ''' A space after a comma would become part of the next key, so new keys go in without spaces.
    ''' </summary>
    Private Const ViewCommandKeys As String = "ViewRefresh,ViewSort"

    ''' <summary>
    ''' The logger is Shared, so all instances of the form write through one logger named after this
    ''' type.
    ''' </summary>
#End Region

    'Форма переопределяет dispose для очистки списка компонентов.
End Class
End Namespace
