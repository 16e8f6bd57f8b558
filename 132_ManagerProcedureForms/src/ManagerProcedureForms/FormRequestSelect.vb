' Lets the user pick an outgoing letter of one manager procedure, narrowing the choice by sender
' first. The constructor loads the procedure's letters, drops the excluded request types, fills
' both combo boxes and preselects the letter given by the request. A sender change rebuilds the
' letter list for that sender and reselects by display text. A letter change records its id and
' row and moves the sender combo to match. On OK the row for m_selectedMailId goes into
' _selectedRow and the dialog closes with DialogResult.OK.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports System.Windows.Forms
Imports OBVEVO.Common.Validation
Imports System.Linq
Namespace ManagerProcedureForms

' Форма выбора исходящего письма по запросу
Partial Public Class RequestSelectForm
    Private m_manProcId As Guid
    ''' <summary>
    ''' Filtered letters of the procedure, loaded once in the constructor; every later list rebuild
    ''' and row lookup reads from here rather than the database.
    ''' </summary>
    Private m_mailOuts As List(Of MailOutDS.MailOutRow)
    ''' <summary>
    ''' Letters whose type_request equals any of these values are left out of m_mailOuts.
    ''' </summary>
    Private m_excludedRequestTypes() As Integer = {0, 34, 3, 6, 12, 28, 32, 13, 22}
    ''' <summary>
    ''' Public result field: the chosen letter row, set when a letter is selected and again on OK.
    ''' </summary>
    Public _selectedRow As MailOutDS.MailOutRow
    ''' <summary>
    ''' Id of the last selected letter; stays Guid.Empty until a letter is picked, in which case OK
    ''' leaves _selectedRow unchanged.
    ''' </summary>
    Private m_selectedMailId As Guid = Guid.Empty
    ''' <summary>
    ''' Sender texts up to this many characters get one line (15 px) in the owner-drawn list; up to
    ''' MaxLengthStrings get two (30 px), longer ones three (45 px).
    ''' </summary>
    Private Const MaxLengthString As Integer = 100
    Private Const MaxLengthStrings As Integer = 200

    ' Конструктор
    Sub New(manProcId As Guid, requestRow As MailOutDS.MailOutRow)
        Call InitializeComponent()
        Me.pvMailOut.Visible = False
        Me.m_manProcId = manProcId
        Dim mailOutData = MailOutBO.GetByManProcId(m_manProcId, Nothing)
        ' Keeps a letter only when no excluded type equals its type_request.
        m_mailOuts = (From mailOut In mailOutData.MailOut
            Where (From requestType In m_excludedRequestTypes
                Where requestType = mailOut.type_request).Count = 0).ToList
        ' Добавляем получателей
        For Each mailOut In m_mailOuts
            ' Adds each non-empty sender once, so the sender list holds distinct names in the
            ' order their first letter appears.
            If Me.cmbRecepients.Items.IndexOf(mailOut.sender) = -1 AndAlso
                    Not String.IsNullOrEmpty(mailOut.sender) Then
                Me.cmbRecepients.Items.Add(mailOut.sender)
            End If
            Me.cmbMailOuts.Items.Add(New MailOutItem(mailOut.mail_id, GetMailOutText(mailOut)))
        Next
        ' Выбираем элемент из запроса
        If requestRow IsNot Nothing Then
            ' Selecting the sender raises cmbRecepients_SelectedIndexChanged, which refills
            ' cmbMailOuts with that sender's letters before the request's letter is matched.
            Me.cmbRecepients.SelectedIndex = Me.cmbRecepients.Items.IndexOf(requestRow.sender)
            Dim requestItem = New MailOutItem(requestRow.mail_id, GetMailOutText(requestRow))
            ' Matches by display text, because a new MailOutItem is never the same object as an
            ' item in the list.
            SelectNearestItem(requestItem)
        End If
        ' Интерфейс
        If Me.cmbRecepients.Items.Count = 0 Then
            Me.cmbRecepients.ItemHeight = 15 ' 15 * 1
            Me.cmbRecepients.DropDownWidth = 330
        Else
            ' Owner drawing is turned on only when there are senders; MeasureItem and DrawItem
            ' then size each row from its text length.
            Me.cmbRecepients.DrawMode = DrawMode.OwnerDrawVariable
            Me.cmbRecepients.ItemHeight = 15 ' 15 * 1
        End If
    End Sub

    ' Измениился получатель
    Private Sub cmbRecepients_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbRecepients.SelectedIndexChanged
        ' Заполняем таблицу с данными
        Dim previousIndex = cmbMailOuts.SelectedIndex
        Dim previousText = cmbMailOuts.Text
        ' The letter list is replaced by the current sender's letters, so the old selection is
        ' captured beforehand.
        Me.cmbMailOuts.Items.Clear()
        For Each mailOutRow In (From mailOut In m_mailOuts
            Where mailOut.sender = Me.cmbRecepients.Text).ToList
            Me.cmbMailOuts.Items.Add(New MailOutItem(mailOutRow.mail_id, GetMailOutText(mailOutRow)))
        Next
        pvMailOut.Visible = True
        ' Выбираем предыдущий элемент
        If previousIndex <> -1 Then
            ' Rebuilds the previous item from its id and text so SelectNearestItem can find the
            ' same text among the new letters, or fall back to the first one.
            Dim previousItem = New MailOutItem(m_selectedMailId, previousText)
            Me.cmbMailOuts.SelectedIndex = Me.cmbMailOuts.Items.IndexOf(previousItem)
            SelectNearestItem(previousItem)
        End If
        ' Интерфейс
        Me.cmbMailOuts.MaxDropDownItems = Me.cmbMailOuts.Items.Count
        Me.cmbMailOuts.DropDownHeight = Me.cmbMailOuts.Items.Count * 15
        Me.btnOk.Enabled = ValidateInput()
    End Sub

    ' Измениилось исходящее письмо
    Private Sub cmbMailOuts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMailOuts.SelectedIndexChanged
        If Me.cmbMailOuts.SelectedItem IsNot Nothing Then
            ' Selecting a letter sets both the id and the row, then moves the sender combo to that
            ' letter's sender.
            m_selectedMailId = CType(Me.cmbMailOuts.SelectedItem, MailOutItem).MailId
            _selectedRow = (From mailOut In m_mailOuts
                Where mailOut.mail_id = m_selectedMailId).FirstOrDefault
            Me.cmbRecepients.SelectedIndex =
                Me.cmbRecepients.Items.IndexOf(_selectedRow.sender)
            Me.btnOk.Enabled = ValidateInput()
        End If
    End Sub

    ' Нарисовать строку в списке получателей
    Private Sub cmbRecepients_DrawItem(sender As Object, e As DrawItemEventArgs) Handles cmbRecepients.DrawItem
        If e.Index > -1 Then
            Dim itemText = Me.cmbRecepients.Items(e.Index).ToString()
            ' The focused row gets the InactiveCaption background; other rows get the window
            ' background.
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                ' Выделенный
                e.Graphics _
                    .FillRectangle(SystemBrushes.InactiveCaption, e.Bounds)
            Else
                ' Невыделенный
                e.Graphics _
                    .FillRectangle(SystemBrushes.Window, e.Bounds)
            End If
            ' Пишем текст
            Dim textLength = itemText.Length
            Using regularFont As New Font(Me.cmbRecepients.Font, FontStyle.Regular)
            ' The drawing rectangle height is ItemHeight times one, two or three, matching the
            ' heights given in MeasureItem; a 150-character sender is drawn in a 30 px rectangle.
            If textLength <= MaxLengthString Then
                e.Graphics _
                    .DrawString(itemText,
                        regularFont, Brushes.Black,
                        New Rectangle(e.Bounds.Left,
                            e.Bounds.Top,
                            e.Bounds.Width,
                            Me.cmbRecepients.ItemHeight))
            ElseIf textLength > MaxLengthString AndAlso
                    textLength <= MaxLengthStrings Then
                e.Graphics _
                    .DrawString(itemText,
                        regularFont, Brushes.Black,
                        New Rectangle(e.Bounds.Left,
                            e.Bounds.Top,
                            e.Bounds.Width,
                            Me.cmbRecepients.ItemHeight * 2))
            Else
                e.Graphics _
                    .DrawString(itemText,
                        regularFont, Brushes.Black,
                        New Rectangle(e.Bounds.Left,
                            e.Bounds.Top,
                            e.Bounds.Width,
                            Me.cmbRecepients.ItemHeight * 3))
            End If
            End Using
        End If
    End Sub

    ' Замерять высоту элемента
    Private Sub cmbRecepients_MeasureItem(sender As Object, e As MeasureItemEventArgs) Handles cmbRecepients.MeasureItem
        ' Only called while DrawMode is OwnerDrawVariable, which the constructor sets only when
        ' senders exist.
        Dim itemText As String = Me.cmbRecepients.Items(e.Index).ToString()
        ' Calculate the item height based on the length of the string.
        If itemText.Length <= MaxLengthString Then
            e.ItemHeight = 15
        ElseIf itemText.Length > MaxLengthString AndAlso itemText.Length <= MaxLengthStrings Then
            e.ItemHeight = 30
        Else
            e.ItemHeight = 45
        End If
    End Sub

    ' Заполнить описание письма
    Private Function GetMailOutText(row As MailOutDS.MailOutRow) As String
        ' Наименование
        Dim text = "№ " & row.mail_number
        ' Example: mail_number 12 and document_name "Act" with a null send_date give "№ 12 Act"; a
        ' date appends " от " and the short date.
        text = text & " " & row.document_name
        If Not row.Issend_dateNull() Then
            text = text & " от " & row.send_date.ToShortDateString()
        End If
        Return text
    End Function

    ' Выбрать ближайший элемент из списка
    Private Sub SelectNearestItem(targetItem As Object)
        ' Список исходящих писем
        Dim comparer = New MailOutItem.MailOutItemComparer
        ' Scans the letters in order and stops at the first one whose text equals the target's.
        Dim index = -1
        Dim foundIndex = -1
        For Each currentItem As MailOutItem In Me.cmbMailOuts.Items
            index = index + 1
            ' The comparer returns CInt(True), which is -1, for equal texts and 0 otherwise, so a
            ' non-zero result means a match.
            If comparer.Compare(currentItem, targetItem) <> 0 Then
                foundIndex = index
                Exit For
            End If
        Next
        If foundIndex <> -1 Then
            Me.cmbMailOuts.SelectedIndex = foundIndex
        ElseIf Me.cmbMailOuts.Items.Count > 0 Then
            ' Falls back to the first item when the letter list is not empty.
            Me.cmbMailOuts.SelectedIndex = 0
        End If
    End Sub

    ' Проверка введённых данных
    Private Function ValidateInput() As Boolean
        ' Checks that a letter is chosen in cmbMailOuts, shows the result on pvMailOut, and the
        ' returned flag drives btnOk.Enabled.
        Dim validation = New ValidationContext(Me.ttValidation)
        Me.pvMailOut.ControlValidate(validation.ValidateRequired(Me.cmbMailOuts, -1, False))
        Return validation.Validated
    End Function

    ' Нажатие кнопки ОК
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' Looks the row up again by the stored id so the result matches the last selected letter.
        If m_selectedMailId <> Guid.Empty Then
            Me._selectedRow = (From mailOut In m_mailOuts
                Where mailOut.mail_id = m_selectedMailId).FirstOrDefault
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class

' ====================================================
' Вспомогательный класс
' ====================================================

Friend NotInheritable Class MailOutItem
    ''' <summary>
    ''' Id used to find the MailOutRow in m_mailOuts; DisplayText is what the combo shows through
    ''' ToString.
    ''' </summary>
    Friend MailId As Guid
    Friend DisplayText As String

    Public Sub New(id As Guid, text As String)
        Me.MailId = id
        Me.DisplayText = text
    End Sub

    Public Overrides Function ToString() As String
        Return Me.DisplayText
    End Function

    ''' <summary>
    ''' Compares only DisplayText, not MailId, so two letters with the same text count as equal.
    ''' </summary>
    Public NotInheritable Class MailOutItemComparer
        Implements IComparer

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            ' Returns -1 for equal texts and 0 for different ones, not a sort order;
            ' SelectNearestItem relies on this.
            Return CInt(CType(x, MailOutItem).DisplayText.Equals(CType(y, MailOutItem).DisplayText))
        End Function

    End Class

End Class
End Namespace
