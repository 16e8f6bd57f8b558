' Code-behind for a WPF view where the user picks the payment queue for a current creditor claim
' and then either registers the claim or closes the view. The choice can be made with radio
' buttons, which only change the selection, or with hyperlinks, which select and register in one
' click. Both paths store the choice in SelectedQueue as a byte code from 11 to 15 through
' SetQueue. The Tag shared by each radio button and its TextBlock label is used to find the label
' to bold. The host learns the outcome through the Close and RegisterClaim events.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input

Namespace OBVEVO.UI
Public Class FormSelectCurClaimQueueUI

    ''' <summary>
    ''' Holds the code sent with RegisterClaim. It starts at 15, so the parameterless constructor
    ''' leaves the fifth queue selected with no radio button recorded.
    ''' </summary>
    Private SelectedQueue As Byte = 15
    Private SelectedPart As Byte = 2 ' 2 - Физические лица
    Private IsPhysical As Boolean ' Физическое лицо или юрлицо
    Private LastSelectedRadioButton As RadioButton = Nothing

    ''' <summary>
    ''' Receives the queue code, which is 11 to 15.
    ''' </summary>
    Public Delegate Sub RegisterClaimHandler(ByVal queue As Byte)

    Public Event Close()
    Public Event RegisterClaim As RegisterClaimHandler

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal isPhysicalPerson As Boolean)
        Me.New()
        IsPhysical = isPhysicalPerson

        ' A physical person has four queues, with the fourth as the default. Otherwise five queues
        ' are shown, with the fifth as the default.
        If IsPhysical Then
            ' Видимость 5 очереди
            SetVisibleFifthQ(Visibility.Collapsed)
            ' Последний выбранный пункт
            LastSelectedRadioButton = RbFourthQueue
            ' Очереди
            LinkFirstQueue.ToolTip = "Алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру"
            LinkSecondQueue.ToolTip = "Заработная плата"
            LinkThirdQueue.ToolTip = "Плата за жилое помещение и коммунальные услуги"
            LinkFourthQueue.ToolTip = "Иные платежи"
        Else
            ' Видимость 5 очереди
            SetVisibleFifthQ(Visibility.Visible)
            ' Последний выбранный пункт
            LastSelectedRadioButton = RbFifthQueue
            ' Очереди
            LinkFirstQueue.ToolTip = "Судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру"
            LinkSecondQueue.ToolTip = "Заработная плата"
            LinkThirdQueue.ToolTip = "Оплата деятельности лиц, привлеченных АУ"
            LinkFourthQueue.ToolTip = "Эксплуатационные платежи"
            LinkFifthQueue.ToolTip = "Иные платежи"
        End If

        ' Изменить толщину шрифта у очереди по умолчанию
        SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString, FontWeights.Bold)
        ' Syncs SelectedQueue with the default radio button, so Enter before any click registers
        ' that default.
        SetQueue(LastSelectedRadioButton.Tag.ToString)
    End Sub

    ''' <summary>
    ''' Enter registers whatever queue is currently held, without any other check.
    ''' </summary>
    Private Sub MeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            OnClose()
        End If
        If e.Key = Key.Enter Then
            OnRegisterClaim()
        End If
    End Sub

    Private Sub Close_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        OnClose()
    End Sub

    Private Sub RegisterClaim_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        OnRegisterClaim()
    End Sub

    ''' <summary>
    ''' Un-bolds the previous label before bolding the new one, so only one label is bold at a time.
    ''' </summary>
    Private Sub SelectQueue(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If Not IsNothing(LastSelectedRadioButton) Then
            SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString, FontWeights.Normal)
        End If

        Dim eSender = DirectCast(sender, RadioButton)
        SetBoldOrNormalWeight(eSender.Tag.ToString, FontWeights.Bold)
        SetQueue(eSender.Tag.ToString)
        LastSelectedRadioButton = eSender
        LastSelectedRadioButton.IsChecked = True
    End Sub

    ''' <summary>
    ''' Unlike SelectQueue, this leaves the bold label and LastSelectedRadioButton as they were and
    ''' registers at once.
    ''' </summary>
    Private Sub RegisterCurrentClaim(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        SetQueue(DirectCast(sender, Hyperlink).Tag.ToString)
        OnRegisterClaim()
    End Sub

    Private Sub OnClose()
        RaiseEvent Close()
    End Sub

    ''' <summary>
    ''' Зарегистрировать текущее требование
    ''' </summary>
    Private Sub OnRegisterClaim()
        ' Sends the stored code rather than reading the radio buttons.
        RaiseEvent RegisterClaim(SelectedQueue)
    End Sub

    ''' <summary>
    ''' Установить видимость 5-й очереди
    ''' </summary>
    Private Sub SetVisibleFifthQ(ByVal visible As Visibility)
        ' Hides both the radio button and the hyperlink, so no path can pick the fifth queue.
        RbFifthQueue.Visibility = visible
        LinkFifthQueue.Visibility = visible
    End Sub

    ''' <summary>
    ''' Выбрать очередь
    ''' </summary>
    Private Sub SetQueue(ByVal queueTag As String)
        ' Matches by substring, so a tag such as "RbThirdQueue" gives 13. A tag with none of the
        ' five words leaves the previous value in place.
        If queueTag.Contains("First") Then SelectedQueue = 11
        If queueTag.Contains("Second") Then SelectedQueue = 12
        If queueTag.Contains("Third") Then SelectedQueue = 13
        If queueTag.Contains("Fourth") Then SelectedQueue = 14
        If queueTag.Contains("Fifth") Then SelectedQueue = 15
    End Sub

    ''' <summary>
    ''' Установить тощину шрифта текста в очереди
    ''' </summary>
    Private Sub SetBoldOrNormalWeight(ByVal queueTag As String, ByVal weight As FontWeight)
        ' Searches only the direct children of GridSelectQueue, and takes the first TextBlock
        ' whose Tag text equals the radio button's Tag.
        Dim eTextBlock = GridSelectQueue.Children.OfType(Of TextBlock).Where(Function(block) block.Tag.ToString = queueTag).FirstOrDefault
        If Not IsNothing(eTextBlock) Then eTextBlock.FontWeight = weight
    End Sub

End Class
End Namespace
