' Edits a change-mark object supplied by the caller. The constructor loads its archive flag, date
' and mark text into the form. Ticking the checkbox stamps today's date and builds a default mark,
' and unticking clears both. ValidateForm re-enables Save after each change, and Save writes the
' fields back to the stored object and closes with OK.
Imports OBVEVO.Common.Validation

Namespace ManagerProcedureForms
Public Class MakingChangesForm

    Private _changeMark As OBVEVO.CreditorRegistry.Models.ОтметкаОбИзменении


#Region "Constructors And Destructors"

    Public Sub New(ByRef changeMark As OBVEVO.CreditorRegistry.Models.ОтметкаОбИзменении, ByVal managerName As String)

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        _changeMark = changeMark
        _managerName = managerName

        cbSaveRecordAboutChanged.Visible = _changeMark.ОтображатьЧекБокс

        ' If the stored flag is true, setting Checked raises CheckedChanged, which overwrites the
        ' date and mark. The next two lines must follow it to restore the stored values.
        ' _managerName is set first so that handler can already use it.
        cbSaveRecordAboutChanged.Checked = _changeMark.ЯвляетсяАрхивной
        mtbDate.Text = _changeMark.ДатаВнесенияИзменений
        tbMark.Text = _changeMark.ОтметкаОбИзмененииТребования

    End Sub

#End Region

#Region "Event Handlers"

    Private Sub cbSaveRecordAboutChanged_CheckedChanged( _
           ByVal sender As System.Object, _
           ByVal e As System.EventArgs) _
           Handles cbSaveRecordAboutChanged.CheckedChanged

        If cbSaveRecordAboutChanged.Checked Then
            mtbDate.Text = Date.Now.ToShortDateString
            FillMarkText()
        Else
            mtbDate.Text = String.Empty
            tbMark.Text = String.Empty
        End If

        btnSave.Enabled = ValidateForm()

    End Sub

    Private Sub btnSave_Click( _
           ByVal sender As System.Object, _
           ByVal e As System.EventArgs) _
           Handles btnSave.Click

        _changeMark.ЯвляетсяАрхивной = cbSaveRecordAboutChanged.Checked

        ' An invalid or incomplete date is stored as an empty string rather than the raw masked
        ' text.
        If ValidationContext.DateIsValid(mtbDate, False) Then
            _changeMark.ДатаВнесенияИзменений = mtbDate.Text
        Else
            _changeMark.ДатаВнесенияИзменений = String.Empty
        End If

        _changeMark.ОтметкаОбИзмененииТребования = tbMark.Text

        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()

    End Sub

    Private Sub FillMarkText()

        ' This matches a mark in the generated shape: "№", digits, ";", an optional date with a
        ' comma, an optional word, and an ending like "И.И.". Only an empty box or text in this
        ' shape is regenerated, so a hand-written mark is kept.
        Dim pattern As String = "№\d+;(\s*\d{2}\.\d{2}\.\d{4},|)\s*\w*\s*\w\.\w\.$"

        If tbMark.Text.Trim.Length = 0 OrElse System.Text.RegularExpressions.Regex.IsMatch(tbMark.Text, pattern) Then

            Dim number As Long

            If Long.TryParse(_changeMark.СледующийНомерВРеестре, number) Then

                Dim datePart As String = String.Empty

                If ValidationContext.DateIsValid(mtbDate, False) Then
                    datePart = String.Format(" {0},", CDate(mtbDate.Text).ToShortDateString)
                End If

                ' For example, next number "17" and a valid date give "№17; <short date>,
                ' ________" followed by the manager name. Without a valid date the result is "№17;
                ' ________" followed by the name.
                tbMark.Text = String.Format("№{0};{1} {2}{3}", number, datePart, "________", _managerName)
            Else
                ' A non-numeric next number clears the mark instead of building one.
                tbMark.Clear()
            End If

        End If

    End Sub

    Private Sub mtbDate_TextChanged( _
           ByVal sender As System.Object, _
           ByVal e As System.EventArgs) _
           Handles mtbDate.TextChanged

        btnSave.Enabled = ValidateForm()

    End Sub

#End Region

#Region "Other Functions"

		Private Function ValidateForm() As Boolean

			Dim context As ValidationContext

			context = New ValidationContext(tipValidation)

			' The date is checked only while the checkbox is ticked.
			If cbSaveRecordAboutChanged.Checked Then

				context.ValidateRequired(mtbDate)
				context.ValidateDate(mtbDate, False)

			End If

			Return context.Validated

	  End Function

#End Region
    Private _managerName As String = String.Empty
End Class
End Namespace
