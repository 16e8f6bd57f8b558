' Lists the given creditor claims in a list box and returns the one the user confirms with OK
' through SelectedClaim. Form_Load adds one item per claim in list order, so a list box index is
' also an index into claims. The list box handlers keep selectedIndex in step with the selection,
' and btnOk_Click checks it before use. Double-clicking a claim opens it in CreditorClaimForm2 or
' CreditorClaimForm, chosen by the constructor flag.
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class MainClaimSelectionForm
    Public SelectedClaim As CreditorClaimRow
    Private claims As List(Of CreditorClaimRow) = New List(Of CreditorClaimRow)
    Private contextId As Guid
    Private selectedIndex As Integer
    ''' <summary>
    ''' Decides which detail form a double-click opens.
    ''' </summary>
    Private useClaimForm2 As Boolean

    Public Sub New(ByVal claimList As List(Of CreditorClaimRow), ByVal contextGuid As Guid, ByVal useSecondForm As Boolean)
        ' Этот вызов является обязательным для конструктора форм Windows Forms
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent()
        claims = claimList
        contextId = contextGuid
        useClaimForm2 = useSecondForm

        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Catches no selection (-1) and an empty claim list, where selectedIndex keeps its default
        ' 0 and 0 >= Count exits with no result set.
        If (selectedIndex < 0 OrElse selectedIndex >= claims.Count) Then Exit Sub
        DialogResult = System.Windows.Forms.DialogResult.OK
        SelectedClaim = claims(selectedIndex)
        Close()
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each claim As CreditorClaimRow In claims
            ' если исключена, то следует вывести об этом строку
            Dim itemText As String
            If (claim.Isnumber_lineNull) Then
                itemText = claim._name
            Else
                ' For example, number_line 3 and name "Заём" give "3; Заём".
                itemText = claim.number_line.ToString & "; " & claim._name
            End If
            ' A set exclude_date always adds " (исключено)", whatever include says; only a claim
            ' with no exclude_date and include False gets " (не включено)".
            If (claim.Isexclude_dateNull) Then
                If (Not (claim.include)) Then
                    itemText = itemText & " (не включено)"
                End If
            Else
                itemText = itemText & " (исключено)"
            End If
            lstClaimItems.Items.Add(itemText)
        Next
        ' Setting the index raises SelectedIndexChanged, so selectedIndex starts at the first
        ' claim.
        If (lstClaimItems.Items.Count > 0) Then lstClaimItems.SelectedIndex = 0
    End Sub

    Private Sub lstClaimItems_MouseDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstClaimItems.MouseDoubleClick
        selectedIndex = lstClaimItems.SelectedIndex
        If (selectedIndex > -1) Then
            Dim claim As CreditorClaimRow = claims(selectedIndex)
            Dim text As String = String.Empty

            If (Not (claim.Isnumber_lineNull)) Then
                text = claim.number_line.ToString
            End If

            If (useClaimForm2) Then
                Dim claimForm2 As New CreditorClaimForm2(claim.claim_id, contextId, False, False, True)
                claimForm2.ShowDialog()
            Else
                Dim claimForm As New CreditorClaimForm(claim.claim_id, contextId, False, False, True, Nothing)
                claimForm.ShowDialog()
            End If
        End If
    End Sub

    Private Sub lstClaimItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstClaimItems.SelectedIndexChanged
        selectedIndex = lstClaimItems.SelectedIndex
    End Sub
End Class
End Namespace
