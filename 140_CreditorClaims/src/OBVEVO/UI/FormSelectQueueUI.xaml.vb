Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input

Namespace OBVEVO.UI
''' <summary>
''' Interaction logic for FormSelectQueueUI.xaml
''' </summary>
Partial Public Class FormSelectQueueUI
    Inherits UserControl

    Private Enum QueueTypes                                             'ENG: Queue types in ComboBox
        RegisterClaims = 0                                              'ENG: Queue selection in register claims
        OutOfRegister = 1                                               'ENG: Queue selection for out of register claims
        PriorLiquidationQuota = 2                                       'ENG: Queue selection for claims that wish to be registered in prior liquidation quota
    End Enum

    ''' <summary>
    ''' Byte is enough because the largest queue code produced is 50.
    ''' </summary>
    Public Delegate Sub RegisterClaimHandler(ByVal queue As Byte, ByVal part As Byte)

    ''' <summary>
    ''' These defaults match the preselected third queue, part 2, in the register (queue 3, part 2).
    ''' The builder's preselected fourth queue, part 2, also maps to queue 3, part 2.
    ''' </summary>
    Private SelectedQueue As Byte = 3                                   'ENG: Selected queue
    Private SelectedPart As Byte = 2                                    'ENG: Selected part in queue

    Private IsBuilder As Boolean                                        'ENG: If user is builder
    Private LastSelectedRadioButton As RadioButton = Nothing            'ENG: Last selected radio button

    Private ReadOnly Property SelectedQueueType As QueueTypes                   'ENG: Selected queue type
        Get
            'ENG: Check for valid value
            If cmbQueueType.SelectedIndex >= 0 AndAlso cmbQueueType.SelectedIndex <= 2 Then
                'ENG: Convert integer to enum
                Return CType(cmbQueueType.SelectedIndex, QueueTypes)
            End If
            ' SelectedIndex is -1 when nothing is selected, so that case throws here too.
            Throw New ArgumentException("Неверный тип очереди")                         'ENG: If not valid then throw exception
        End Get
    End Property

    Public Event Close()                                                        'ENG: Close event
    Public Event RegisterClaim As RegisterClaimHandler                          'ENG: Register claim event
    Public Event UnableRegisterLiquidationQuotaClaim As Action               'ENG: Unable to register liquidation quota claim event

    ''' <summary>
    '''     Конструктор для всех типов пользователей, кроме конструкторов
    ''' </summary>
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me

    End Sub

    ''' <summary>
    '''     Конструктор только для конструкторов
    ''' </summary>
    ''' <param name="builder">Признак пользователя-застройщика</param>
    Sub New(ByVal builder As Boolean)
        ' Me.New runs InitializeComponent first, so the named controls exist before they are used
        ' below.
        Me.New()
        IsBuilder = builder
        'ENG: Make fourth queue visible if user is builder
        If IsBuilder Then
            SetVisibleFourthQ(Visibility.Visible)
            'ENG: Select last radio button
            LastSelectedRadioButton = RbFourthQPart2
        Else
            SetVisibleFourthQ(Visibility.Collapsed)
            LastSelectedRadioButton = RbThirdQPart2
        End If
        ' Bolding finds the TextBlock by Tag, so each row's TextBlock must share its RadioButton's
        ' Tag.
        SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString, FontWeights.Bold)
    End Sub

    ''' <summary>
    '''     Обработка нажатия на клавишу
    ''' </summary>
    Private Sub MeKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            OnClose()
        End If
        If e.Key = Key.Return AndAlso BtnRegister.IsEnabled Then
            RegisterClaim_OnBtnClick(sender, e)
        End If
    End Sub

    ''' <summary>
    '''     Закрыть
    ''' </summary>
    Private Sub Close_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        OnClose()
    End Sub

    ''' <summary>
    '''     Поместить в очередь
    ''' </summary>
    Private Sub RegisterClaim_OnBtnClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'ENG: If a radio button is selected
        If LastSelectedRadioButton IsNot Nothing Then
            Dim RadioButtonTag = CStr(LastSelectedRadioButton.Tag)

            'ENG: Register claim is possible?
            If Not CheckRegisterClaimIsEnabledByTag(RadioButtonTag) Then
                RaiseUnableRegisterLiquidationQuotaClaim()
                Exit Sub
            End If
        End If

        OnRegisterClaim()
    End Sub

    ''' <summary>
    '''     Выбор очереди
    ''' </summary>
    Private Sub SelectQueue(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'ENG: Uncheck last selected radio button
        If Not IsNothing(LastSelectedRadioButton) Then
            SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString(), FontWeights.Normal)
        End If

        Dim radioButton As RadioButton = CType(sender, RadioButton)

        SetBoldOrNormalWeight(radioButton.Tag.ToString(), FontWeights.Bold)

        'ENG: Set selected queue
        SetQueueAndPart(radioButton.Tag.ToString())

        'ENG: Save the last selection
        LastSelectedRadioButton = radioButton

        'ENG: Check selected radio button
        LastSelectedRadioButton.IsChecked = True
    End Sub

    Private Sub RegisterClaim_OnLinkClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim hyperlink = CType(sender, Hyperlink)
        Dim TagValue = hyperlink.Tag.ToString()

        'ENG: Register claim is possible?
        If Not CheckRegisterClaimIsEnabledByTag(TagValue) Then
            RaiseUnableRegisterLiquidationQuotaClaim()
            Exit Sub
        End If

        ' A link click registers its own row but leaves the radio selection and bolding as they
        ' were.
        SetQueueAndPart(TagValue)

        OnRegisterClaim()
    End Sub

    ''' <summary>
    '''     Обработка события закрытия
    ''' </summary>
    Private Sub OnClose()
        RaiseEvent Close()
    End Sub

    Private Sub OnRegisterClaim()
        RaiseEvent RegisterClaim(SelectedQueue, SelectedPart)
    End Sub

    ''' <summary>
    '''     Обработка события недоступности регистрации в ликвидационной квоте
    ''' </summary>
    Private Sub RaiseUnableRegisterLiquidationQuotaClaim()
        If UnableRegisterLiquidationQuotaClaimEvent Is Nothing Then Exit Sub
        RaiseEvent UnableRegisterLiquidationQuotaClaim()
    End Sub

    ''' <summary>
    '''     Сделать 4 очередь видимой
    ''' </summary>
    Private Sub SetVisibleFourthQ(ByVal value As Visibility)
        LblFourthQueue.Visibility = value
        LblFouthQMain.Visibility = value
        RbFourthQPart1.Visibility = value
        RbFourthQPart2.Visibility = value
        RbFourthQPercent.Visibility = value
        RbFourthQPenalties.Visibility = value

        LinkFourthQPart1.Visibility = value
        LinkFourthQPart2.Visibility = value
        LinkFourthQPercent.Visibility = value
        LinkFourthQPenalties.Visibility = value
    End Sub

    Private Sub SetQueueAndPart(ByVal Tag As String)
        'ENG: Get and set part
        SelectedPart = CByte(GetPartByTag(Tag))

        Dim UIQueue As Integer = GetUIQueueByTag(Tag)

        'ENG: Queue selection in control slightly different with queues: для конструктора Q1=10, для пользователей Q1=3; Q2=40 etc; Q5=50
        Select Case SelectedQueueType
            Case QueueTypes.RegisterClaims
                If UIQueue = 3 Then
                    SelectedQueue = CByte(IIf(IsBuilder, 10, 3))
                ElseIf UIQueue = 4 AndAlso IsBuilder Then
                    SelectedQueue = 3
                Else
                    SelectedQueue = CByte(UIQueue)
                End If
            Case QueueTypes.OutOfRegister               'ENG: Queue selection for out of register claims
                SelectedQueue = CByte(40 + UIQueue)
            Case QueueTypes.PriorLiquidationQuota                       'ENG: Queue selection for claims that wish to be registered in prior liquidation quota
                SelectedQueue = 50
        End Select
    End Sub

    Private Function GetUIQueueByTag(ByVal Tag As String) As Integer
        If Tag.Contains("First") Then
            Return 1
        End If
        If Tag.Contains("Second") Then
            Return 2
        End If
        If Tag.Contains("Third") Then
            Return 3
        End If
        If Tag.Contains("Fourth") Then
            Return 4
        End If
        ' Any tag naming no queue throws, so new rows need one of these four words in their Tag.
        Throw New ArgumentException("Неверный тег")
    End Function

    Private Function GetPartByTag(ByVal Tag As String) As Integer
        Select Case Tag.Last()
            Case "2"c
                Return 2
            Case "3"c
                Return 3
            Case "4"c
                Return 4
            Case Else
                Return 1
        End Select
    End Function

    Private Function CheckRegisterClaimIsEnabledByTag(ByVal Tag As String) As Boolean
        If SelectedQueueType = QueueTypes.PriorLiquidationQuota Then
            Dim UIQueue As Integer = GetUIQueueByTag(Tag)

            ' In the liquidation quota the first and second queues are refused, and for builders
            ' the third queue too.
            If UIQueue = 1 OrElse UIQueue = 2 OrElse (IsBuilder AndAlso UIQueue = 3) Then
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub SetBoldOrNormalWeight(ByVal TagText As String, ByVal Weight As FontWeight)
        ' Every TextBlock directly in the grid must carry a Tag, because its Tag is read without a
        ' null test.
        Dim TextBlock = (From Temp In GridSelectQueue.Children.OfType(Of TextBlock)()
                         Where Temp.Tag.ToString() = TagText).FirstOrDefault

        If Not IsNothing(TextBlock) Then
            TextBlock.FontWeight = Weight
        End If
    End Sub

    ''' <summary>
    ''' Changing the claim type recomputes the queue code from the current row, so the code matches
    ''' the new type.
    ''' </summary>
    Private Sub cmbQueueType_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles cmbQueueType.SelectionChanged
        If LastSelectedRadioButton Is Nothing Then Exit Sub

        SetQueueAndPart(LastSelectedRadioButton.Tag.ToString())
    End Sub

    ''' <summary>
    ''' Focusing the preselected radio button fires SelectQueue through GotFocus. That checks the
    ''' button and sets the queue from its tag.
    ''' </summary>
    Private Sub SelectQueueControl_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles SelectQueueControl.Loaded
        If LastSelectedRadioButton Is Nothing Then Exit Sub

        LastSelectedRadioButton.Focus()
    End Sub
End Class
End Namespace
