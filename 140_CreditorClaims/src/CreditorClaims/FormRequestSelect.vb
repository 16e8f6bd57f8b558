Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices
Imports OBVEVO.Common.Validation

Namespace CreditorClaims
Public Class RequestSelectForm

#Region "Fields & Constants"

    Private ReadOnly manProcId As Guid

    ' Список исходящих соответствующих запросу
    Private ReadOnly requestMailOuts As List(Of Global.OBVEVO.Data.MailOutDS.MailOutRow)
    Private ReadOnly excludedRequestTypes() As Integer = {
        0, 34, 3, 6, 12, 28, 32, 13, 22
    }
    ''' <summary>
    ''' The caller reads this row after the dialog closes with OK.
    ''' </summary>
    Public SelectedRow As Global.OBVEVO.Data.MailOutDS.MailOutRow

    ' Идентификатор выбранного исходящего 
    Private selectedMailId As Guid = Guid.Empty

    ' Константы для отображения длинных адресов на несколько строк в выпадающем списке 
    Private Const OneLineMaxLength As Int32 = 100
    Private Const TwoLinesMaxLength As Int32 = 200

#End Region

#Region "Constructors"

    Public Sub New(ByVal manProcId As Guid, ByVal currentRow As Global.OBVEVO.Data.MailOutDS.MailOutRow)

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        ' Код инициализации следует добавить после вызова InitializeComponent().
        pvMailOut.Visible = False

        Me.manProcId = manProcId

        ' Получаем все исходящие, соответствующие запросу
        Dim mailOutData = Global.OBVEVO.Data.BO.MailOutBO.GetByManProcId(Me.manProcId, Nothing)
        ' Only letters whose type_request is not in excludedRequestTypes are kept. Every later
        ' lookup searches this filtered list.
        Me.requestMailOuts = (From mailOut In mailOutData.MailOut
                              Where (From requestType In Me.excludedRequestTypes
                                     Where requestType = mailOut.type_request).Count() = 0).ToList()

        For Each mailOut In Me.requestMailOuts

            ' Добавляем получателей из всех OUT`ов
            If Me.cmbRecepients.Items.IndexOf(mailOut.sender) = -1 AndAlso
               Not String.IsNullOrEmpty(mailOut.sender) Then
                Me.cmbRecepients.Items.Add(mailOut.sender)
            End If

            ' Добавляем исходящие в выпадающий список, исходящие которые не подходят к запросу, не добавляются
            Me.cmbMailOuts.Items.Add(New MailOutItem(mailOut.mail_id, Me.GetMailOutText(mailOut)))
        Next

        ' Выставлям текущего получателя и исходящее, если вообще можно не дожидатсья обработчика
        If Not currentRow Is Nothing Then
            ' Setting the recipient raises SelectedIndexChanged, which refills cmbMailOuts with
            ' only this recipient's letters before SelectMailOut searches them. If the sender is
            ' not in the list, the index is -1 and no recipient is selected.
            cmbRecepients.SelectedIndex = cmbRecepients.Items.IndexOf(currentRow.sender)
            Dim activeItem As New MailOutItem(currentRow.mail_id, Me.GetMailOutText(currentRow))
            Me.SelectMailOut(activeItem)
        End If

        ' Если получателей нет
        If cmbRecepients.Items.Count = 0 Then
            cmbRecepients.ItemHeight = 15
            cmbRecepients.DropDownWidth = 330
            Return
        End If

        ' The variable draw mode is turned on only after the items are added and only when there
        ' are recipients. From then on MeasureItem sets each item's height and DrawItem paints it.
        cmbRecepients.DrawMode = DrawMode.OwnerDrawVariable
        cmbRecepients.ItemHeight = 15

    End Sub

#End Region

#Region "Event handlers"

    Private Sub cmbRecepients_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRecepients.SelectedIndexChanged

        ' The index and text are read before Clear, because clearing the items resets both.
        Dim previousIndex As Int32 = cmbMailOuts.SelectedIndex
        Dim activeText = cmbMailOuts.Text

        ' Очищаем исходящие и добавляем соответствующие текущему получателю
        cmbMailOuts.Items.Clear()

        For Each mailOut In (From recipientMailOut In Me.requestMailOuts
                             Where recipientMailOut.sender = cmbRecepients.Text).ToList()

            cmbMailOuts.Items.Add(New MailOutItem(mailOut.mail_id, Me.GetMailOutText(mailOut)))
        Next

        ' The validation marker stays hidden until a recipient has been chosen.
        pvMailOut.Visible = True

        If previousIndex <> -1 Then

            Dim activeItem As New MailOutItem(Me.selectedMailId, activeText)
            cmbMailOuts.SelectedIndex = cmbMailOuts.Items.IndexOf(activeItem)
            ' The letter is matched by its display text through MailOutItemComparer, not by
            ' MailId.
            Me.SelectMailOut(activeItem)
        End If

        cmbMailOuts.MaxDropDownItems = cmbMailOuts.Items.Count
        ' The drop-down shows every letter at 15 px each, so 4 letters give 60 px.
        cmbMailOuts.DropDownHeight = 15 * cmbMailOuts.Items.Count
        ' OK is enabled only while the validation of cmbMailOuts passes.
        btnOk.Enabled = Me.IsMailOutSelected()

    End Sub

    Private Sub cmbMailOuts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMailOuts.SelectedIndexChanged

        If Not cmbMailOuts.SelectedItem Is Nothing Then
            Me.selectedMailId = CType(cmbMailOuts.SelectedItem, MailOutItem).MailId

            ' Получаем ряд таблицы, если он нам понадобится
            Me.SelectedRow = (From mailOut In Me.requestMailOuts
                              Where mailOut.mail_id = Me.selectedMailId).FirstOrDefault()

            ' Отображаем получателя
            cmbRecepients.SelectedIndex = cmbRecepients.Items.IndexOf(Me.SelectedRow.sender)
            btnOk.Enabled = Me.IsMailOutSelected()

        End If

    End Sub

    ''' <summary>
    ''' Перерисовка длинных строк в выпадающем списке получателей
    ''' </summary>
    ''' <param name="sender">Элемент управления</param>
    ''' <param name="e">Аргументы события</param>
    Private Sub cmbRecepients_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles cmbRecepients.DrawItem

        ' DrawItem can be raised with index -1 when there is no item to draw, for example for an
        ' empty edit area.
        If e.Index <= -1 Then
            Exit Sub
        End If

        Dim recipient = Me.cmbRecepients.Items(e.Index).ToString

        ' Если строка выделена цветом 
        If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
            e.Graphics.FillRectangle(SystemBrushes.InactiveCaption, e.Bounds)

            ' При наведении курсора, строка не выделяется.
        Else
            e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
        End If

        ' Смотрим длину строки, перерисовываем ее на несколько строк, если нужно
        Using regularFont As New System.Drawing.Font(Me.cmbRecepients.Font, System.Drawing.FontStyle.Regular)
        If recipient.Length <= OneLineMaxLength Then
            ' 1-я строка
            e.Graphics.DrawString(
                recipient,
                regularFont,
                Brushes.Black,
                New Rectangle(
                    e.Bounds.Left,
                    e.Bounds.Top,
                    e.Bounds.Width,
                    (Me.cmbRecepients.ItemHeight)))

        ElseIf recipient.Length > OneLineMaxLength AndAlso recipient.Length <= TwoLinesMaxLength Then
            ' 2 строки
            e.Graphics.DrawString(
                recipient,
                regularFont,
                Brushes.Black,
                New Rectangle(
                    e.Bounds.Left,
                    e.Bounds.Top,
                    e.Bounds.Width,
                    (Me.cmbRecepients.ItemHeight * 2)))

        Else
            ' 3 строки
            e.Graphics.DrawString(
                recipient,
                regularFont,
                Brushes.Black,
                New Rectangle(
                    e.Bounds.Left,
                    e.Bounds.Top,
                    e.Bounds.Width,
                    (Me.cmbRecepients.ItemHeight * 3)))
        End If
        End Using

    End Sub

    ''' <summary>
    ''' Высчитываем высоту строки в выпадающем списке получателей в зависимости от длины текста 
    ''' </summary>
    ''' <param name="sender">Элемент управления</param>
    ''' <param name="e">Аргументы события</param>
    Private Sub cmbRecepients_MeasureItem(ByVal sender As Object, ByVal e As MeasureItemEventArgs) Handles cmbRecepients.MeasureItem

        Dim recipient As String = Me.cmbRecepients.Items(e.Index).ToString

        If recipient.Length <= OneLineMaxLength Then
            ' Heights are multiples of the ItemHeight of 15 set in the constructor and match the
            ' 1, 2 or 3 line rectangles in DrawItem. For example, a 150-character name gets 30 px,
            ' which is two lines.
            e.ItemHeight = 15
        ElseIf recipient.Length > OneLineMaxLength AndAlso recipient.Length <= TwoLinesMaxLength Then
            e.ItemHeight = 30
        Else
            e.ItemHeight = 45
        End If

    End Sub

#End Region

#Region "Subroutines"

    Private Function GetMailOutText(ByVal mailOut As Global.OBVEVO.Data.MailOutDS.MailOutRow) As String

        Dim text As String = "№ " + mailOut.mail_number
        text += " " + mailOut.document_name

        ' The date part is added only when the send date is set.
        If Not mailOut.Issend_dateNull Then
            text += " от " + mailOut.send_date.ToShortDateString
        End If

        Return text

    End Function

    Private Sub SelectMailOut(ByVal item As Object)

        Dim comparer As New MailOutItem.MailOutItemComparer
        Dim index As Int32 = -1
        Dim foundIndex As Int32 = -1

        For Each listItem As MailOutItem In cmbMailOuts.Items
            index += 1

            ' A nonzero result means the two items have the same Text, so the first item with
            ' matching text is taken.
            If comparer.Compare(listItem, item) <> 0 Then
                foundIndex = index
                Exit For
            End If
        Next

        If foundIndex <> -1 Then
            cmbMailOuts.SelectedIndex = foundIndex
        ElseIf cmbMailOuts.Items.Count > 0 Then
            ' If no item has matching text, the first letter of the list is selected instead.
            cmbMailOuts.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Проверка, выбрано ли исходящее 
    ''' </summary>
    ''' <returns>Результат проверки</returns>
    Private Function IsMailOutSelected() As Boolean

        Dim context As New ValidationContext(Me.ttValidation)

        Me.pvMailOut.ControlValidate(context.ValidateRequired(cmbMailOuts, -1, False))

        Return context.Validated

    End Function

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click

        ' Если выбрано исходящее, задаем адресата
        If Me.selectedMailId <> Guid.Empty Then
            ' When selectedMailId is still Guid.Empty, SelectedRow keeps the value set by the
            ' letter handler, which is Nothing if no letter was ever picked.
            Me.SelectedRow = (From mailOut In Me.requestMailOuts
                              Where mailOut.mail_id = Me.selectedMailId).FirstOrDefault()
        End If

        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

#End Region

End Class

''' <summary>
''' Класс-обертка, используется в качестве элементов интерфейса
''' </summary>
Friend NotInheritable Class MailOutItem

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    ''' <param name="mailId">Guid обертываемого элемента</param>
    ''' <param name="text">Название, которое будет показываться в строке выпадающего списка</param>
    Public Sub New(ByVal mailId As Guid, ByVal text As String)
        Me.MailId = mailId
        Me.Text = text
    End Sub

