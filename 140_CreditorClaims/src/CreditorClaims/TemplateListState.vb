' Holds the template list's view state: document mode, active filter key, grouping key, search
' text and selected template row. The control and controller read and write these properties
' around each reload. Only setting Filter raises a state-changed notification,
' "CurrentItemChanged_ToolBar", with the control's toolbar as argument; the other setters just
' store the value.
Imports OBVEVO.UIBase
Imports OBVEVO.Data.DAL
Namespace CreditorClaims
Public Class TemplateListState
    Inherits BaseState

    Private _Mode As TemplateListControl.DocumentMode
    Private _SearchText As String
    Private _ToolBarFilterNodeKey As String
    Private _GroupBy As String
    Private _Template As OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow = Nothing

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Public ReadOnly Property ParentControl() As TemplateListControl
        Get
            Return CType(Me.View, TemplateListControl)
        End Get
    End Property

    Public Property SearchText() As String
        Get
            Return _SearchText
        End Get
        Set(ByVal Value As String)
            _SearchText = Value
        End Set
    End Property
    Public Property Filter() As String
        Get
            Return _ToolBarFilterNodeKey
        End Get
        Set(ByVal Value As String)
            _ToolBarFilterNodeKey = Value
            ' Needs ParentControl to be a TemplateListControl whose toolbar already exists, so
            ' Filter cannot be set before the control's InitializeComponent.
            Me.RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.TemplateListToolBar)
        End Set
    End Property
    Public Property GroupBy() As String
        Get
            Return _GroupBy
        End Get
        Set(ByVal Value As String)
            _GroupBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only by gridDocuments_RowSelected and only to a non-null row, so once assigned the
    ''' control never clears it back to Nothing.
    ''' </summary>
    Public Property Template() As OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow
        Get
            Return _Template
        End Get
        Set(ByVal Value As OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow)
            _Template = Value
        End Set
    End Property

    Public Property Mode() As TemplateListControl.DocumentMode
        Get
            Return _Mode
        End Get
        Set(ByVal Value As TemplateListControl.DocumentMode)
            _Mode = Value
        End Set
    End Property

End Class
End Namespace
