' Holds the template list's selected row, active filter id and show-excluded flag for
' TemplateController and the form. Each setter stores the value, then raises
' "CurrentItemChanged_ToolBar" with the form's toolbar, so every change of selection, filter or
' visibility is reported to the toolbar.
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class TemplateState
    Inherits BaseState

#Region " Fields"

    Private _currentTemplate As DocumentGroupValuesDS.DocumentGroupValuesRow = Nothing
    ''' <summary>
    ''' Empty until a filter command sets it; the controller checks filter items against this value.
    ''' </summary>
    Private _currentFilter As String = String.Empty
    Private _showExcluded As Boolean = False
#End Region

#Region " Constructors"

    Public Sub New(ByVal parentView As IView)
        MyBase.New(parentView)
    End Sub

#End Region

#Region " Properties"

    Public ReadOnly Property ParentControl() As TemplateListForm
        Get
            Return CType(View, TemplateListForm)
        End Get
    End Property

    Public Property CurrentTemplate() As DocumentGroupValuesDS.DocumentGroupValuesRow
        Get
            Return _currentTemplate
        End Get
        Set(ByVal value As DocumentGroupValuesDS.DocumentGroupValuesRow)
            ' Nothing is a valid value here; the controller's command checks handle a missing
            ' selection.
            _currentTemplate = value
            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.SmartToolBar1)
        End Set
    End Property

    Public Property CurrentFilter() As String
        Get
            Return _currentFilter
        End Get
        Set(ByVal value As String)
            _currentFilter = value
            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.SmartToolBar1)
        End Set
    End Property

    Public Property ShowExcluded() As Boolean
        Get
            Return _showExcluded
        End Get
        Set(value As Boolean)
            _showExcluded = value
            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.SmartToolBar1)
        End Set
    End Property
#End Region

End Class
End Namespace
