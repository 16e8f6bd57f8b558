' Turns one tab-separated line of a pasted registry table into an import record whose fields come
' from fixed column positions. ParseLine is the entry point: it strips line feeds, returns Nothing
' for empty, header and column-numbering rows, and otherwise calls the constructor, which fills
' the inherited fields. The constructor uses the two DoDataAssign overloads for dates and passport
' parts and CleanSum for money. Like the column-count check, they record problems in HasError
' instead of throwing, so a record with errors still reaches the caller.
Imports System.Text.RegularExpressions
Imports OBVEVO.Domain.RegistryBuilding

Namespace App.Analytics.CardIndex
    ''' <summary>
    ''' HasError stays False only when the line has at least 37 columns and every non-empty date
    ''' cell parsed.
    ''' </summary>
    Public NotInheritable Class ParsedImportRecord
        Inherits OBVEVO.Domain.RegistryBuilding.RegistryBuildingImportInfo

        Property SourceText As String
        Property HasError As Boolean

        ''' <summary>
        ''' Columns 0 to 36 are required and columns 37 to 40 are read only if present. A line
        ''' shorter than 37 columns keeps SourceText but leaves every other field unset, while an
        ''' empty line also clears SourceText.
        ''' </summary>
        Sub New(buildingData As String)
            If String.IsNullOrEmpty(buildingData) Then
                HasError = True
                SourceText = String.Empty
                Return
            End If

            SourceText = buildingData

            Dim buildingDataRow As String() = SourceText.Split(ControlChars.Tab)

            If buildingDataRow.Length = 0 Then
                HasError = True
                SourceText = String.Empty
                Return
            End If

            If buildingDataRow.Length < 37 Then
                HasError = True
                Return
            End If

            Number = buildingDataRow(0)
            ' Because a property is passed ByRef, Visual Basic copies the parsed value back into
            ' CreditorDateIn after the call; an empty cell leaves it untouched.
            DoDataAssign(buildingDataRow(1), CreditorDateIn)

            If Not (String.IsNullOrEmpty(buildingDataRow(2)) OrElse String.IsNullOrEmpty(buildingDataRow(2).Trim)) Then
                CreditorNumber = buildingDataRow(2)
            End If
            CreditorName = buildingDataRow(3)

            DoDataAssign(buildingDataRow(4), buildingDataRow(5))

            ' Column 4 is kept as written and column 5 loses its spaces, e.g. "45 07" and "123
            ' 456" give "45 07123456". A new GUID is used only when both cells are empty.
            CreditorPassportId = buildingDataRow(4) & buildingDataRow(5).Replace(" ", "")
            If String.IsNullOrEmpty(CreditorPassportId) Then
                CreditorPassportId = Guid.NewGuid.ToString
            End If

            DoDataAssign(buildingDataRow(6), PassportDate)

            PassportCode = buildingDataRow(7)
            Address = buildingDataRow(8)
            PhoneNumber = buildingDataRow(9)
            Email = buildingDataRow(10)
            BankRequisites = buildingDataRow(11)
            ClaimReasonDocumentNumber = buildingDataRow(12)
            DoDataAssign(buildingDataRow(13), ClaimReasonDocumentDate)

            ' An empty or unparseable amount becomes 0 and does not set HasError.
            ClaimSumPaid = CleanSum(buildingDataRow(14))
            ClaimSumUnpaid = CleanSum(buildingDataRow(15))
            PremiseType = buildingDataRow(16)
            BuildingNumber = buildingDataRow(17)
            BuildingSquare = buildingDataRow(18)
            RoomsCount = buildingDataRow(19)
            BuildingSection = buildingDataRow(20)
            BuildingEntrance = buildingDataRow(21)
            BuildingLevel = buildingDataRow(22)
            CostDDU = CleanSum(buildingDataRow(23))
            DoDataAssign(buildingDataRow(24), DateOfClaim)

            ClaimSum = CleanSum(buildingDataRow(25))
            ClaimType = buildingDataRow(26)
            BuilderPaymentData = buildingDataRow(27)
            DoDataAssign(buildingDataRow(28), ClaimCancelDate)

            ClaimCancelSum = CleanSum(buildingDataRow(29))
            ClaimExcludedReason = buildingDataRow(30)
            ClaimChangedReason = buildingDataRow(31)
            ProjectName = buildingDataRow(32)
            HouseNumber = buildingDataRow(33)
            HousingNumber = buildingDataRow(34)
            ' E.g. project "Sunrise", house "5", housing "2" give "Sunrise № 5-2"; an empty house
            ' number drops the " № " part and an empty housing number drops the "-" part.
            BuildingName = ProjectName & CType(IIf(String.IsNullOrEmpty(HouseNumber), "", " № " & HouseNumber), String) & CType(IIf(String.IsNullOrEmpty(HousingNumber), "", "-" & HousingNumber), String)

            MarketPrice = CleanSum(buildingDataRow(35))
            DoDataAssign(buildingDataRow(36), DateOfNotificationCreditor)

            ' True only when the lowercased, untrimmed cell equals "да", so " да" gives False; a
            ' missing column also gives False.
            BuildingWasPassed = buildingDataRow.Length > 37 AndAlso (Not String.IsNullOrEmpty(buildingDataRow(37))) AndAlso buildingDataRow(37).ToLower = "да"
            BuildingHasCompensation = buildingDataRow.Length > 38 AndAlso Not (String.IsNullOrEmpty(buildingDataRow(38))) AndAlso buildingDataRow(38).ToLower = "да"

            AmountOfDamage = CleanSum(If(buildingDataRow.Length > 39, buildingDataRow(39), Nothing))
            ' При экспорте подставляют латинскую C
            IsCoOwner = buildingDataRow.Length > 40 AndAlso (Not String.IsNullOrEmpty(buildingDataRow(40))) AndAlso (buildingDataRow(40).Trim.ToUpper = "C" OrElse buildingDataRow(40).Trim.ToUpper = "С" OrElse buildingDataRow(40).Trim.ToUpper = "ДА")
        End Sub


        ''' <summary>
        ''' Returns Nothing for rows that are not data: empty input, fewer than two columns, both
        ''' first cells empty, the header row, or the column-numbering row, recognised by "2" in
        ''' column 1 or "4" in column 3. Any other line becomes a record, even one too short for the
        ''' constructor, which then only sets HasError.
        ''' </summary>
        Public Shared Function ParseLine(dataRow As String) As ParsedImportRecord
            If String.IsNullOrEmpty(dataRow) Then Return Nothing

            ' Разбиваем на колонки
            dataRow = dataRow.Replace(ControlChars.Lf, String.Empty)

            Dim buildingDataRow As String() = dataRow.Split(ControlChars.Tab)

            If buildingDataRow.Length = 0 Then Return Nothing

            If buildingDataRow.Length < 2 Then
                Return Nothing
            End If

            ' Если не получили нужное количество сведений, значит, файл невалидный 
            If buildingDataRow.Length >= 2 Then
                ' Проверяем, не являются ли значения в ячейках одной строки примера
                If String.IsNullOrEmpty(buildingDataRow(0)) And
                    String.IsNullOrEmpty(buildingDataRow(1)) Then Return Nothing
            End If

            ' Проверяем название колонок
            If buildingDataRow(0) = "№ п/п" OrElse
               buildingDataRow(1) = "Дата внесения записи о кредиторе" Then

                Return Nothing
            End If
            If buildingDataRow(1) = "2" OrElse
                (buildingDataRow.Length > 3 AndAlso buildingDataRow(3) = "4") Then
                Return Nothing
            End If

            Return New ParsedImportRecord(dataRow)
        End Function

        ''' <summary>
        ''' An empty input leaves output unchanged. Text that Date.TryParse rejects under the
        ''' current culture sets HasError and stores Date.MinValue instead of leaving the field
        ''' empty.
        ''' </summary>
        Private Sub DoDataAssign(input As String, ByRef output As Date?)

            If (Not String.IsNullOrEmpty(input)) Then
                Dim pDate As Date

                If Date.TryParse(input, pDate) Then
                    output = pDate
                Else
                    HasError = True
                    output = Date.MinValue
                End If
            End If
        End Sub

        ''' <summary>
        ''' The first value becomes PassportSeries when it is four digits with an optional middle
        ''' space, e.g. "45 07" gives "4507". The second becomes PassportNumber when it is exactly
        ''' six digits. If only the first fails, PassportGiven holds it; if only the second fails,
        ''' PassportGiven holds the second; if both fail, it holds the two trimmed strings joined.
        ''' </summary>
        Private Sub DoDataAssign(bankCardNums As String, iban As String)
            If String.IsNullOrEmpty(bankCardNums) AndAlso String.IsNullOrEmpty(iban) Then Return
            If Not String.IsNullOrEmpty(bankCardNums) Then
                bankCardNums = bankCardNums.Trim
                Dim rgPassS As New Regex("^\d{2}\s?\d{2}$")
                ' Match.Value is an empty string when the pattern fails, and the next check relies
                ' on that.
                PassportSeries = rgPassS.Match(bankCardNums).Value.ToString.Replace(" ", "")
                If String.IsNullOrEmpty(PassportSeries) Then
                    PassportGiven = bankCardNums
                End If
            End If
            If Not String.IsNullOrEmpty(iban) Then
                iban = iban.Trim
                Dim rgPassN As New Regex("^\d{6}$")
                PassportNumber = rgPassN.Match(iban).Value.ToString
                If String.IsNullOrEmpty(PassportNumber) AndAlso String.IsNullOrEmpty(PassportSeries) Then
                    PassportGiven = bankCardNums & iban
                ElseIf String.IsNullOrEmpty(PassportNumber) Then
                    PassportGiven = iban
                End If

            End If
        End Sub

        ''' <summary>
        ''' Returning Nothing from a Decimal function yields 0, so "abc", an empty cell or Nothing
        ''' all give 0.
        ''' </summary>
        Private Function CleanSum(sum As String) As Decimal
            Dim summ As Decimal
            If Decimal.TryParse(sum, summ) Then
                Return summ
            Else
                Return Nothing
            End If
        End Function

    End Class
End Namespace
