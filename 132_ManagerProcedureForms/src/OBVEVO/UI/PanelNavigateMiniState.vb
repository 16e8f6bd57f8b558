' View-model classes for the compact navigation panel. AMASection holds a section's name, command,
' images and action lists. Its filter, current-section and existence flags are computed live from
' the main controller's WorkspaceState rather than stored. The subclasses differ only in the
' IsVisible rule they apply. Because those values have no setters, nothing tells the view when
' they change until Refresh is called. Refresh raises the change notifications and then refreshes
' each child action and filter.
Imports OBVEVO.UIBase
Imports ManagerProcedureForms

Namespace OBVEVO.UI
Public Class AMASection
    Inherits NotifyPropertyChanged

#Region "Fields"

    ''' <summary>
    ''' Plain field, not a property, and raises no change notification when set.
    ''' </summary>
    Public ImageBackground As String

    Private _name As String
    Private _command As String
    Private _images As SectionImages
    Private _actionSubdivision As ActionSubdivisionSimple()
    Private _actions As ActionSimple()
    Private _filters As FilterSimple()
    Private _secondfilters As FilterSimple()

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Public Property Command As String
        Get
            Return _command
        End Get
        Set(value As String)
            _command = value
        End Set
    End Property

    Public Property Images As SectionImages
        Get
            Return _images
        End Get
        Set(value As SectionImages)
            _images = value
        End Set
    End Property

    Public Property ActionSubdivision As ActionSubdivisionSimple()
        Get
            Return _actionSubdivision
        End Get
        Set(value As ActionSubdivisionSimple())
            _actionSubdivision = value
        End Set
    End Property

    Public Property Actions As ActionSimple()
        Get
            Return _actions
        End Get
        Set(value As ActionSimple())
            _actions = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the active content view each time and not from _filters. It yields an empty array
    ''' when any link in the chain is missing or the first filter is hidden, so callers never get
    ''' Nothing here.
    ''' </summary>
    Public ReadOnly Property Filters As FilterSimple()
        Get
            If AMAState Is Nothing OrElse AMAState.ContentView Is Nothing OrElse AMAState.ContentView.ContentViewState Is Nothing OrElse Not AMAState.ContentView.ContentViewState.IsFirstFilterVisible Then
                Return New FilterSimple() {}
            End If
            Return AMAState.ContentView.ContentViewState.Filters
        End Get
    End Property

    ''' <summary>
    ''' Falls back to a placeholder filter titled "–" when no filter is current, so bindings always
    ''' have an item to show.
    ''' </summary>
    Public ReadOnly Property CurrentFilter As UIActionBase
        Get
            Dim current As FilterSimple = Filters.FirstOrDefault(Function(f) f.IsCurrent)
            If current Is Nothing Then Return New FilterSimple("–")
            Return current
        End Get
    End Property

    ''' <summary>
    ''' Unlike Filters, this ignores IsFirstFilterVisible and needs only the content view state to
    ''' exist.
    ''' </summary>
    Public ReadOnly Property SecondFilters As FilterSimple()
        Get
            If AMAState Is Nothing OrElse AMAState.ContentView Is Nothing OrElse AMAState.ContentView.ContentViewState Is Nothing Then
                Return New FilterSimple() {}
            End If
            Return AMAState.ContentView.ContentViewState.SecondFilters
        End Get
    End Property

    Public ReadOnly Property CurrentSecondFilter As UIActionBase
        Get
            Dim current As FilterSimple = SecondFilters.FirstOrDefault(Function(f) f.IsCurrent)
            If current Is Nothing Then Return New FilterSimple("–")
            Return current
        End Get
    End Property

    ''' <summary>
    ''' True when any of actions, filters or subdivision actions would show anything.
    ''' </summary>
    Public ReadOnly Property ExistSubSection As Boolean
        Get
            Return ExistActions OrElse ExistFilters OrElse ExistSubdivision
        End Get
    End Property

    ''' <summary>
    ''' Also depends on the shared ActionSimple.Visibility switch, which turns the actions of every
    ''' section on or off at once.
    ''' </summary>
    Public ReadOnly Property ExistActions As Boolean
        Get
            Return Actions IsNot Nothing AndAlso Actions.Length > 0 AndAlso ActionSimple.Visibility
        End Get
    End Property

    Public ReadOnly Property ExistFilters As Boolean
        Get
            Return ExistFirstFilters OrElse ExistSecondFilters
        End Get
    End Property

    ''' <summary>
    ''' Unlike Filters, this reads AMAState.ContentView without first checking AMAState for Nothing.
    ''' </summary>
    Public ReadOnly Property ExistFirstFilters As Boolean
        Get
            Return Not IsNothing(AMAState.ContentView) AndAlso AMAState.ContentView.ContentViewState IsNot Nothing AndAlso AMAState.ContentView.ContentViewState.IsFirstFilterVisible AndAlso Filters IsNot Nothing AndAlso Filters.Length > 0
        End Get
    End Property

    Public ReadOnly Property ExistSubdivision As Boolean
        Get
            If IsNothing(ActionSubdivision) Then Return False
            Return ActionSubdivision.Length > 0
        End Get
    End Property

    Public ReadOnly Property ExistSecondFilters As Boolean
        Get
            Return SecondFilters IsNot Nothing AndAlso SecondFilters.Length > 0
        End Get
    End Property

    Public ReadOnly Property IsCurrent As Boolean
        Get
            ' Compares against the current section after it passes through SectionCatalog.GetSectionName.
            Return Command = CurrentSection
        End Get
    End Property

    ''' <summary>
    ''' Base sections are always visible; the subclasses below override this with a rule read from
    ''' workspace or licence state.
    ''' </summary>
    Public Overridable ReadOnly Property IsVisible As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' DirectCast throws if the controller instance is not a MainController, so every derived
    ''' property depends on that controller being in place.
    ''' </summary>
    Protected ReadOnly Property AMAState As CreditorClaims.WorkspaceState
        Get
            Return DirectCast(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Private ReadOnly Property CurrentSection As String
        Get
            Return SectionCatalog.GetSectionName(AMAState.CurrentSection)
        End Get
    End Property

#End Region

#Region "private implementation"

    ''' <summary>
    ''' Actions and filters start as empty arrays, so the loops in Refresh and ExistActions see an
    ''' empty list rather than Nothing until they are assigned.
    ''' </summary>
    Public Sub New(name As String, command As String, imageBackground As String)
        Me.Name = name
        Me.Command = command
        Me.ImageBackground = imageBackground
        _actions = {}
        _filters = {}
    End Sub


#End Region

#Region "public implementation"
    ''' <summary>
    ''' Must be called after the workspace state changes, since none of the listed properties raise
    ''' notifications on their own.
    ''' </summary>
    Public Sub Refresh()
        OnPropertyChanged("IsCurrent")
        OnPropertyChanged("IsVisible")
        OnPropertyChanged("ExistActions")
        OnPropertyChanged("ExistFilters")
        OnPropertyChanged("ExistSubSection")
        OnPropertyChanged("CurrentFilter")
        OnPropertyChanged("ExistFirstFilters")
        OnPropertyChanged("Filters")
        OnPropertyChanged("CurrentSecondFilter")
        OnPropertyChanged("SecondFilters")
        OnPropertyChanged("ExistSecondFilters")
        OnPropertyChanged("ExistSubdivision")
        OnPropertyChanged("ShowAction")
        ' Child items keep their own notification state, so each is refreshed individually after
        ' the section itself.
        If Actions IsNot Nothing Then
            For Each action In Actions
                action.Refresh()
            Next
        End If
        If ActionSubdivision IsNot Nothing Then
            For Each action In ActionSubdivision
                action.Refresh()
            Next
        End If
        If Filters IsNot Nothing Then
            For Each filter In Filters
                filter.Refresh()
            Next
        End If
        If SecondFilters IsNot Nothing Then
            For Each filter In SecondFilters
                filter.Refresh()
            Next
        End If
    End Sub

#End Region

End Class

''' <summary>
''' A section shown only while the workspace reports a builder debtor.
''' </summary>
Public Class AMASectionBuilder
    Inherits AMASection

#Region "ctor"

    Public Sub New(name As String, command As String, imageBackground As String)
        MyBase.New(name, command, imageBackground)
    End Sub

#End Region

#Region "property"

    Public Overrides ReadOnly Property IsVisible As Boolean
        Get
            Return AMAState.IsBuilderDeptor
        End Get
    End Property

#End Region
End Class

''' <summary>
''' A section hidden while the workspace reports a physical debtor.
''' </summary>
Public Class AMASectionNotPhysical
    Inherits AMASection

#Region "ctor"

    Public Sub New(name As String, command As String, imageBackground As String)
        MyBase.New(name, command, imageBackground)
    End Sub

#End Region

#Region "property"

    Public Overrides ReadOnly Property IsVisible As Boolean
        Get
            Return Not AMAState.IsPhysicalDeptor
        End Get
    End Property

#End Region
End Class

Public Class AMASectionNotMaxDeptor
    Inherits AMASection

#Region "ctor"

    Public Sub New(name As String, command As String, imageBackground As String)
        MyBase.New(name, command, imageBackground)
    End Sub

#End Region

#Region "property"

    ''' <summary>
    ''' Visible only while LicenseInfo2.fjr.frp equals 0.
    ''' </summary>
    Public Overrides ReadOnly Property IsVisible As Boolean
        Get
            Return LicenseInfo2.fjr.frp = 0
        End Get
    End Property

#End Region
End Class

''' <summary>
''' A single clickable action with a title and a command string run through the main controller.
''' </summary>
Public Class ActionSimple
    Inherits UIActionBase

#Region "ctor"

    Public Sub New(action As UIBase.Action)
        MyBase.New(action.Title, action.Command, False)
        _show = True
    End Sub

    Public Sub New(title As String, command As String)
        MyBase.New(title, command, False)
        _show = True
    End Sub

#End Region

#Region "property"

    Private _show As Boolean

    ''' <summary>
    ''' Shared across all instances; AMASection.ExistActions consults it for every section.
    ''' </summary>
    Public Shared Visibility As Boolean = True

    ''' <summary>
    ''' Only IsCurrent is re-notified, because it is the one value here that follows workspace
    ''' state.
    ''' </summary>
    Public Overrides Sub Refresh()
        OnPropertyChanged("IsCurrent")
    End Sub

    Public ReadOnly Property IsCurrent As Boolean
        Get
            ' Compares against the raw AMAState.CurrentSection. AMASection.IsCurrent compares
            ' against the value after SectionCatalog.GetSectionName.
            Return Command = AMAState.CurrentSection
        End Get
    End Property

    Protected ReadOnly Property AMAState As CreditorClaims.WorkspaceState
        Get
            Return DirectCast(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' The setter raises its own notification, unlike the derived properties above.
    ''' </summary>
    Public Property ShowAction As Boolean
        Get
            Return _show
        End Get
        Set(value As Boolean)
            _show = value
            OnPropertyChanged("ShowAction")
        End Set
    End Property

#End Region

End Class

Public Class ActionSubdivisionSimple
    Inherits ActionSimple

#Region "Ctor"

    Public Sub New(action As UIBase.Action)
        MyBase.New(action)
    End Sub

#End Region

End Class
End Namespace
