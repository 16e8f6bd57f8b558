' Wraps a section so controls can ask whether it is the current one, and holds the shared colours
' used to draw section headers.
Imports System.Drawing.Drawing2D
Imports OBVEVO.Interop
Imports OBVEVO.UI
Imports OBVEVO.UIBase
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Data
Imports OBVEVO.Analytics.API
Imports OBVEVO.Common

Namespace ManagerProcedureForms
Public Class SectionItem
    Friend Section As AMASection

    Public ReadOnly Property IsCurrent() As Boolean
        Get
            ' Compares the section's command string with the workspace's CurrentSection.
            Return (Section.Command = CurrentSection)
        End Get
    End Property

    Protected ReadOnly Property AMAState() As WorkspaceState
        Get
            ' DirectCast raises InvalidCastException unless the running controller is a
            ' MainController.
            Return DirectCast(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Private ReadOnly Property CurrentSection() As String
        Get
            Return AMAState.CurrentSection
        End Get
    End Property

    Public Sub New(ByVal section As AMASection)
        Me.Section = section
    End Sub
End Class

Public Class ColorScheme
    Public BorderColor As Color = Color.FromArgb(211, 211, 211)
    Public BorderWidth As Integer = 1
    Public PanelColor As Color = Color.FromArgb(243, 242, 240)
    Public ActiveFill As Color = Color.White
    Public HighlightTextColor As Color = Color.Black
    Public DimTextColor As Color = Color.FromArgb(102, 102, 102)

    ''' <summary>
    ''' Created eagerly. Instance recreates it only if the field is cleared, and because its fields
    ''' are public, a change to this instance reaches every caller.
    ''' </summary>
    Private Shared _instance As New ColorScheme
    Public Shared ReadOnly Property Instance() As ColorScheme
        Get
            If _instance Is Nothing Then _instance = New ColorScheme
            Return _instance
        End Get
    End Property

    Public Sub New()

    End Sub
End Class
End Namespace
