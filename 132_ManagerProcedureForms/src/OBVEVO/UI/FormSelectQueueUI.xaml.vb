' Lets the user pick a claim queue and part, either by checking a radio button or by clicking a
' hyperlink, and reports the choice through the RegisterClaim event as a pair of byte codes. Each
' button and link carries a string tag: its ordinal word (First to Fourth) gives the on-screen
' queue, and its last character gives the part. The combo box chooses among three queue types.
' SetQueueAndPart turns the tag and the type into the codes held in SelectedQueue and
' SelectedPart, which OnRegisterClaim then sends. LastSelectedRadioButton is the shared state that
' the register button, the Enter key and a change of queue type all reuse.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace OBVEVO.UI

Public Class FormSelectQueueUI

    Public Delegate Sub RegisterClaimHandler(ByVal queue As Byte, ByVal part As Byte)

    Public Event Close()
    Public Event RegisterClaim As RegisterClaimHandler

    'Событие о невозможности включения в заявки на реестра требований по соглашению о новации
    Public Event UnableRegisterLiquidationQuotaClaim As Action

    ''' <summary>
    ''' Starting codes, sent if registration happens before SetQueueAndPart runs. They equal what
    ''' SetQueueAndPart yields for either preselected button (third or fourth queue, part 2) under
    ''' the in-register type.
    ''' </summary>
    Private SelectedQueue As Byte = 3
    Private SelectedPart As Byte = 2
    ''' <summary>
    ''' Set only by the builder constructor. It shows the fourth-queue controls and changes the
    ''' in-register and liquidation-quota rules below.
    ''' </summary>
    Private IsBuilder As Boolean
    'Последняя кнопка, на которой фокусировали внимание
    Private LastSelectedRadioButton As RadioButton = Nothing

   
    'Тип очереди/трети, выбираемой пользователем
    Private Enum QueueTypes
        ''' <summary>
        ''' Values 0 to 2 match the combo box item indexes, which SelectedQueueType casts directly.
        ''' </summary>
        RegisterClaims  'В реестре
        OutOfRegister   'Вне реестра
        PriorLiquidationQuota  'Преимущественно получение имущества по соглашению о новации
    End Enum

    
    'Возвращает выбранный тип очереди/трети
    Private ReadOnly Property SelectedQueueType As QueueTypes
        Get
            ' SelectedIndex is -1 while nothing is selected, so reading this property then throws.
            If cmbQueueType.SelectedIndex >= QueueTypes.RegisterClaims AndAlso _
               cmbQueueType.SelectedIndex <= QueueTypes.PriorLiquidationQuota Then
                Return CType(cmbQueueType.SelectedIndex, QueueTypes)
            End If
            Throw New ArgumentException("Неверный тип очереди")
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Me
    End Sub

    ''' <summary>
    ''' For a builder, the fourth queue is shown and its part 2 is preselected; otherwise the third
    ''' queue's part 2 is. Only the label is bolded here, so the queue codes keep their starting
    ''' values.
    ''' </summary>
    Public Sub New(builder As Boolean)
        Me.New()
        IsBuilder = builder
        If IsBuilder Then
            SetVisibleFourthQ(Visibility.Visible)
            LastSelectedRadioButton = RbFourthQPart2
        Else
            SetVisibleFourthQ(Visibility.Collapsed)
            LastSelectedRadioButton = RbThirdQPart2
        End If
        SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString(), FontWeights.Bold)
    End Sub

    Private Sub MeKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            OnClose()
        End If
        If e.Key = Key.Return AndAlso BtnRegister.IsEnabled Then
            RegisterClaim_OnBtnClick(sender, e)
        End If
    End Sub

    Private Sub Close_Click(sender As Object, e As RoutedEventArgs)
        OnClose()
    End Sub

    ''' <summary>
    ''' Checks the remembered button's tag against the liquidation-quota rule before raising
    ''' RegisterClaim with the codes already stored. If no button has been remembered, the check is
    ''' skipped.
    ''' </summary>
    Private Sub RegisterClaim_OnBtnClick(sender As Object, e As RoutedEventArgs)
        If (LastSelectedRadioButton IsNot Nothing) Then
            Dim tag As String = LastSelectedRadioButton.Tag
            If Not CheckRegisterClaimIsEnabledByTag(tag) Then
                RaiseUnableRegisterLiquidationQuotaClaim()
                Return
            End If
        End If
        OnRegisterClaim()
    End Sub

    ''' <summary>
    ''' Moves the bold label from the previous button to this one, stores this button's codes, and
    ''' remembers it for Enter and for type changes.
    ''' </summary>
    Private Sub SelectQueue(sender As Object, e As RoutedEventArgs)
        If Not IsNothing(LastSelectedRadioButton) Then
            SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString(), FontWeights.Normal)
        End If

        Dim rb = DirectCast(sender, RadioButton)

        SetBoldOrNormalWeight(rb.Tag.ToString(), FontWeights.Bold)
        SetQueueAndPart(rb.Tag.ToString())

        LastSelectedRadioButton = rb
        LastSelectedRadioButton.IsChecked = True
    End Sub

    ''' <summary>
    ''' A link registers its own tag at once, without changing the remembered button or the bold
    ''' label.
    ''' </summary>
    Private Sub RegisterClaim_OnLinkClick(sender As Object, e As RoutedEventArgs)
        Dim tag As String = DirectCast(sender, Documents.Hyperlink).Tag.ToString()
        If Not CheckRegisterClaimIsEnabledByTag(tag) Then
            RaiseUnableRegisterLiquidationQuotaClaim()
            Return
        End If
        SetQueueAndPart(tag)
        OnRegisterClaim()
    End Sub

    Private Sub OnClose()
        RaiseEvent Close()
    End Sub

    Private Sub OnRegisterClaim()
        RaiseEvent RegisterClaim(SelectedQueue, SelectedPart)
    End Sub

    Private Sub RaiseUnableRegisterLiquidationQuotaClaim()
        ' The event is raised only when a handler is attached.
        If (UnableRegisterLiquidationQuotaClaimEvent IsNot Nothing) Then
            RaiseEvent UnableRegisterLiquidationQuotaClaim()
        End If
    End Sub

    Private Sub SetVisibleFourthQ(visible As Visibility)
        LblFourthQueue.Visibility = visible
        LblFouthQMain.Visibility = visible
        RbFourthQPart1.Visibility = visible
        RbFourthQPart2.Visibility = visible
        RbFourthQPercent.Visibility = visible
        RbFourthQPenalties.Visibility = visible
        LinkFourthQPart1.Visibility = visible
        LinkFourthQPart2.Visibility = visible
        LinkFourthQPercent.Visibility = visible
        LinkFourthQPenalties.Visibility = visible
    End Sub

    ''' <summary>
    ''' Example: a tag containing "Second" and ending in "3" under the out-of-register type gives
    ''' part 3 and queue 42. Under the in-register type, a builder's third queue gives 10 and its
    ''' fourth gives 3, while a non-builder's third gives 3.
    ''' </summary>
    Private Sub SetQueueAndPart(tag As String)

        SelectedPart = GetPartByTag(tag)
        Dim uiQueue As Integer = GetUIQueueByTag(tag)

        Select Case SelectedQueueType
            Case QueueTypes.RegisterClaims
                If uiQueue = 3 Then
                    'Очередь с участием залогов и неустоек
                    SelectedQueue = IIf(IsBuilder, 10, 3)
                ElseIf uiQueue = 4 AndAlso IsBuilder Then
                    'Очередь по соглашению о новации
                    SelectedQueue = 3
                Else
                    SelectedQueue = uiQueue
                End If
            Case QueueTypes.OutOfRegister
                ' On-screen queues 1 to 4 map to 41 to 44.
                SelectedQueue = 40 + uiQueue
            Case QueueTypes.PriorLiquidationQuota
                ' Every on-screen queue gives 50 here; only the part differs.
                SelectedQueue = 50
        End Select
    End Sub

    ''' <summary>
    ''' Words are tested in the order First, Second, Third, Fourth, so the first match wins; a tag
    ''' with none of them throws.
    ''' </summary>
    Private Function GetUIQueueByTag(tag As String) As Integer
        If tag.Contains("First") Then
            Return 1
        ElseIf tag.Contains("Second") Then
            Return 2
        ElseIf tag.Contains("Third") Then
            Return 3
        ElseIf tag.Contains("Fourth") Then
            Return 4
        Else
            Throw New ArgumentException("Неверный тег")
        End If
    End Function

    ''' <summary>
    ''' Only the last character counts: "2", "3" and "4" give that part, and anything else gives 1.
    ''' </summary>
    Private Function GetPartByTag(tag As String) As Integer
        Select Case tag.Last()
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

    ''' <summary>
    ''' Only the liquidation-quota type is restricted: queues 1 and 2 are always refused, and queue
    ''' 3 is refused for a builder.
    ''' </summary>
    Private Function CheckRegisterClaimIsEnabledByTag(tag As String) As Boolean
        If SelectedQueueType = QueueTypes.PriorLiquidationQuota Then
            Dim uiQueue As Integer = GetUIQueueByTag(tag)
            If uiQueue = 1 OrElse uiQueue = 2 OrElse (IsBuilder AndAlso uiQueue = 3) Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Takes the first TextBlock directly inside GridSelectQueue whose tag string equals the given
    ''' tag; if none matches, nothing changes.
    ''' </summary>
    Private Sub SetBoldOrNormalWeight(tag As String, weight As FontWeight)
        Dim txtBlock = (From block In GridSelectQueue.Children.OfType(Of TextBlock)() _
                        Where block.Tag.ToString() = tag).FirstOrDefault()

        If Not IsNothing(txtBlock) Then
            txtBlock.FontWeight = weight
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the codes from the remembered button so they follow the new type.
    ''' </summary>
    Private Sub cmbQueueType_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles cmbQueueType.SelectionChanged
        If LastSelectedRadioButton IsNot Nothing Then
            SetQueueAndPart(LastSelectedRadioButton.Tag.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Puts keyboard focus on the preselected button once the control is shown.
    ''' </summary>
    Private Sub SelectQueueControl_Loaded(sender As Object, e As RoutedEventArgs) Handles SelectQueueControl.Loaded
        If LastSelectedRadioButton IsNot Nothing Then
            LastSelectedRadioButton.Focus()
        End If
    End Sub

End Class
End Namespace
