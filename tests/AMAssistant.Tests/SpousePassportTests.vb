Imports OBVEVO.Domain.DebtorFamily.Spouse

''' <summary>
''' The spouse's whole passport line in a document (132 SpouseFormatter, as ActionEditForm fills the
''' "spouse.passport.full" parameter): a spouse saved without passport data gets the blanks of an empty passport.
''' </summary>
Public Class SpousePassportTests

    <Fact>
    Public Sub A_spouse_without_a_passport_gets_the_blank_passport_line()
        Dim withEmptyPassport As New Spouse() With {.Passport = New SpousePassport()}
        Assert.Equal(ManagerProcedureForms.SpouseFormatter.FormatPassportDescription(withEmptyPassport),
                     ManagerProcedureForms.SpouseFormatter.FormatPassportDescription(New Spouse()))
    End Sub
End Class
