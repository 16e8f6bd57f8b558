' Shows the given creditor claims in a list box and returns the one the user confirms. The
' constructor stores the list, and Load adds one label per claim in list order, so list box
' positions match list positions. Selection changes keep _selectedIndex current. OK copies that
' claim to _selectedClaim and closes with an OK result. A double-click opens a modal form for the
' clicked claim.
Imports OBVEVO.Analytics
Imports OBVEVO.Data.CreditorRegistryDS

Namespace ManagerProcedureForms
Public Class MainClaimSelectionForm

    ''' <summary>
    ''' Set only by the OK handler, so it stays Nothing if the dialog closes any other way.
    ''' </summary>
    Public _selectedClaim As CreditorClaimRow

    Dim _claimList As New List(Of CreditorClaimRow)
    Dim _selectedClaimId As Guid

    ''' <summary>
    ''' Starts at 0 and follows the list box selection; it indexes _claimList directly.
    ''' </summary>
    Private _selectedIndex As Integer
    Private _showProperties As Boolean

    Sub New(
            claims As List(Of CreditorClaimRow),
            selectedClaimId As Guid,
            showProperties As Boolean
        )
        InitializeComponent()

        _claimList = claims
        _selectedClaimId = selectedClaimId
        _showProperties = showProperties

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' With an empty list, 0 >= 0 returns here, so OK does nothing.
        If _selectedIndex < 0 OrElse _selectedIndex >= _claimList.Count Then
            Return
        End If
        _selectedClaim = _claimList(_selectedIndex)
        Me.DialogResult = Global.System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lstClaimList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim reestrNumber As String

        For Each claim As CreditorClaimRow In _claimList
            If claim.Isnumber_lineNull Then
                reestrNumber = claim._name
            Else
                reestrNumber = claim.number_line.ToString() & "; " & claim._name
            End If

            ' An exclude date takes precedence: an excluded claim gets only the excluded marker,
            ' and a claim with no exclude date gets the not-included marker only when include is
            ' False.
            If claim.Isexclude_dateNull Then
                If Not claim.include Then
                    reestrNumber &= " (не включено)"
                End If
            Else
                reestrNumber &= " (исключено)"
            End If

            lstClaimItems.Items.Add(reestrNumber)
        Next

        If lstClaimItems.Items.Count > 0 Then
            lstClaimItems.SelectedIndex = 0
        End If
    End Sub

    Private Sub lstClaimList_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstClaimItems.MouseDoubleClick
        _selectedIndex = lstClaimItems.SelectedIndex
        If _selectedIndex > -1 Then
            Dim selectedClaim As CreditorClaimRow = _claimList(_selectedIndex)
            Dim reestrNumber As String = String.Empty

            If Not selectedClaim.Isnumber_lineNull Then
                reestrNumber = selectedClaim.number_line.ToString
            End If

            ' Either form gets the clicked claim's id and the constructor's selectedClaimId;
            ' neither path changes _selectedClaim.
            If _showProperties Then
                Dim propertiesForm As New CreditorClaimForm2(selectedClaim.claim_id, _selectedClaimId, False, False, True)
                propertiesForm.ShowDialog()
            Else
                Dim editorForm As New CreditorClaimForm(selectedClaim.claim_id, _selectedClaimId, False, False, True, Guid.Empty)
                editorForm.ShowDialog()
            End If
        End If
    End Sub

    Private Sub lstClaimList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstClaimItems.SelectedIndexChanged
        _selectedIndex = lstClaimItems.SelectedIndex
    End Sub

End Class
End Namespace
