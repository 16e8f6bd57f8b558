Imports System.Globalization
Imports System.Windows.Forms
Imports OBVEVO.Domain.Registry

''' <summary>
''' The review mark of a creditor's claim (132 RevocationMarkForm, as CreditorStatementBridge opens it). The program runs
''' in the Russian culture, as its Sub Main sets it.
''' </summary>
Public Class RevocationMarkTests

    ''' <summary>The user types a sent date, then chooses "not sent" and saves.</summary>
    <Fact>
    Public Sub A_review_marked_not_sent_is_saved_without_a_sent_date()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("ru-RU")
        Try
            Using form As New ManagerProcedureForms.RevocationMarkForm()
                form.Show()
                CType(form.Controls.Find("rbFeedbackSent", True)(0), RadioButton).Checked = True
                form.Controls.Find("mtbDateSent", True)(0).Text = "01.02.2024"
                CType(form.Controls.Find("rbWereNotSent", True)(0), RadioButton).Checked = True
                CType(form.Controls.Find("btnSave", True)(0), Button).PerformClick()

                Assert.Equal(ReviewSentStatuses.WereNotSent, form.RevocationMarkData.ReviewSent)
                Assert.False(form.RevocationMarkData.DateReviewSent.HasValue)
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
End Class
