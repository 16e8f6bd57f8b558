' Wraps one AMASection and reports whether it is the section the workspace currently shows. It
' does this by comparing the section's Command with the name SectionCatalog returns for the
' current section in the main controller's state.
Imports OBVEVO.UI
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class SectionModel

#Region " Declarations "

    Friend Section As AMASection

#End Region '  Declarations

#Region " Ctor "

    Public Sub New(ByVal amaSection As AMASection)

        Section = amaSection

    End Sub

#End Region ' Ctor

#Region " Properties "

    Public ReadOnly Property IsCurrent() As Boolean
        Get

            ' Plain string equality, so the two strings must match exactly, including case.
            Return (Section.Command = CurrentSection)

        End Get
    End Property

    Protected ReadOnly Property AMAState As WorkspaceState

        Get

            ' Throws InvalidCastException when the controller is not a MainController.
            Return CType(AMABaseController.Instance, MainController).AMAState

        End Get

    End Property

    Private ReadOnly Property CurrentSection() As String
        Get

            Return SectionCatalog.GetSectionName(AMAState.CurrentSection)

        End Get
    End Property

#End Region ' Properties

End Class
End Namespace