#Region "Fields & Constants"

    Friend MailId As Guid
    Friend Text As String

#End Region

#Region "Functions"

    ''' <summary>
    ''' Выводит в строке выпадающего списка значение Text объекта
    ''' </summary>
    ''' <returns>Строка с значением Text</returns>
    Public Overrides Function ToString() As String
        ' The combo boxes show an item through ToString, so this Text is what the user sees.
        Return Me.Text
    End Function

#End Region

#Region "Public Types"

    ''' <summary>
    ''' IComparer для сравнения адресов.
    ''' </summary>
    ''' <remarks>
    ''' Сравниваем по тексту
    ''' </remarks>
    Public NotInheritable Class MailOutItemComparer
        Implements IComparer

        ''' <summary>
        ''' Сравнение объектов на равенство
        ''' </summary>
        ''' <param name="first">Первый объект</param>
        ''' <param name="second">Второй объект</param>
        ''' <returns>-1 - если объекты равны, 0 - если нет</returns>
        Public Function Compare(ByVal first As Object, ByVal second As Object) As Int32 _
            Implements IComparer.Compare

            ' CInt of True is -1 in Visual Basic, so equal texts give -1 and different texts give
            ' 0. This is an equality test and does not order items.
            Return CInt(CType(
                        first, MailOutItem).Text.Equals(CType(second, MailOutItem).Text))
        End Function

    End Class

#End Region

End Class
End Namespace
