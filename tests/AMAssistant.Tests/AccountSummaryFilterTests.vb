Imports System.Globalization
Imports System.Windows.Forms
Imports GARTARO.Domain

''' <summary>
''' The accounting summary's filter dialog (140 AccountSummaryFilterForm), over a database made from the schema: the
''' show-all mode disables the period boxes, so OK takes it whatever those boxes hold. The program runs in the Russian
''' culture, as its Sub Main sets it.
''' </summary>
<Collection("database")>
Public Class AccountSummaryFilterTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _culture As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("ru-RU")
    End Sub

    ''' <summary>The end date of the period is cleared, then show-all is chosen and OK pressed.</summary>
    <Fact>
    Public Sub OkTakesShowAllWhenTheEndDateIsLeftBlank()
        Dim settings As New AccountSummarySettings() With {.ManProcId = Guid.NewGuid(), .ShowIncomes = True, .ShowOutcomes = True,
            .DateEnd = New Date(2024, 3, 31)}
        Using form As New CreditorClaims.AccountSummaryFilterForm(settings)
            form.Show()
            Find(Of MaskedTextBox)(form, "mtbDateEnd").Text = ""
            Find(Of RadioButton)(form, "radShowAll").Checked = True
            Find(Of Button)(form, "btnOk").PerformClick()

            Assert.Equal(DialogResult.OK, form.DialogResult)
            Assert.True(settings.UseShowAllSettings)
        End Using
    End Sub

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = _culture
        _database.Dispose()
    End Sub
End Class
