' Lets the user copy balance data between periods of the dataset passed in with a source row
' index. A period is a pair of adjacent rows. Load fills the combo box with every such pair and
' shows the source period. The copy button then passes start or end row indexes, chosen by radio
' buttons, to CopyRows.
Imports OBVEVO.Data.FInanalizDataNbDS
Imports OBVEVO.Data.BO.FA.FinanalizDataBO

Namespace App.Balance
Public Class PeriodCopyForm

    Private _dataset As OBVEVO.Data.FInanalizDataNbDS
    Private _index As Integer
    ''' <summary>
    ''' Maps each combo item position to the index of that period's second row, so item 0 maps to 1.
    ''' </summary>
    Private _htbPeriods As New Hashtable

    Public Sub New()
        InitializeComponent()
        ' GoogleAnalytics
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    Public Sub New(ByVal FATable As OBVEVO.Data.FInanalizDataNbDS, ByVal index As Integer)
        Me.New()
        _dataset = FATable
        _index = index
    End Sub

    Private Sub PeriodCopyForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        FillPeriods()

        If comboPeriod.SelectedIndex = -1 Then
            comboPeriod.SelectedIndex = 0
        End If
    End Sub

    Private Function GetRowFormatedDate(ByVal rowBegin As FinanalizDataNbRow, ByVal rowEnd As FinanalizDataNbRow) As String

        Return rowBegin.date_pick.ToString("d") & " — " & rowEnd.date_pick.ToString("d")

    End Function

    Private Sub FillPeriods()
        Dim i As Integer      'Счетчик доступных периодов

        _htbPeriods.Clear()
        With _dataset.FinanalizDataNb
            ' Needs rows _index and _index + 1 to exist, since they bound the source period.
            txtPeriodFrom.Text = GetRowFormatedDate(.Item(_index), .Item(_index + 1))

            For i = 1 To .Count - 1
                comboPeriod.Items.Add(GetRowFormatedDate(.Item(i - 1), .Item(i)))
                _htbPeriods.Add(comboPeriod.Items.Count - 1, i)
            Next
        End With
    End Sub

    Private Sub btnAccept_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCopy.Click
        Dim periodTo As Integer = _htbPeriods(comboPeriod.SelectedIndex)
        ' periodFrom is the source's start or end row; periodTo2 is likewise the target's start
        ' row (periodTo - 1) or end row.
        Dim periodFrom As Integer = IIf(rbtFromBegin.Checked, _index, _index + 1)
        Dim periodTo2 As Integer = IIf(rbtToBegin.Checked, periodTo - 1, periodTo)

        CopyRows(_dataset, periodFrom, periodTo2)
    End Sub

    Private Sub comboPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboPeriod.SelectedIndexChanged
        ' Copying is disabled when the chosen period's end row equals the source's end row, _index
        ' + 1, meaning both are the same period.
        btnCopy.Enabled = Not (_index + 1 = _htbPeriods(comboPeriod.SelectedIndex))
    End Sub

End Class
End Namespace
