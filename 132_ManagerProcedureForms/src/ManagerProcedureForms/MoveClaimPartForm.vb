' Lets the user pick the part a claim moves to. The choice comes back in the public _selectedPart
' field (1 pawn, 2 not pawn, 4 fine) after OK. The constructor disables the current part's button
' unless changeEnable is set.
Namespace ManagerProcedureForms
Public Class MoveClaimPartForm

    ''' <summary>
    ''' The default of 2 matches rbNotPawn, which cases 1 and 4 preselect, so only case 2 must
    ''' change it.
    ''' </summary>
    Public _selectedPart As Byte = 2

    Public Sub New(ByVal currentPart As Byte, Optional ByVal changeEnable As Boolean = False)

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        Dim part As Byte = currentPart

        Select Case part
            Case 1
                rbPawn.Enabled = changeEnable
                rbNotPawn.Checked = True
            Case 2
                rbNotPawn.Enabled = changeEnable
                rbPawn.Checked = True
                Me._selectedPart = 1
            Case 4
                rbFine.Enabled = changeEnable
                rbNotPawn.Checked = True
            ' Part 3 changes no button and keeps the field at 2.
            Case 3

        End Select

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub

    Private Sub btnOk_Click( _
           ByVal sender As System.Object, _
           ByVal e As System.EventArgs) _
           Handles btnOk.Click

        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()

    End Sub

    Private Sub rbPawn_Click( _
           ByVal sender As System.Object, _
           ByVal e As System.EventArgs) _
           Handles rbPawn.Click

        ' The field is updated on Click rather than CheckedChanged, so the constructor's Checked
        ' assignments don't alter it.
        _selectedPart = 1

    End Sub

    Private Sub rbNotPawn_Click( _
       ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles rbNotPawn.Click

        _selectedPart = 2

    End Sub

    Private Sub rbFine_Click( _
       ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles rbFine.Click

        _selectedPart = 4

    End Sub

End Class
End Namespace
