' Shows a local web page in an embedded browser, picked by start mode: program registration,
' adding a manager or moving a workplace. The constructor sets the title and a base size for the
' mode, scales the size for screen DPI, fixes the window as a centered dialog and gives the page a
' ManagerSearchBridge so page script can call back into the form. Navigation waits until Load.
' Pressing Alt+Ctrl+F2 inside the browser cancels and closes this form and opens RequestKeyWizard
' modally.
Imports OBVEVO.Analytics
Imports OBVEVO.Data
Imports OBVEVO.WebForms.Helpers

Namespace CreditorClaims
Public Class ManagerSearchForm2

    Public Enum StartMode
        Full = 0
        AdditionManager = 1
        BlockingWorkplace = 2
    End Enum

    Public Mode As StartMode
    ''' <summary>
    ''' Shared, so every construction overwrites it and all instances see the value from the last
    ''' one built.
    ''' </summary>
    Public Shared IsStandalone As Boolean

    Public Sub New(Optional ByVal initialMode As StartMode = StartMode.Full, Optional ByVal standalone As Boolean = False)

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()
        ' Base size for BlockingWorkplace and AdditionManager; only Full enlarges it.
        Dim formHeight As Integer = 450
        Dim formWidth As Integer = 460
        Select Case initialMode
            Case StartMode.Full
                Text = "Регистрация программы"
                formHeight = 640
                formWidth = 510
            Case StartMode.BlockingWorkplace
                Text = "Перенос рабочего места"
            Case Else
                Text = "Добавление управляющего"
        End Select
        Using g As System.Drawing.Graphics = Me.CreateGraphics()
            Dim dpi As Integer = g.DpiX
            Dim scaleFactor As Double = 1
            ' The factor only grows, so at 96 DPI or less sizes stay unscaled; at 144 DPI it is
            ' 1.5 and Full becomes 765 by 960.
            If dpi > 96 Then scaleFactor = dpi / 96.0
            formHeight = formHeight * scaleFactor
            formWidth = formWidth * scaleFactor
        End Using


        ClientSize = New System.Drawing.Size(formWidth, formHeight)

        'Добавил по блущению
        PictureBox1.Left = ClientSize.Width / 2 - PictureBox1.Width / 2
        PictureBox1.Top = ClientSize.Height / 2 - PictureBox1.Height / 2
        Mode = initialMode
        IsStandalone = standalone
        'Добавил по блущению
        MaximizeBox = False
        MinimizeBox = False
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = Windows.Forms.FormStartPosition.CenterScreen
        'Добавил по блущению
        WebBrowser1.ObjectForScripting = New ManagerSearchBridge(Me)
        WebBrowser1.ScriptErrorsSuppressed = True
        WebBrowser1.ScrollBarsEnabled = False
        WebBrowser1.IsWebBrowserContextMenuEnabled = False
        Me.ResumeLayout(False)
        ' The screen name sent is the mode-specific title set above.
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

#Region " Обработчики событий "

    Private Sub ManagerSearchForm2_Load(sender As Object, e As System.EventArgs) Handles Me.Load


        Dim indexPath As String = String.Empty
        Select Case Mode
            Case StartMode.Full
                indexPath = PathHelper.ManagerSearchIndexPath
            Case StartMode.AdditionManager
                indexPath = PathHelper.AdditionManagerIndexPath
            Case StartMode.BlockingWorkplace
                indexPath = PathHelper.BlockingWorkplaceIndexPath
            ' Catches integer values cast to StartMode that match no named member.
            Case Else
                indexPath = PathHelper.ManagerSearchIndexPath
        End Select
        WebBrowser1.Navigate(indexPath)


    End Sub

    ''' <summary>При нажатии Alt+Control+F2 открываем окно для ввода ключей</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WebBrowser1_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles WebBrowser1.PreviewKeyDown
        If e.Alt And e.Control And e.KeyCode = Keys.F2 Then
            OpenRequestKeyWizard()
        End If
    End Sub

    Private Sub OpenRequestKeyWizard()
        ' The form is hidden and closed and its result set to Cancel before the wizard runs. The
        ' wizard's ShowDialog blocks inside this key handler until the wizard closes.
        Me.Visible = False
        Me.Close()
        Me.DialogResult = DialogResult.Cancel
        ' Set before the wizard opens.
        LicenseManager2.IsUpdateRequired = True
        Dim keyWizard As New RequestKeyWizard
        keyWizard.ShowDialog()
    End Sub

#End Region

End Class
End Namespace
