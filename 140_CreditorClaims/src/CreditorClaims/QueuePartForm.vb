Namespace CreditorClaims
''' <summary>
''' The caller reads SelectedPart after OK; it changes only in the constructor or on a radio click.
''' </summary>
Public Class QueuePartForm

    ''' <summary>
    ''' Часть очереди
    ''' </summary>
    Public SelectedPart As Byte = OBVEVO.CreditorRegistry.Models.ЧастьОчереди.НеОбеспеченнаяЗалогом

#Region "Конструктор"

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    ''' <param name="parts">Имеющиеся части очереди(т.е. без текущей). Байтовое представление, указанное в Enum CreditorRegistry</param>
    Public Sub New(ByVal parts As Byte, Optional ByVal Pawn As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Select Case parts
            ' parts is compared as an exact value; any value not listed here leaves every radio
            ' enabled and none checked.
            Case OBVEVO.CreditorRegistry.Models.ЧастьОчереди.ОбеспеченнаяЗалогом
                ' The radio matching parts is enabled only when Pawn is True; with the default
                ' False it cannot be chosen.
                rbPawn.Enabled = Pawn 'Если передали Истину, значит той части, в которой мы сейчас находимся, в форме не будет. Свойство Enabled для радиобатонов передаём тоже ТОЛЬКО тогда, если передали true, т.е. разрешаем выбирать эту часть. Если передали false, запрещаем выбирать эту часть.
                rbNotPawn.Checked = True 'Оба этих радиобатона будут в форме ТОЛЬКО тогда, когда мы в одной из частей находимся. Одна из других будет выбрана, если мы в ней не находимся.
            Case OBVEVO.CreditorRegistry.Models.ЧастьОчереди.НеОбеспеченнаяЗалогом
                rbNotPawn.Enabled = Pawn
                rbPawn.Checked = True
                ' Setting Checked does not raise Click, so SelectedPart is set here to match the
                ' checked radio; in the other cases the default already matches.
                SelectedPart = OBVEVO.CreditorRegistry.Models.ЧастьОчереди.ОбеспеченнаяЗалогом
            ' For the combined value nothing is checked and SelectedPart keeps its unsecured
            ' default.
            Case OBVEVO.CreditorRegistry.Models.ЧастьОчереди.ОбеспеченнаяЗалогом + OBVEVO.CreditorRegistry.Models.ЧастьОчереди.НеОбеспеченнаяЗалогом
            Case OBVEVO.CreditorRegistry.Models.ЧастьОчереди.ШтрафныеСанкции
                rbFine.Enabled = Pawn
                rbNotPawn.Checked = True 'Для определённости выберем Не обеспеченную залогом
        End Select
    End Sub

#End Region

#Region "События"

    ''' <summary>
    ''' Закрыть форму, передав ОК как результат
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        DialogResult = Windows.Forms.DialogResult.OK

        Close()
    End Sub

    Private Sub rbPawn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbPawn.Click
        SelectedPart = OBVEVO.CreditorRegistry.Models.ЧастьОчереди.ОбеспеченнаяЗалогом
    End Sub

    Private Sub rbNotPawn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbNotPawn.Click
        SelectedPart = OBVEVO.CreditorRegistry.Models.ЧастьОчереди.НеОбеспеченнаяЗалогом
    End Sub

    Private Sub rbFine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFine.Click
        SelectedPart = OBVEVO.CreditorRegistry.Models.ЧастьОчереди.ШтрафныеСанкции
    End Sub

#End Region

End Class
End Namespace
