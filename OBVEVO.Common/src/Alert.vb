Imports log4net

''' <summary>
''' The program's message boxes: each shows its text over the given owner (or unowned when the
''' owner is Nothing) under the product's caption and returns the user's answer.
''' </summary>
Public NotInheritable Class Alert

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(Alert))

    Private Sub New()
    End Sub

    Private Shared ReadOnly Property Caption As String
        Get
            Return Application.ProductName
        End Get
    End Property

    Private Shared Function Show(owner As IWin32Window, message As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
        If String.IsNullOrEmpty(caption) Then caption = Alert.Caption
        Return MessageBox.Show(owner, message, caption, buttons, icon)
    End Function

    Public Shared Sub Warning(Optional owner As IWin32Window = Nothing, Optional message As String = Nothing)
        Show(owner, message, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Public Shared Sub Warning(owner As IWin32Window, message As String, caption As String)
        Show(owner, message, caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Public Shared Sub Info(owner As IWin32Window, message As String)
        Show(owner, message, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Function YesNo(Optional owner As IWin32Window = Nothing, Optional message As String = Nothing) As Boolean
        Return Show(owner, message, Nothing, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function

    ''' <summary>An empty caption shows the product's caption.</summary>
    Public Shared Function YesNo(owner As IWin32Window, message As String, caption As String) As Boolean
        Return Show(owner, message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function

    Public Shared Function YesNoWarning(owner As IWin32Window, message As String) As Boolean
        Return Show(owner, message, Nothing, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes
    End Function

    Public Shared Function OkCancel(owner As IWin32Window, message As String) As Boolean
        Return Show(owner, message, Nothing, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK
    End Function

    Public Shared Function OkCancelInfo(owner As IWin32Window, message As String) As Boolean
        Return Show(owner, message, Nothing, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK
    End Function

    Public Shared Sub [Error](owner As IWin32Window, message As String)
        Show(owner, message, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>Logs the error, then shows the message with the error's own text below it.</summary>
    Public Shared Sub [Error](owner As IWin32Window, message As String, ex As Exception)
        [Error](message, ex, owner)
    End Sub

    Public Shared Sub [Error](message As String, ex As Exception, Optional owner As IWin32Window = Nothing)
        Log.Error(message, ex)
        Dim text As String = message
        If ex IsNot Nothing Then
            Dim details As String = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)
            If Not String.IsNullOrEmpty(details) AndAlso details <> message Then text &= vbCrLf & vbCrLf & details
        End If
        Show(owner, text, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>Logs the error and shows its message.</summary>
    Public Shared Sub ErrorMessage(owner As IWin32Window, ex As Exception)
        Log.Error(ex)
        Show(owner, ex.Message, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Shared Sub ShowErrorBox(ex As Exception, Optional owner As IWin32Window = Nothing)
        [Error](ex.Message, ex, owner)
    End Sub

    Public Shared Sub NotImplemented()
        Info(Nothing, "Эта функция пока не реализована.")
    End Sub

    Public Shared Sub ShowAccessDenyMessage()
        Warning(Nothing, "Недостаточно прав для выполнения этой операции.")
    End Sub
End Class
