Imports OBVEVO.Common.Validation

Namespace CreditorClaims
''' <summary>
''' Edits the passed change-mark object in place; its fields are written back only on Save, so
''' Cancel leaves it unchanged.
''' </summary>
Public Class MarkChangeForm

#Region "Переменные"
    ''' <summary>
    ''' Текущая отметка об изменении
    ''' </summary>
    Private _отметка As OBVEVO.CreditorRegistry.Models.ОтметкаОбИзменении
    Private _направлениеПретензии As String = String.Empty
#End Region

#Region "Конструктор"
    ''' <summary>
    ''' Конструктор
    ''' </summary>
    ''' <param name="Отметка">Отметка о изменении</param>
    Public Sub New(ByRef Отметка As OBVEVO.CreditorRegistry.Models.ОтметкаОбИзменении, ByVal НаправлениеПретензии As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Устанавливаем текущий элемент выбора
        _отметка = Отметка
        _направлениеПретензии = НаправлениеПретензии

        ' Скрываем чекбокс, если тип собраний "Анкеты", т.к. новая отметка всегда будет заноситься в таблицу с отметками
        cbSaveRecordAboutChanged.Visible = _отметка.ОтображатьЧекБокс

        ' Устанавливаем все чекбоксы в соответствии со значениями в таблице
        cbSaveRecordAboutChanged.Checked = _отметка.ЯвляетсяАрхивной
        ' Must follow the Checked assignment: turning Checked on raises CheckedChanged, which
        ' stamps today's date and a generated mark that these lines then replace with the stored
        ' values.
        mtbDate.Text = _отметка.ДатаВнесенияИзменений
        tbMark.Text = _отметка.ОтметкаОбИзмененииТребования
    End Sub
#End Region

#Region "События"

    Private Sub cbSaveRecordAboutChanged_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSaveRecordAboutChanged.CheckedChanged
        ' Если отметка архивная, то старая отметка очищается, а в новую вставляется результат выполнения процедуры
        ' Иначе старая отметка восстанавливается
        If cbSaveRecordAboutChanged.Checked Then
            ' The date is set first because the generated mark takes its date from this field.
            mtbDate.Text = Date.Now.ToShortDateString
            ПодставитьСчётчикВОтметку()
        Else
            mtbDate.Text = String.Empty
            tbMark.Text = String.Empty
        End If

        'включение/выключение кнопки Сохранить
        btnSave.Enabled = ДанныеКорректны()
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        _отметка.ЯвляетсяАрхивной = cbSaveRecordAboutChanged.Checked

        ' An incomplete or unparsable date is stored as an empty string, not as the masked text.
        If ValidationContext.DateIsValid(mtbDate, False) Then
            _отметка.ДатаВнесенияИзменений = mtbDate.Text
        Else
            _отметка.ДатаВнесенияИзменений = String.Empty
        End If
        _отметка.ОтметкаОбИзмененииТребования = tbMark.Text

        DialogResult = DialogResult.OK

        Close()
    End Sub

    Private Sub ПодставитьСчётчикВОтметку()
        ' Matches a mark ending in a generated header: "№<number>;", an optional "dd.mm.yyyy,", an
        ' optional word and initials such as "A.B.".
        Dim pattern As String = "№\d+;(\s*\d{2}\.\d{2}\.\d{4},|)\s*\w*\s*\w\.\w\.$"

        'подставляем новый счетчик, если счетчик обрезан и в конце строки есть инициалы
        'согласовано по scr 1022
        If tbMark.Text.Trim.Length = 0 OrElse System.Text.RegularExpressions.Regex.IsMatch(tbMark.Text, pattern) Then
            Dim counter As Long
            If Long.TryParse(_отметка.СледующийНомерВРеестре, counter) Then
                Dim date_text As String = String.Empty
                If ValidationContext.DateIsValid(mtbDate, False) Then
                    date_text = String.Format(" {0},", CDate(mtbDate.Text).ToShortDateString)
                End If
                ' With counter 15 and no valid date this gives "№15; ________" followed directly
                ' by the direction text.
                tbMark.Text = String.Format("№{0};{1} {2}{3}", counter, date_text, "________", _направлениеПретензии)
            Else
                tbMark.Clear()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Проверка данных кредитора на корректность
    ''' </summary>
    ''' <returns>True - проверка выполнена успешно</returns>
    Private Function ДанныеКорректны() As Boolean
        Dim vc As New ValidationContext(tipValidation)
        If cbSaveRecordAboutChanged.Checked Then
            vc.ValidateRequired(mtbDate)
            vc.ValidateDate(mtbDate, False)
        End If

        Return vc.Validated
    End Function

    Private Sub mtbDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDate.TextChanged
        btnSave.Enabled = ДанныеКорректны()
    End Sub

#End Region

End Class
End Namespace
