' Lets the user pick an inner row of the FinanalizDataNb table by its date and hand it to
' FinanalizDataBO.InterpolateRowData. The combo box lists only rows that have a row before and
' after them, so combo index k stands for table row k+1. ChangeItem shows the dates of the rows on
' either side, data(k) and data(k+2), and it runs again on each selection change.
Imports OBVEVO.Data.BO.FA
Imports OBVEVO.Data
Imports OBVEVO.Analytics

Imports OBVEVO.Common.UI.WinForms
Namespace CreditorClaims
Public Class DateInterpolateForm


    Public Sub New()
        MyBase.New()

        'Initialisations InitializeComponent
        InitializeComponent()

        'Google Analytics Отправляем название посещенной страницы
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Table whose rows fill the combo box and are passed on for interpolation; every method first
    ''' checks it through IsValid.
    ''' </summary>
    Private sourceData As OBVEVO.Data.FInanalizDataNbDS


    Public Sub New(ByVal table As OBVEVO.Data.FInanalizDataNbDS)
        ' Chaining to New runs InitializeComponent and sends the screen name before the table is
        ' stored.
        Me.New()
        Me.sourceData = table
    End Sub

#Region "Event Handlers"
    Private Sub FormNewProcess_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeControls()
        ' Picks the first entry when nothing is selected, so ChangeItem reads rows 0 and 2 instead
        ' of using index -1.
        If comboDate.SelectedIndex = -1 AndAlso comboDate.Items.Count > 0 Then comboDate.SelectedIndex = 0
        ChangeItem()
    End Sub


#End Region

#Region "Augmented"
    ' Проверка на возможность выполнения
    Private Function IsValid() As Boolean
        ' Если больше или равно трем, то можно выполнять действия
        Return sourceData.FinanalizDataNb.Count >= 3
    End Function

    ' Настройка элементов
    Private Sub InitializeControls()
        Dim data As FInanalizDataNbDS.FinanalizDataNbDataTable
        Dim i As Integer

        If IsValid() = False Then Exit Sub

        data = sourceData.FinanalizDataNb

        ' Skips the first and last rows, because each of them lacks a neighbour on one side.
        For i = 1 To data.Count - 2
            comboDate.Items.Add(data(i).date_pick.ToString("d"))
        Next i
    End Sub

    ' Обновление данные в текстовых полях
    Private Sub ChangeItem()
        Dim data As FInanalizDataNbDS.FinanalizDataNbDataTable

        If IsValid() = False Then Exit Sub

        data = sourceData.FinanalizDataNb
        ' With 5 rows the combo box lists rows 1 to 3; choosing combo index 1 (row 2) shows row 1
        ' as From and row 3 as To.
        txtDateFrom.Text = data(comboDate.SelectedIndex).date_pick.ToString("d")
        txtDateTo.Text = data(comboDate.SelectedIndex + 2).date_pick.ToString("d")
    End Sub

    ' Выполнить 
    Private Sub InterpolateButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInterpolate.Click
        If IsValid() = False Then Exit Sub
        ' Adds 1 so the row passed on is the one whose date is shown in the combo box.
        FinanalizDataBO.InterpolateRowData(sourceData, comboDate.SelectedIndex + 1)
    End Sub

    ' Обновляем позиции 
    Private Sub comboDate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboDate.SelectedIndexChanged
        ChangeItem()
    End Sub
#End Region
End Class
End Namespace
