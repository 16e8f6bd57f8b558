Imports OBVEVO.Common.Validation

Namespace ManagerProcedureForms

    ''' <summary>
    ''' Asks for the date of the court's ruling that accepted the bankruptcy petition
    ''' (declaration_date) when the procedure card has none. It shows the case number and the date
    ''' the petition reached the court; the caller reads txtDate (dd.MM.yyyy) after OK.
    ''' </summary>
    Public Class DeclarationDateDialog
        Inherits Form

        Friend WithEvents txtDate As New MaskedTextBox()
        Private ReadOnly btnOk As New Button()
        Private ReadOnly tipValidation As New ToolTip()
        Private ReadOnly _isDateRequired As Boolean

        ''' <param name="caseNumber">The court case number.</param>
        ''' <param name="foundationDate">The date the petition reached the court, dd.MM.yyyy.</param>
        ''' <param name="declarationDate">The date to start with, dd.MM.yyyy or empty.</param>
        ''' <param name="isDateRequired">OK needs a date when True.</param>
        Public Sub New(caseNumber As String, foundationDate As String, declarationDate As String, isDateRequired As Boolean)
            _isDateRequired = isDateRequired
            Text = "Дата принятия заявления о банкротстве"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(420, 140)

            Controls.Add(New Label() With {.Text = "Номер дела: " & caseNumber, .Location = New Point(10, 12), .Size = New Size(400, 20)})
            Controls.Add(New Label() With {.Text = "Дата поступления заявления в суд: " & foundationDate, .Location = New Point(10, 36), .Size = New Size(400, 20)})
            Controls.Add(New Label() With {.Text = "Дата вынесения определения о принятии", .Location = New Point(10, 67), .Size = New Size(290, 20)})
            txtDate.Mask = "00/00/0000"
            txtDate.Location = New Point(310, 64)
            txtDate.Size = New Size(100, 20)
            If ValidationContext.DateIsValid(declarationDate) Then txtDate.Text = declarationDate
            Controls.Add(txtDate)

            btnOk.Text = "ОК"
            btnOk.Location = New Point(224, 104)
            btnOk.Size = New Size(90, 26)
            AddHandler btnOk.Click, AddressOf OkClick
            Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Location = New Point(320, 104), .Size = New Size(90, 26)}
            Controls.Add(btnOk)
            Controls.Add(btnCancel)
            AcceptButton = btnOk
            CancelButton = btnCancel
        End Sub

        Private Sub OkClick(sender As Object, e As EventArgs)
            Dim validation As New ValidationContext(tipValidation)
            If _isDateRequired AndAlso Not ValidationContext.DateIsValid(txtDate) Then
                validation.MarkError(txtDate, "Укажите дату")
            Else
                validation.ValidateDate(txtDate)
            End If
            If validation.Validated Then DialogResult = DialogResult.OK
        End Sub

    End Class

End Namespace
