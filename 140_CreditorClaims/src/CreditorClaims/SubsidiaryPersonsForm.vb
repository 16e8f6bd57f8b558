' A modal dialog edits one SubsidiaryInfo record holding the persons held liable, the claim sum,
' the claim date and the result. The constructor stores the record and the director settings in
' public fields. The Load handler copies the record into four text boxes, and every edit re-checks
' them to decide whether OK is enabled. OK writes the trimmed texts back into that same record
' object and closes with DialogResult OK, while Cancel closes without writing anything.
Option Explicit On
Option Strict On

Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Domain
Imports OBVEVO.Analytics
Imports OBVEVO.Domain.Procedures

Namespace CreditorClaims
Public Class SubsidiaryPersonsForm
    ''' <summary>
    ''' A blank persons box is filled with the director name without asking; otherwise a two-button
    ''' dialog lets the user choose between replacing and appending.
    ''' </summary>
    Private Sub linkSetDirectorName_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkSetDirectorName.LinkClicked
        If String.IsNullOrEmpty(Me.txtSubsidiaryPersons.Text.Trim()) Then
            Me.txtSubsidiaryPersons.Text = DirectorName
            Return
        End If

        Dim dialog As New FormCustomDialog("Подставить ФИО руководителя должника", _
                                           "Изменить текст поля на ФИО руководителя должника или добавить через запятую?", _
                                           "Заменить", "Дополнить", System.Drawing.SystemIcons.Question, 0, 0, True, True)
        dialog.ShowDialog(Me)

        ' The right button replaces the text and the left one appends, so "A" with director "B"
        ' becomes "A, B"; any other result leaves the text as it is.
        Select Case dialog.CustomDialogResult
            Case FormCustomDialog.CustomDialogResults.btnRight
                Me.txtSubsidiaryPersons.Text = DirectorName
            Case FormCustomDialog.CustomDialogResults.btnLeft
                Me.txtSubsidiaryPersons.Text &= ", " & DirectorName
        End Select
    End Sub

    Public Sub New(ByVal showDirectorLink As Boolean, ByVal directorName As String, ByVal isCreating As Boolean, ByVal info As SubsidiaryInfo)
        InitializeComponent()

        ' A missing record is replaced by a new one, so the OK handler always has an object to
        ' write into.
        If info Is Nothing Then info = New SubsidiaryInfo()

        Me.IsCreating = isCreating
        Me.CurrentInfo = info
        Me.DirectorName = directorName
        Me.ShowDirectorLink = showDirectorLink

        'Отправляем информацию в Google Analytics о просмотре страницы
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub SubsidiaryPersonsForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Not Me.CurrentInfo Is Nothing Then
            Me.txtSubsidiaryPersons.Text = Me.CurrentInfo.ПривлечённыеЛица
            If (CurrentInfo.СуммаТребований.HasValue) Then
                Me.txtSubsidiarySum.Text = CStr(CurrentInfo.СуммаТребований.Value)
            End If

            Me.txtSubsidiaryResult.Text = CurrentInfo.Результат
            If (CurrentInfo.ДатаТребований.HasValue) Then
                Me.txtSubsidiaryDate.Text = CurrentInfo.ДатаТребований.Value.ToShortDateString
            End If
        End If

        ' OK also requires at least one non-blank field, so an untouched empty form cannot be
        ' confirmed even though it passes validation.
        Dim hasInput As Boolean = (Me.txtSubsidiaryPersons.Text.Trim <> String.Empty OrElse _
           Me.txtSubsidiaryDate.Text.Trim <> String.Empty OrElse _
           Me.txtSubsidiarySum.Text.Trim <> String.Empty OrElse _
           Me.txtSubsidiaryResult.Text.Trim <> String.Empty)

        linkSetDirectorName.Visible = ShowDirectorLink
        ' Without a director name the link stays visible but disabled, since clicking it would
        ' insert an empty name.
        linkSetDirectorName.Enabled = Not String.IsNullOrEmpty(DirectorName)

        'Если данные некорректно заполнены, то делаем кнопку неактивной
        'Если корректно, но еще не начинали вводить, то кнопку тоже делаем неактивной
        'Если же начали заполнять и при этом заполнили корректно, то кнопка активна
        Me.btnOK.Enabled = Me.ValidateInput() AndAlso hasInput
        Me.txtSubsidiaryPersons.Focus()
    End Sub

    Private Sub Fields_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtSubsidiaryResult.TextChanged, _
                                    txtSubsidiaryPersons.TextChanged, _
                                    txtSubsidiarySum.TextChanged, _
                                    txtSubsidiaryDate.TextChanged
        ' The same enablement rule as in Load runs on every keystroke in any of the four boxes.
        Dim hasInput As Boolean = (Me.txtSubsidiaryPersons.Text.Trim <> String.Empty OrElse _
           Me.txtSubsidiaryDate.Text.Trim <> String.Empty OrElse _
           Me.txtSubsidiarySum.Text.Trim <> String.Empty OrElse _
           Me.txtSubsidiaryResult.Text.Trim <> String.Empty)

        'Если данные некорректно заполнены, то делаем кнопку неактивной
        'Если корректно, но еще не начинали вводить, то кнопку тоже делаем неактивной
        'Если же начали заполнять и при этом заполнили корректно, то кнопка активна
        Me.btnOK.Enabled = Me.ValidateInput() AndAlso hasInput
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        With Me.CurrentInfo
            .ПривлечённыеЛица = Me.txtSubsidiaryPersons.Text.Trim
            .Результат = Me.txtSubsidiaryResult.Text.Trim
            If String.IsNullOrEmpty(Me.txtSubsidiarySum.Text.Trim) Then
                .СуммаТребований = New Nullable(Of Decimal)
            Else
                ' CDec relies on OK being enabled only after ValidateCurrency has accepted this
                ' text.
                .СуммаТребований = CDec(Me.txtSubsidiarySum.Text.Trim)
            End If
            If Not String.IsNullOrEmpty(txtSubsidiaryDate.Text) Then
                Dim dt As DateTime
                ' The result of TryParse is ignored; on failure dt keeps its default value, which
                ' equals Nothing, so the date is stored as empty.
                DateTime.TryParse(Me.txtSubsidiaryDate.Text, dt)
                If dt = Nothing Then
                    .ДатаТребований = New Nullable(Of DateTime)
                Else
                    .ДатаТребований = dt
                End If
            Else
                .ДатаТребований = New Nullable(Of DateTime)
            End If
        End With
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Results for the date and sum boxes are gathered in one context that reports through
    ''' tipValidation, and Validated combines them. The sum may be any value in the Double range.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Dim context As New ValidationContext(Me.tipValidation)
        context.ValidateDate(Me.txtSubsidiaryDate, False)
        context.ValidateCurrency(Me.txtSubsidiarySum, Double.MinValue, Double.MaxValue)
        Return context.Validated
    End Function

    ''' <summary>
    ''' These public fields are set by the constructor before Load reads them.
    ''' </summary>
    Public ShowDirectorLink As Boolean = False
    Public DirectorName As String = String.Empty
    Public CurrentInfo As SubsidiaryInfo
    Public IsCreating As Boolean = False
End Class
End Namespace
