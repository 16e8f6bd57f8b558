' Shows a warning for one of two report kinds, Transfer or Saldo, chosen by the constructor. On
' load it reads Settings.Instance to pre-check the "do not show again" box and to build the
' message text. The settings link opens FormProperties and rebuilds the message if that dialog
' returns OK. Clicking OK writes the inverted checkbox back into the matching Settings flag, so a
' checked box turns that warning off.
Option Strict On 
Option Explicit On 
Imports OBVEVO.Common
Namespace CreditorClaims
Public Class TransferWarningForm

    Private _Type As ReportWarningDialogs.WarningKind
    Private _showSettingsLink As Boolean

    ''' <summary>
    ''' With this constructor _showSettingsLink stays False, so the settings link is hidden.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Both fields are set before InitializeComponent and are only read later, in the Load handler.
    ''' </summary>
    Public Sub New(ByVal Type As ReportWarningDialogs.WarningKind, Optional ByVal showSettingsLink As Boolean = True)
        Me._Type = Type
        Me._showSettingsLink = showSettingsLink
        InitializeComponent()
    End Sub
    Private Sub ShowMessage()
        Select Case Me._Type
            ''Отчет о движении денежных средств
            Case ReportWarningDialogs.WarningKind.Transfer
                ' The setting is read on every call, so after the properties dialog changes it the
                ' rebuilt message reflects the new value.
                Dim showTransfer = Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum
                Me.lblMessage.Text = GetMessageTransfer(showTransfer)
            Case ReportWarningDialogs.WarningKind.Saldo
                Me.lblMessage.Text = GetMessageSaldo()
        End Select
    End Sub

    ''' <summary>
    ''' For any kind other than Transfer or Saldo the box starts unchecked.
    ''' </summary>
    Private Function DoNotShowAgain() As Boolean
        '' Return True не отображать снова
        Select Case Me._Type
            ''Отчет о движении денежных средств
            Case ReportWarningDialogs.WarningKind.Transfer
                Return Not Settings.Instance.ShowWarningAboutTransferSumsInManagerFinReport
            Case ReportWarningDialogs.WarningKind.Saldo
                Return (Not Settings.Instance.ShowWarningAboutInitialSaldo)
            Case Else
                Return False
        End Select
    End Function

    Private Sub FormManagerFinReportTransferWarning_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.pbIcon.Image = WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Warning).ToBitmap
        Me.cbDoNotShowAgain.Checked = DoNotShowAgain()
        Me.linkFormProperties.Visible = _showSettingsLink
        Me.Text = Application.ProductName

        ShowMessage()
    End Sub

    Private Sub FormManagerFinReportTransferWarning_linkClick(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkFormProperties.LinkClicked
        Dim frm As New FormProperties()
        ' The tab is selected before the dialog is shown, so it opens on TabAccountsUsing.
        frm.tabProperties.SelectedTab = frm.TabAccountsUsing
        Using frm
            Dim result = frm.ShowDialog(Me)
            ' Any other result leaves the current message unchanged.
            If result = Windows.Forms.DialogResult.OK Then
                ShowMessage()
            End If
        End Using
    End Sub
    Private Function GetMessageTransfer(ByVal Consider As Boolean) As String
        Dim result As New Text.StringBuilder
        result.Append("В итоговых суммах")
        ' Consider = False inserts the negation, turning "transfers are taken into account" into
        ' "transfers are not taken into account".
        If Consider = False Then result.Append(" не")
        result.Append(" учитываются переносы денежных средств между счетами должника. ")
        result.Append("Чтобы это изменить укажите соответствующую настройку в Параметрах генерации отчетов")
        Return result.ToString
    End Function

    Private Function GetMessageSaldo() As String
        Dim result As New Text.StringBuilder
        result.Append("В отчете не указана общая сумма денежных средств должника на начало процедуры. ")
        result.Append("Чтобы это изменить, укажите соответствующую настройку в Параметрах генерации отчетов.")
        Return result.ToString
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        SaveDontShowAgain()
    End Sub
    ''' <summary>
    ''' Only the OK button calls this, so closing the form any other way leaves the stored flag
    ''' unchanged.
    ''' </summary>
    Private Sub SaveDontShowAgain()
        '' Настройка о генерации На данные параметры отчет может быть составлен некорректно, оcновано на том,
        '' будем ли мы показывать Warning или не показывать
        Select Case Me._Type
            ''Отчет о движении денежных средств
            Case ReportWarningDialogs.WarningKind.Transfer
                ' A checked box stores False and an unchecked box stores True; other kinds save
                ' nothing.
                Settings.Instance.ShowWarningAboutTransferSumsInManagerFinReport = Not Me.cbDoNotShowAgain.Checked
            Case ReportWarningDialogs.WarningKind.Saldo
                Settings.Instance.ShowWarningAboutInitialSaldo = Not Me.cbDoNotShowAgain.Checked
        End Select
    End Sub
End Class
End Namespace
