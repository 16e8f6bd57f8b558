Imports System.Windows.Forms

Namespace ManagerProcedureForms
''' <summary>
''' Класс формы для вывода сообщений.
''' </summary>
''' <remarks></remarks>
Public Class OfflineSyncConfirmDialog

#Region " Constructors "

    Public Sub New(ByVal ownerForm As Form)
        MyBase.New()

        Me.Owner = ownerForm

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Label1.Font = System.Drawing.SystemFonts.MenuFont
        Me.CheckBox1.Font = System.Drawing.SystemFonts.MenuFont
        Me.btnAccept.Font = System.Drawing.SystemFonts.MenuFont
        Me.btnCancel.Font = System.Drawing.SystemFonts.MenuFont

        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Процедура установки значка вопроса на форме.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowQuestionIcon()
        Me.ctlImage.Image = System.Drawing.SystemIcons.Question.ToBitmap
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' The accept button starts disabled in the designer and is enabled only while this box is
    ''' ticked. Deleting the offline changes therefore needs an explicit tick first.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Me.btnAccept.Enabled = Me.CheckBox1.Checked
    End Sub

    Private Sub btnAccept_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAccept.Click
        ' The accept button has no DialogResult of its own in the designer, so OK is set here.
        ' This click is the only path that returns OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

#End Region

#Region " Event Handlers "

    Private Sub FormMessage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ShowQuestionIcon()
    End Sub

#End Region

End Class
End Namespace
