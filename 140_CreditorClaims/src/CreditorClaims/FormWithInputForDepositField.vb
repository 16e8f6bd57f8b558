Namespace CreditorClaims
''' <summary>
''' Asks which part of a sale sum was paid as a deposit. OK books that part as a deposit transfer;
''' Ignore goes on without a deposit (SummDeposit 0); Cancel books nothing.
''' </summary>
Public Class FormWithInputForDepositField
    Inherits Form

    Private ReadOnly _depositField As New NumericUpDown With {.DecimalPlaces = 2, .ThousandsSeparator = True, .Dock = DockStyle.Top}

    ''' <param name="saleSum">The sale sum; the deposit cannot exceed it.</param>
    Public Sub New(ByVal saleSum As Double)
        _depositField.Maximum = CDec(Math.Max(saleSum, 0))
        Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
        Dim ignoreButton As New Button With {.Text = "Без задатка", .DialogResult = DialogResult.Ignore, .Dock = DockStyle.Right, .Width = 100}
        Dim cancelButton As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        buttons.Controls.AddRange(New Control() {okButton, ignoreButton, cancelButton})
        Controls.Add(_depositField)
        Controls.Add(New Label With {.Text = "Сумма задатка", .Dock = DockStyle.Top})
        Controls.Add(buttons)
        AcceptButton = okButton
        Me.CancelButton = cancelButton
        ClientSize = New Drawing.Size(320, 80)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
    End Sub

    ''' <summary>
    ''' The entered deposit when the dialog closed with OK, else 0.
    ''' </summary>
    Public ReadOnly Property SummDeposit As Double
        Get
            If DialogResult = DialogResult.OK Then Return CDbl(_depositField.Value)
            Return 0
        End Get
    End Property
End Class
End Namespace
