Imports OBVEVO.Common.Validation

''' <summary>The checks the input forms run before they save.</summary>
Public Class ValidationTests

    <Fact>
    Public Sub AnEmptyRequiredFieldIsMarkedAndBlocksTheForm()
        Using tip As New ToolTip(), filled As New TextBox With {.Text = "Иванов"}, empty As New TextBox With {.Text = "  "}
            Dim context As New ValidationContext(tip)

            Assert.True(context.ValidateRequired(filled))
            Assert.True(context.Validated)
            Assert.False(context.ValidateRequired(empty))

            Assert.False(context.Validated)
            Assert.Equal(ValidationContext.GetBadValueColor(), empty.BackColor)
            Assert.Equal("Поле не может быть пустым", tip.GetToolTip(empty))
        End Using
    End Sub

    <Fact>
    Public Sub AFieldThatFailedKeepsItsMarkWhenALaterCheckPasses()
        Using tip As New ToolTip(), box As New TextBox With {.Text = "ab"}
            Dim context As New ValidationContext(tip)

            Assert.False(context.ValidateRequired(box, 3))
            context.ValidateRegEx(box, "^[a-z]+$", "Только латинские буквы")

            Assert.False(context.Validated)
            Assert.Equal(ValidationContext.GetBadValueColor(), box.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub SumsAreCheckedForFormatAndBounds()
        Using tip As New ToolTip(), sum As New TextBox With {.Text = "1 234,56"}, tooPrecise As New TextBox With {.Text = "10,005"}, negative As New TextBox With {.Text = "-5"}
            Dim context As New ValidationContext(tip)

            context.ValidateCurrency(sum, 0.01, Double.MaxValue)
            Assert.True(context.Validated)

            context.ValidateCurrency(tooPrecise)
            context.ValidateCurrency(negative, 0.01, Double.MaxValue)
            Assert.Equal("Введенное значение не является суммой", tip.GetToolTip(tooPrecise))
            Assert.StartsWith("Слишком маленькое значение", tip.GetToolTip(negative))
        End Using
    End Sub

    <Fact>
    Public Sub DatesMustBeDayMonthYear()
        Assert.True(ValidationContext.DateIsValid("17.05.2024"))
        Assert.True(ValidationContext.DateIsValid("17.05.24"))
        Assert.False(ValidationContext.DateIsValid("17.05.24", notShort:=True))
        Assert.False(ValidationContext.DateIsValid("31.02.2024"))
        Using box As New MaskedTextBox With {.Text = ValidationContext.EMPTY_MASKED_DATE}
            Assert.False(ValidationContext.DateIsValid(box))
        End Using
    End Sub

    <Theory>
    <InlineData("7707083893", True)>
    <InlineData("7707083894", False)>
    <InlineData("500100732259", True)>
    <InlineData("500100732250", False)>
    <InlineData("77070838", False)>
    Public Sub TaxNumbersNeedMatchingCheckDigits(inn As String, valid As Boolean)
        Assert.Equal(valid, ValidationContext.ValidateINN(inn))
    End Sub

    <Theory>
    <InlineData("112-233-445 95", True)>
    <InlineData("11223344596", False)>
    Public Sub InsuranceNumbersNeedMatchingCheckNumber(snils As String, valid As Boolean)
        Assert.Equal(valid, ValidationContext.ValidateSNILS(snils))
    End Sub

    <Theory>
    <InlineData("1027700132195", True)>
    <InlineData("1027700132196", False)>
    <InlineData("304500116000157", True)>
    Public Sub RegistrationNumbersNeedMatchingCheckDigit(ogrn As String, valid As Boolean)
        Assert.Equal(valid, New ValidationContext(New ToolTip()).ValidateOGRN(ogrn))
    End Sub
End Class
