' Bindable state for the toolbar: it exposes whether a procedure is selected, based on the shared
' workspace state, and the manager's photo decoded from bytes.
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace OBVEVO.UI

Public Class MainToolbarState
    Inherits NotifyPropertyChanged

    Private _amaState As CreditorClaims.WorkspaceState
    Private _managerPhoto As ImageSource

    Public ReadOnly Property IsProcedureSelected As Boolean
        Get
            ' Computed on each read, so bindings update only when Refresh raises the change
            ' notification.
            Return _amaState.ManProcId <> Guid.Empty
        End Get
    End Property

    Public Property ManagerPhoto As ImageSource
        Get
            Return _managerPhoto
        End Get
        Set(value As ImageSource)
            _managerPhoto = value
            OnPropertyChanged("ManagerPhoto")
        End Set
    End Property

    Public Sub New(ByVal amaState As CreditorClaims.WorkspaceState)
        _amaState = amaState
    End Sub

    ''' <summary>
    ''' Decodes the byte array through a MemoryStream into a BitmapImage, then raises ManagerPhoto.
    ''' </summary>
    Public Sub SetPhoto(ByVal photo As Byte())
        Dim stream As New IO.MemoryStream(photo)
        Dim image As New BitmapImage()
        image.BeginInit()
        stream.Seek(0, IO.SeekOrigin.Begin)
        image.StreamSource = stream
        image.EndInit()
        ManagerPhoto = image
    End Sub

    Public Sub Refresh()
        OnPropertyChanged("IsProcedureSelected")
    End Sub

End Class

End Namespace
