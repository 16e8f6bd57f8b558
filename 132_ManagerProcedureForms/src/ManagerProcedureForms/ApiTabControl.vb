' Hosts the API tab page in WebView2 with an ApiTabExternal as the script object. The control
' serves both as that object's view (owner window, script calls, UI-thread invoke) and as its
' bridge for postal tracking lookups.
Imports GARTARO.Data.CS.Mail
Imports GARTARO.WebView2Adapter
Imports OBVEVO.Domain.Mail.RPSS
Imports OBVEVO.UIBase
Imports valvinia.[mod].rpss.binded

Namespace ManagerProcedureForms
Public Class ApiTabControl
    Inherits UCWebView2Container
    Implements IApiTabView, IApiTabBridge

    Private indexPath As String
    Private tabExternal As ApiTabExternal

    Public Sub New()
        indexPath = IO.Path.Combine(OBVEVO.WebForms.Helpers.PathHelper.FormsPath, "apiTab.index.html")
        ' The same control is passed as both view and bridge.
        tabExternal = New ApiTabExternal(Me, Me, Nothing)
    End Sub

    Public ReadOnly Property TabData As ApiTabModel
        Get
            Return tabExternal.Model
        End Get
    End Property

    Public ReadOnly Property Owner As IWin32Window Implements IApiTabView.Owner
        Get
            Return MyBase.ParentForm
        End Get
    End Property

    Private Sub ApiTabControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Navigation waits for Load, after the script object is attached.
        MyBase.ObjectForScriptng = tabExternal
        MyBase.Navigate(indexPath)
    End Sub

    Private Async Sub RunViewScript(scriptName As String, ParamArray scriptArgs As Object()) Implements IApiTabView.InvokeScript
        Await Me.InvokeScript(scriptName, scriptArgs)
    End Sub

    Public Function GetTrackingInfo(barcode As String) As LetterTracking Implements IApiTabBridge.GetTrackingInfo
        ' A statistics entry is sent before each lookup, even when the lookup later fails.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.CheckStatusMailOutRPSS, Nothing)
        Dim tracking As LetterTracking
        ' A new module is created and disposed for each barcode check.
        Using rpss As New RPSSModule()
            tracking = rpss.CheckLetter(barcode)
        End Using
        Return tracking
    End Function

    Private Function InvokeOnView(method As [Delegate]) As Object Implements IApiTabView.Invoke
        Return MyBase.Invoke(method)
    End Function

End Class
End Namespace
