' A modal picker lists addressee names and returns the chosen name with its associated value.
' Callers fill it through AddAddressee before showing it, which keeps the list box and
' AddresseeMap in step. On load, the first entry is preselected. OK copies the selection into
' SelectedAddressee and SelectedValue, which the caller reads after the dialog closes.
Imports OBVEVO.Common
Imports OBVEVO.Analytics

Namespace ManagerProcedureForms
Public Class AddresseeForm

    ''' <summary>
    ''' The chained constructor runs first, so the screen report carries the designer title before
    ''' the document caption replaces it.
    ''' </summary>
    Public Sub New(ByVal documentName As String, ByVal createdDate As DateTime)
        Me.New()

        Me.Text = "Документ «" & documentName & "» (дата создания: " & createdDate.ToString & ")"

    End Sub


    Public Sub New()
        Call Me.InitializeComponent()

        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    Public SelectedAddressee As String
    Public SelectedValue As String
    Public AddresseeMap As New Hashtable

    Public Sub AddAddressee(ByVal addresseeName As String, ByVal addresseeValue As String)
        ' A repeated name is ignored and keeps its first value, so each list entry matches exactly
        ' one map key.
        If Not (AddresseeMap.ContainsKey(addresseeName)) Then
            Call Me.lbAddressee.Items.Add(addresseeName)
            AddresseeMap.Add(addresseeName, addresseeValue)
        End If
    End Sub

    Public Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (Me.lbAddressee.Items.Count > 0) Then
            Me.lbAddressee.SelectedIndex = 0
        End If
    End Sub


    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If lbAddressee.SelectedIndex = -1 Then
            Call Alert.Warning(Me, "Выберите одно из значений.")
            ' Resetting the result to None keeps the dialog open so the user can still pick an
            ' entry.
            Me.DialogResult = DialogResult.None
        Else
            Me.SelectedAddressee = CStr(Me.lbAddressee.SelectedItem)
            ' The lookup by displayed text works because each list item is the same string that
            ' AddAddressee used as the map key.
            Me.SelectedValue = CType(AddresseeMap.Item(Me.SelectedAddressee), String)

            Me.Close()
        End If
    End Sub

End Class
End Namespace
