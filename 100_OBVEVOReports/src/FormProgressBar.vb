' Shows a progress bar whose maximum the caller sets, moves it one unit per MakeStep call, and on
' load places itself relative to the window rectangle stored in Settings.Instance.
Imports OBVEVO.Common

Public Class FormProgressBar
    Inherits System.Windows.Forms.Form

    Sub New()
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        Me.InitializeComponent()

    End Sub
    Sub New(ByVal maxValue As Integer)
        Me.New()
        ProgressBar.Maximum = maxValue
        ' Step matters only to PerformStep; a maximum of 50 gives 2.5, which CInt rounds to even,
        ' 2.
        ProgressBar.Step = CInt(maxValue / 20)
    End Sub
    Public Sub MakeStep()
        If (ProgressBar.Value < ProgressBar.Maximum) Then
            ProgressBar.Value += 1
        End If
    End Sub
    Private Sub FormProgressBar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Left = Settings.Instance.AWindowLeft
        ' A stored width of 800 shifts Left by 225; narrower windows get a fixed 50.
        If (Settings.Instance.AWindowWidth / 2 > 175) Then
            Left += CInt(Settings.Instance.AWindowWidth / 2 - 175)
        Else
            Left += 50
        End If
        Top = Settings.Instance.AWindowTop
        If (Settings.Instance.AWindowHeight / 2 > 25) Then
            Top += CInt(Settings.Instance.AWindowHeight / 2 - 25)
        Else
            Top += 50
        End If
    End Sub
End Class
