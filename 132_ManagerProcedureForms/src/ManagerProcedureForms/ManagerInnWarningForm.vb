Namespace ManagerProcedureForms
    Public Class ManagerInnWarningForm

        Private _procedureLegalCaseId As System.Guid

        ''' <summary>
        ''' Нужно зарегистрировать процедуру
        ''' </summary>
        Public RegistrationRequested As Boolean = False
        ''' <summary>
        ''' Форма предупреждения о необходимости заведения процедуры
        ''' </summary>
        ''' <param name="procedureLegalCaseId">Идентификатор родительской процедуры</param>
        Public Sub New(ByVal procedureLegalCaseId As System.Guid)

            ' This call is required by the designer.
            _procedureLegalCaseId = procedureLegalCaseId
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.Text = System.Windows.Forms.Application.ProductName
        End Sub


        Private Sub linkToFormManager_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkToFormManager.LinkClicked
            ' OK in the properties dialog closes this form with OK while RegistrationRequested
            ' stays False. This is how the caller tells that path from the registration button.
            Using _formControlSize As New FormManagerProps(_procedureLegalCaseId, False)
                If _formControlSize.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                End If
            End Using
        End Sub

        Private Sub btnToRegProcedure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToRegProcedure.Click
            ' Set before closing so the caller can read it after the dialog returns OK.
            RegistrationRequested = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End Sub
    End Class
End Namespace
