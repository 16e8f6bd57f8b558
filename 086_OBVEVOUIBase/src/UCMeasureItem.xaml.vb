' Builds the display state for one measure row from a MeasureInfo object and keeps the row's WPF
' layout heights in step with its rendered text. Init copies and normalises the measure's fields
' into bindable properties and derives the mail flags, so it must run before the view reads them.
' Button, hyperlink and double-click handlers raise Shared events carrying the value from the
' sender's Tag, and the edit, delete and mail actions are left to whatever subscribes at class
' level. SetSize runs after the first content render and whenever either text block resizes,
' recomputing grid heights and the result grid's top margin from measured text.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UCMeasureItem

    Public Property MeasureDate As String
    Public Property MeasureType As String
    Public Property MeasureText As String
    Public Property MeasureResult As String
    Public Property MeasureNumber As Integer
    Public Property IndexNumber As String

    Public Property IsMail As Boolean
    Public Property IsNotMail As Boolean
    Public Property IsMailWithReply As Boolean
    Public Property IsMailWithoutReply As Boolean
    Public Property IsEmptyRecipient As Boolean

    ' INCOMING MAIL MEASURE
    Public Property MailOutInfo As String
    Public Property MailOutID As Guid?
    Public Property MailOutRecipient As String
    Public Property MailOutRecipientTooltip As String

    ''' <summary>
    ''' Filled only for a mail measure with a non-empty result; otherwise it stays Nothing.
    ''' </summary>
    Public Property MailInData As List(Of UCMeasureMailIn)
    ''' <summary>
    ''' Shared, so every row writes the same slot and it holds the measure from the most recent Init
    ''' call.
    ''' </summary>
    Public Shared Property MeasureItem As OBVEVO.Domain.Procedures.MeasureInfo

    ''' <summary>
    ''' Shared events: one handler added on the class receives events from every row, identified
    ''' only by the argument taken from the sender's Tag.
    ''' </summary>
    Public Shared Event EditMeasureEvent(itemIndex As Integer)
    Public Shared Event DeleteMeasureEvent(itemIndex As Integer)
    Public Shared Event OpenMailOutPropsEvent(mailID As Guid)
    Public Shared Event OpenNewMailInFormEvent(mailOutID As Guid)

#Region "Initialization"
    Public Sub Init(measure As OBVEVO.Domain.Procedures.MeasureInfo)
        MeasureItem = measure

        ' Both a missing date and the minimum date value show as an empty string rather than as a
        ' printed date.
        If measure.ДатаПринятойМеры IsNot Nothing AndAlso
           measure.ДатаПринятойМеры > Date.MinValue Then
            MeasureDate = measure.ДатаПринятойМеры.Value.ToShortDateString()
        Else
            MeasureDate = String.Empty
        End If
        MeasureType = measure.ВидМеры
        MeasureText = If(
                       String.IsNullOrEmpty(measure.ПринятаяМера),
                       String.Empty,
                       measure.ПринятаяМера.Trim())
        MeasureResult = IIf(
                        String.IsNullOrEmpty(measure.Результат),
                        String.Empty,
                        measure.Результат)
        MeasureNumber = measure.Номер
        IsMail = measure.ИзДелопроизводства
        IsNotMail = Not IsMail

        ' INCOMING MAIL MEASURE
        MailOutInfo = IIf(
                        String.IsNullOrEmpty(measure.ДанныеОбИсходящем),
                        String.Empty,
                        measure.ДанныеОбИсходящем)
        ' Without an ID, MailOutID keeps its previous value, which is Nothing on a fresh control.
        If measure.IDИсходящего.HasValue Then
            MailOutID = measure.IDИсходящего.Value
        End If
        ' An empty or missing recipient name is replaced by a fixed placeholder text, and
        ' IsEmptyRecipient records that case.
        IsEmptyRecipient = String.IsNullOrEmpty(measure.НаименованиеПолучателя)
        MailOutRecipient = IIf(
                        IsEmptyRecipient,
                        "Получатель не указан",
                        measure.НаименованиеПолучателя)

        ' A mail measure with no result gets a fixed placeholder result and the without-reply
        ' flag; with a result it gets the with-reply flag instead, so a fresh control has at most
        ' one set, and non-mail measures set neither.
        If (IsMail AndAlso String.IsNullOrEmpty(measure.Результат)) Then
            MeasureResult = "Ответ на запрос не зарегистрирован"
            IsMailWithoutReply = True
        End If

        If (IsMail AndAlso
            Not String.IsNullOrEmpty(measure.Результат)) Then
            IsMailWithReply = True
            MailInData = New List(Of UCMeasureMailIn)

            If measure.Входящие.Count > 0 Then
                Dim i As Integer = 1
                ' Each reply becomes its own UCMeasureMailIn control, initialised before it is
                ' added, in the order of the source collection.
                For Each mailIn As OBVEVO.Domain.Procedures.MeasureMailReply In measure.Входящие
                    ' Control Initialization and Events Handling
                    Dim newMailInControl As New UCMeasureMailIn
                    newMailInControl.Init(mailIn)

                    i = i + 1
                    MailInData.Add(newMailInControl)
                Next
            End If
        End If
    End Sub
#End Region

#Region "UI Events Handlers"
    Private Sub EditMeasureBtn_Click(sender As Object, e As RoutedEventArgs)
        ' The button's Tag must convert to Integer; that value is the index handed to subscribers.
        RaiseEvent EditMeasureEvent(CInt(CType(sender, Button).Tag))
    End Sub
    Private Sub DeleteMeasureBtn_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent DeleteMeasureEvent(CInt(CType(sender, Button).Tag))
    End Sub

    ' INCOMING MAIL MEASURE
    Private Sub LinkOpenMailOutProps_Click(sender As Object, e As RoutedEventArgs)
        ' The hyperlink's Tag is passed to a Guid parameter, so it must hold a Guid.
        RaiseEvent OpenMailOutPropsEvent(CType(sender, Documents.Hyperlink).Tag)
    End Sub
    Private Sub LinkOpenNewMailInForm_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent OpenNewMailInFormEvent(CType(sender, Documents.Hyperlink).Tag)
    End Sub


    Private Sub MeasureItem_Loaded(sender As Object, e As RoutedEventArgs)
        ' SetSize relies on ActualHeight values, so the first sizing waits for the hosting
        ' window's ContentRendered.
        AddHandler PresentationSource.FromVisual(sender).ContentRendered,
            AddressOf UCMeasureItem_ContentRendered
    End Sub

    Private Sub UCMeasureItem_ContentRendered(sender As Object, e As EventArgs)
        If (LinkMailIn.Visibility = Visibility.Visible) Then
            LblMeasureResult.FontStyle = FontStyles.Italic
        End If

        SetSize()
        ' The handler removes itself, so it runs once per subscription made in Loaded.
        RemoveHandler CType(sender, PresentationSource).ContentRendered,
            AddressOf UCMeasureItem_ContentRendered
    End Sub

    Private Sub TxtMeasureText_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        SetSize()
    End Sub

    Private Sub TxtMeasureResult_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        SetSize()
    End Sub


    Private Sub SetSize()
        ' Actual Text Height
        LblMeasureText.Height = TxtMeasureText.ActualHeight +
                                    LblMeasureText.Padding.Top +
                                    LblMeasureText.Padding.Bottom
        ' Extra height is how far the label exceeds its MinHeight; e.g. text 40 plus padding 5 and
        ' 5 gives a label of 50, minus MinHeight 30 gives 20, so a grid with MinHeight 60 becomes
        ' 80.
        Dim textDesiredHeight As Double = LblMeasureText.Height - LblMeasureText.MinHeight
        GridMeasureText.Height = GridMeasureText.MinHeight + textDesiredHeight

        ' Update GridMeasureResult Margin-Top
        GridMeasureResult.Margin = New Thickness(
                                       GridMeasureResult.Margin.Left,
                                       GridMeasureText.Margin.Top + GridMeasureText.Height,
                                       GridMeasureResult.Margin.Right,
                                       GridMeasureResult.Margin.Bottom)


        ' Actual Result Height
        LblMeasureResult.Height = TxtMeasureResult.ActualHeight +
                                    LblMeasureResult.Padding.Top +
                                    LblMeasureResult.Padding.Bottom
        Dim resultDesiredHeight As Double = LblMeasureResult.Height - LblMeasureResult.MinHeight
        GridMeasureResult.Height = GridMeasureResult.MinHeight + resultDesiredHeight

        ' The outer grid grows by both extra heights, e.g. MinHeight 120 plus 20 and 10 gives 150.
        MeasureGrid.Height = MeasureGrid.MinHeight + textDesiredHeight + resultDesiredHeight

        ' INCOMING MAIL MEASURE
        If (GridMailOut.Visibility = Visibility.Visible) Then
            ' The mail-out block is added after the result margin was computed, so that margin
            ' excludes it.
            GridMailOut.Height = GridMailOut.MinHeight
            GridMeasureText.Height += GridMailOut.Height

            MeasureGrid.Height += GridMailOut.Height
        End If

        ' OUTCOMING REPLY TO MAIL MEASURE
        If (GridMailIn.Visibility = Visibility.Visible) Then
            ' The mail-in grid takes the rendered height of its reply list, which then extends
            ' both the result grid and the outer grid.
            GridMailIn.Height = LbMeasureMailInList.ActualHeight

            GridMeasureResult.Height += GridMailIn.Height
            MeasureGrid.Height += GridMailIn.Height
        End If
    End Sub
#End Region

#Region "Result Mouse Events"

    Private Sub MeasureGrid_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If e.LeftButton = MouseButtonState.Pressed Then
            ' Only a left-button double click raises the edit event, using the grid's Tag as the
            ' index.
            If e.ClickCount = 2 Then
                RaiseEvent EditMeasureEvent(CType(sender, Grid).Tag)
            End If
        End If
    End Sub

#End Region

End Class
