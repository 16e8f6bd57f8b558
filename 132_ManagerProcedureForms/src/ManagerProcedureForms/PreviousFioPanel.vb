' A panel of three text boxes holding a previous last, first and middle name, exposed as string
' properties that read and write the boxes directly. Clicks on its two links and edits to any box
' are passed on as events, so the hosting form decides what deleting, pasting and changing mean.
' ValidateFio checks the boxes against a ValidationContext and paints each box white or with the
' context's bad-value color. CardActions holds string keys naming card actions.
Imports OBVEVO.Common.Validation
Imports OBVEVO.Analytics

Namespace ManagerProcedureForms
''' <summary> Ïðåäûäóùåå ÔÈÎ </summary>
Public Class PreviousFioPanel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Me.Text is read after InitializeComponent, so the screen name sent is the one the
        ' designer set.
        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub


#Region "Ñâîéñòâà"

    ''' <summary>
    ''' There is no backing field, so setting this property changes the box text and can raise
    ''' FIOChanged through its TextChanged handler.
    ''' </summary>
    Public Property PName As String
        Get
            Return txtPName.Text
        End Get
        Set(s As String)
            txtPName.Text = s
        End Set
    End Property

    Public Property PLastName As String
        Get
            Return txtPLastName.Text
        End Get

        Set(s As String)
            txtPLastName.Text = s
        End Set
    End Property

    Public Property PMiddleName As String
        Get
            Return txtPMiddleName.Text
        End Get
        Set(s As String)
            txtPMiddleName.Text = s
        End Set
    End Property

#End Region

#Region "Ñîáûòèÿ"

    ''' <summary> Ñîáûòèå Íàæàòèå êíîïêè óäàëèòü</summary>
    Public Event DeleteButtonClicked As EventHandler

    ''' <summary> Ñîáûòèå Íàæàòèå êíîïêè âñòàâèòü èç ïðåäûäóùåãî </summary>
    Public Event PasteButtonClicked As EventHandler

    ''' <summary> Ôàìèëèÿ èìÿ îò÷åñòâî èçìåíåíû </summary>
    Public Event FIOChanged As EventHandler

#End Region


    '''<summary> Îáíóëÿåì âñå èíôîðìàöèþ â ïðåäûäóùåì ôèî </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDeleteFIO.Click
        ' Each box whose text actually changes raises FIOChanged, so listeners may see up to three
        ' change events before DeleteButtonClicked.
        Me.PLastName = String.Empty
        Me.PName = String.Empty
        Me.PMiddleName = String.Empty
        RaiseEvent DeleteButtonClicked(Me, EventArgs.Empty)
    End Sub

    Private Sub btnPastePrevPreviousFIO_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPastePreviousFIO.Click
        ' The panel fills nothing itself; a handler can copy values in through the three
        ' properties.
        RaiseEvent PasteButtonClicked(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' One handler serves all three boxes and passes on the box's own event args with the panel as
    ''' sender.
    ''' </summary>
    Private Sub PFIO_TextChanged(ByVal s As Object, ByVal e As EventArgs) Handles txtPMiddleName.TextChanged, txtPName.TextChanged, txtPLastName.TextChanged
        RaiseEvent FIOChanged(Me, e)

    End Sub

    ''' <summary>
    ''' Âàëèäàöèÿ îöåíêè ïðåäûäóùåãî ÔÈÎ
    ''' </summary>
    ''' <param name="iValidateContext">êîíòåêñò âàëèäàöèè</param>
    Public Sub ValidateFio(ByVal iValidateContext As ValidationContext)

        'åñëè âñå ÔÈÎ ïóñòûå - îáíóëÿåì ïîäñâåòêó âñåõ ïîëåé ïðåäûäóùåãî ÔÈÎ
        If String.IsNullOrEmpty(Me.PLastName) AndAlso String.IsNullOrEmpty(Me.PName) AndAlso
           String.IsNullOrEmpty(Me.PMiddleName) Then
            ' A fully empty previous name counts as valid, so every mark and color is cleared and
            ' no rule is checked.
            iValidateContext.MarkValid(txtPLastName)
            iValidateContext.MarkValid(txtPName)
            iValidateContext.MarkValid(txtPMiddleName)
            Me.SetFieldBackColor(True, txtPLastName)
            Me.SetFieldBackColor(True, txtPName)
            Me.SetFieldBackColor(True, txtPMiddleName)
            Exit Sub
        End If

        ' Once any part is filled, the last name is required. For example, if only the middle name
        ' is filled, the last name and the first name are both checked as required.
        Me.SetFieldBackColor(iValidateContext.ValidateRequired(txtPLastName, Me.PLastName), txtPLastName)
        Me.SetFieldBackColor(iValidateContext.ValidateStringOnly(txtPLastName), txtPLastName)
        If Not String.IsNullOrEmpty(Me.PMiddleName) OrElse Not String.IsNullOrEmpty(Me.PName) Then
            Me.SetFieldBackColor(iValidateContext.ValidateRequired(txtPName, Me.PName), txtPName)
            Me.SetFieldBackColor(iValidateContext.ValidateStringOnly(txtPName), txtPName)
        Else
            ' Only the last name is filled, so the first and middle boxes go back to white.
            Me.SetFieldBackColor(True, txtPName)
            Me.SetFieldBackColor(True, txtPMiddleName)
        End If

        ' The middle name is never required and is checked for content only when present.
        If Not String.IsNullOrEmpty(Me.PMiddleName) Then
            Me.SetFieldBackColor(iValidateContext.ValidateStringOnly(txtPMiddleName), txtPMiddleName)
        End If


    End Sub

    ''' <summary>
    ''' Óñòàíîâèòü ôîí ýëåìåíòà óïðàâëåíèÿ â äåôîëòíîå çíà÷åíèå èëè çíà÷åíèå äëÿ íåâàëèäíîãî çíà÷åíèÿ
    ''' </summary>
    ''' <param name="textBox">ýëåìåíò óïðàâëåíèÿ</param>
    Private Sub SetFieldBackColor(ByVal isValid As Boolean, ByVal textBox As PlaceholderTextBox)
        ' IIf returns Object and evaluates both branches, so the result is cast back to Color.
        textBox.BackColor = CType(IIf(isValid, Color.White,
                                      ValidationContext.GetBadValueColor()), Color)

    End Sub


    Private Sub DisableTextBox(ByVal textBox As PlaceholderTextBox)
        textBox.Enabled = False 'âñåãäà âûêëþ÷åíû
    End Sub
End Class

Public NotInheritable Class CardActions
    ''' <summary>
    ''' These constants are string keys that name the actions on cards.
    ''' </summary>
    Public Const NewCardAction As String = "NewCard"
    Public Const CardPropertiesAction As String = "CardProperties"
    Public Const DeleteCardAction As String = "DeleteCard"
    Public Const BlockCardAction As String = "BlockCard"
    Public Const DeleteCardsAction As String = "DeleteCards"
    Public Const BlockCardsAction As String = "BlockCards"

    Public Const PrintTransferCertificateAction As String = "PrintTransferCertificate"
    Public Const ResizeAction As String = "Resize" ' Ìåíÿåì ðàçìåð
End Class

End Namespace
