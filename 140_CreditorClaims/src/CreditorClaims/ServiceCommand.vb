' Handles commands for the section's view. Both DoCommand overloads check EnabledCommand, show a
' wait cursor on the main form, report any exception in an error box and restore the default
' cursor in Finally. ServiceInstruction is the only command handled here: it opens the instruction
' URL in the default browser, and every other name goes to the base class. The class offers no
' popup actions. InvokeScriptInBackground starts a page script call on a thread-pool task without
' waiting for it.
Imports Interop.Instruction

Namespace CreditorClaims
Public Class ServiceCommand
    Inherits GridViewBase

    Private ReadOnly _asyncWebControl As New Object
    Private ReadOnly MaxTotalBytesSave As Integer = 200
    Protected ReadOnly _defaultDelayMs As Integer = 400

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' Every name goes through Case Else, so enablement is decided entirely by the base class.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal name As String) As Boolean

        Select Case name
            Case Else
                Return MyBase.EnabledCommand(name)
        End Select
    End Function

    Public Function GetInstructionUrlId() As InstructionUrlIds

    End Function

    ''' <summary>
    ''' A command that is not enabled does nothing, and the cursor is never changed.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal name As String)

        If EnabledCommand(name) Then
            OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try

                Select Case name
                    Case "ServiceInstruction"
                        Process.Start(InstructionUrlHelper.GetUrl(GetInstructionUrlId()))
                    Case Else
                        MyBase.DoCommand(name)
                End Select
            Catch ex As Exception
                OBVEVO.Common.Alert.ShowErrorBox(ex)
            Finally
                ' The cursor is reset in Finally, so it returns to default even after an error
                ' box.
                OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Overrides Sub DoCommand(name As String, params As Object)

        If EnabledCommand(name) Then
            OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try

                Select Case name
                    Case Else
                        MyBase.DoCommand(name, params)
                End Select
            Catch ex As Exception
                OBVEVO.Common.Alert.ShowErrorBox(ex)
            Finally
                OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If

    End Sub

#Region "PopupItems"
    ''' <summary>
    ''' A new empty array is returned on each read, so the view shows no popup actions.
    ''' </summary>
    Public Overrides ReadOnly Property PopupActions As OBVEVO.UIBase.Action()
        Get
            Dim action As OBVEVO.UIBase.Action() = {}
            Return action
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The script receives three arguments in this order: the default delay (400 ms), Nothing and
    ''' the payload. Task.Run returns at once, so the caller continues before the script has run.
    ''' </summary>
    Public Sub InvokeScriptInBackground(payload As String, scriptName As String, container As GARTARO.WebView2Adapter.UCWebView2Container)
        Dim backgroundAction As Action = Sub()
                                             Me.SaveAdapterFunction(container, scriptName, New Object() {Me._defaultDelayMs, Nothing, payload})
                                         End Sub
        Task.Run(backgroundAction)
    End Sub

    Private Async Sub SaveAdapterFunction(_webBrowserAdapter As GARTARO.WebView2Adapter.UCWebView2Container, scriptName As String, argv() As Object)
        Await _webBrowserAdapter.InvokeScript(scriptName, argv)
    End Sub

End Class
End Namespace
