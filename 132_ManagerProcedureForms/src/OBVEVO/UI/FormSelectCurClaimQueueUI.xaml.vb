' A WPF control lets the user pick a claim priority queue and passes its numeric code to the host
' through events. The Boolean constructor decides whether four or five rows show and fills their
' tooltips. Checking a radio button moves the bold label and stores the code. Clicking a queue
' hyperlink or pressing Enter raises RegisterClaim, while Escape or the close button raises Close.
' Tag strings tie each radio button to its label by exact match and to a code by the queue-number
' word they contain, so both must stay consistent.
Imports System.Windows
Imports System.Windows.Controls

Namespace OBVEVO.UI
Public Class FormSelectCurClaimQueueUI

#Region "events"
    ''' <summary>
    ''' Receives the code SelectedQueue holds at the moment of raising, normally 11 to 15, or 3 if
    ''' nothing has set it yet.
    ''' </summary>
    Public Delegate Sub RegisterClaimHandler(ByVal queue As Byte)

    Public Event Close()
    Public Event RegisterClaim As RegisterClaimHandler
#End Region

#Region "fields"
    'Принудительное значение, по-умолчанию 2-й приоритет
    Private SelectedQueue As Byte = 3
    Private SelectedPart As Byte = 2
    'Отражает какую очередь отражать, true - физ лица, false - юр лица
    Private IsPhysical As Boolean

    ''' <summary>
    ''' Remembers which row is bolded, so the next selection can reset that row's label to normal
    ''' weight first.
    ''' </summary>
    Private LastSelectedRadioButton As RadioButton = Nothing

#End Region


#Region "methods"

    ''' <summary>
    ''' Простой конструктор для InitializeComponent
    ''' </summary>
    Public Sub New()
        ' This constructor sets no queue and leaves LastSelectedRadioButton as Nothing, so Enter
        ' sends the default 3.
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' True shows four groups for individuals and hides the fifth row; False shows all five for
    ''' companies. SelectedQueue is set here from the bolded row, so Enter before any choice sends that row's code.
    ''' </summary>
    Public Sub New(ByVal onByConfig As Boolean)
        MyClass.New()
        Me.IsPhysical = onByConfig
        If Me.IsPhysical = True Then
            Me.SetVisibleFifthQ(Visibility.Collapsed)
            Me.LastSelectedRadioButton = RbFourthQueue
            Me.LinkFirstQueue.ToolTip = "Алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру"
            Me.LinkSecondQueue.ToolTip = "Заработная плата"
            Me.LinkThirdQueue.ToolTip = "Плата за жилое помещение и коммунальные услуги"
            Me.LinkFourthQueue.ToolTip = "Иные платежи"
        Else
            Me.SetVisibleFifthQ(Visibility.Visible)
            Me.LastSelectedRadioButton = RbFifthQueue
            Me.LinkFirstQueue.ToolTip = "Судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру"
            Me.LinkSecondQueue.ToolTip = "Заработная плата"
            Me.LinkThirdQueue.ToolTip = "Оплата деятельности лиц, привлеченных АУ"
            Me.LinkFourthQueue.ToolTip = "Эксплуатационные платежи"
            Me.LinkFifthQueue.ToolTip = "Иные платежи"
        End If
        ' Each branch bolds its last visible row's label, yet no radio button is checked at this point.
        Me.SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString, FontWeights.Bold)
        Me.SetQueue(LastSelectedRadioButton.Tag.ToString)
    End Sub

    ''' <summary>
    ''' The control only raises events and never closes or hides itself; any reaction to Escape or
    ''' Enter must come from the host's handlers.
    ''' </summary>
    Private Sub MeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            Me.OnClose()
        End If
        If e.Key = System.Windows.Input.Key.Enter Then
            Me.OnRegisterClaim()
        End If
    End Sub

    Private Sub Close_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.OnClose()
    End Sub

    Private Sub RegisterClaim_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.OnRegisterClaim()
    End Sub

    ''' <summary>
    ''' Clears the old bold label before bolding the new one, so exactly one row label stays bold.
    ''' </summary>
    Private Sub SelectQueue(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Not IsNothing(LastSelectedRadioButton) Then
            Me.SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString, FontWeights.Normal)
        End If

        Dim Radio As RadioButton = CType(sender, RadioButton)
        Me.SetBoldOrNormalWeight(Radio.Tag.ToString, FontWeights.Bold)
        Me.SetQueue(Radio.Tag.ToString)
        LastSelectedRadioButton = Radio
        LastSelectedRadioButton.IsChecked = True
    End Sub

    Private Sub RegisterCurrentClaim(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Registers immediately with the clicked link's queue, but leaves the bold label and
        ' LastSelectedRadioButton unchanged.
        Me.SetQueue(CType(sender, System.Windows.Documents.Hyperlink).Tag.ToString)
        Me.OnRegisterClaim()
    End Sub

    Private Sub OnClose()
        RaiseEvent Close()
    End Sub

    Private Sub OnRegisterClaim()
        RaiseEvent RegisterClaim(Me.SelectedQueue)
    End Sub

    Private Sub SetVisibleFifthQ(ByVal value As Visibility)
        Me.RbFifthQueue.Visibility = value
        Me.LinkFifthQueue.Visibility = value
    End Sub

    ''' <summary>
    ''' Only tags containing one of the five number words change the code; any other tag keeps the
    ''' previous value. For example, a tag containing "Fourth" yields 14.
    ''' </summary>
    Private Sub SetQueue(ByVal tag As String)
        If tag.Contains("First") Then
            Me.SelectedQueue = 11
        End If
        If tag.Contains("Second") Then
            Me.SelectedQueue = 12
        End If
        If tag.Contains("Third") Then
            Me.SelectedQueue = 13
        End If
        If tag.Contains("Fourth") Then
            Me.SelectedQueue = 14
        End If
        If tag.Contains("Fifth") Then
            Me.SelectedQueue = 15
        End If
    End Sub

    Private Sub SetBoldOrNormalWeight(ByVal tag As String, ByVal weight As FontWeight)

        ' Searches only direct TextBlock children of the grid, and calls ToString on each Tag, so
        ' each such TextBlock needs a non-null Tag. A missing label is skipped silently.
        Dim label As TextBlock = GridSelectQueue.Children.OfType(Of TextBlock).Where(Function(block) block.Tag.ToString = tag).FirstOrDefault
        If Not IsNothing(label) Then label.FontWeight = weight
    End Sub

#End Region
End Class
End Namespace
