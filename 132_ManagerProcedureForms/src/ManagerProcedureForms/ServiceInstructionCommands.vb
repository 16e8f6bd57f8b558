' Handles commands for a grid-based view. Only "ServiceInstruction" is handled here: it opens the
' auction instruction URL through the shell. All other commands and availability checks go to the
' base class. Both DoCommand overloads show a wait cursor on the main form, show any exception in
' an error box, and restore the cursor in Finally. RunScriptAsync starts a named script in a web
' view from a thread-pool task without waiting for it.
Imports Interop.Instruction
Imports OBVEVO.Common

Namespace ManagerProcedureForms
    Public Class ServiceInstructionCommands
        Inherits GridViewBase

        Public Sub New(view As OBVEVO.UIBase.IView)
            MyBase.New(view)
        End Sub

#Region "Доступность"

        Private ReadOnly _maxDebtorTabIndex As Integer = 200
        Protected ReadOnly _longDelayMs As Integer = 400
        Private ReadOnly _lockAjax As New Object

        ''' Доступность текущей команды
        Public Overrides Function EnabledCommand(commandName As String) As Boolean
            Dim res As Boolean
            Select Case commandName

                Case Else
                    res = MyBase.EnabledCommand(commandName)
            End Select
            Return res
        End Function

#End Region

        Public Function GetInstructionUrlId() As InstructionUrlIds
            Return InstructionUrlIds.Auction
        End Function

        ''' Запуск комманды с параметром commandName
        Public Overrides Sub DoCommand(commandName As String)
            ' A disabled command is skipped without changing the cursor.
            If Not EnabledCommand(commandName) Then Return
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case commandName
                    Case "ServiceInstruction"
                        ' Process.Start on a URL opens it with the system's default handler.
                        Process.Start(InstructionUrlHelper.GetUrl(GetInstructionUrlId()))
                    Case Else
                        MyBase.DoCommand(commandName)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

        ''' Запуск комманды с параметром commandName и param
        Public Overrides Sub DoCommand(commandName As String, param As Object)
            If Not EnabledCommand(commandName) Then Return
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case commandName
                    Case Else
                        MyBase.DoCommand(commandName, param)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

        Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
            Get
                ' An empty array, so the view offers no popup actions.
                Return New OBVEVO.UIBase.Action() {}
            End Get
        End Property

        Public Sub RunScriptAsync(argument As String, scriptName As String, webView As GARTARO.WebView2Adapter.UCWebView2Container)
            ' The script receives the 400 ms delay, Nothing and the argument, in that order. The
            ' caller returns at once, and failures are not reported back.
            Task.Run(Sub()
                         DoRunScriptIfExists(webView, scriptName, New Object() {_longDelayMs, Nothing, argument})
                     End Sub)
        End Sub

        Private Async Sub DoRunScriptIfExists(wv2 As GARTARO.WebView2Adapter.UCWebView2Container, name As String, params() As Object)
            Dim task = wv2.InvokeScript(name, params)
            Await task
        End Sub

    End Class
End Namespace
