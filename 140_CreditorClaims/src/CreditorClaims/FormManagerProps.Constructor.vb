' Sets up the manager properties form: the constructor builds its controls and then reports the
' form's title to analytics as a screen view, while Dispose releases the component container
' before base disposal.
Imports OBVEVO.Analytics

Namespace CreditorClaims
Partial Public Class FormManagerProps
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False, only the base class runs, so the component container is left
        ' alone.
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms

#Region " Windows Form Designer generated code "

    Public ManagerId As New Guid

    Sub New()
        MyBase.New()

        Me.InitializeComponent()

        ' Called after InitializeComponent, so the title sent is the one in place once the
        ' controls are built.
        Call GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

#End Region


    Protected DialogAccepted As Boolean = False
    Protected LogoPath As String = String.Empty

#Region "Private Fields"

    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(FormManagerProps))
    Private _currentSroName As String = String.Empty

    Private DeclensionPending As Boolean = True

#End Region

End Class
End Namespace
