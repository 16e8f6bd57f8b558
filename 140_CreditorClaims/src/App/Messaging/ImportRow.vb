' Turns one tab-separated line of a pasted residential-premises creditor registry into a
' RegistryBuildingImportInfo. ParseLine is the entry point: it filters out blank, header and
' column-number lines, and the constructor maps the fields by fixed position into the inherited
' properties. Bad values do not stop parsing. They set HasError, which the caller counts and
' reports. Private helpers handle the parts that need conversion or validation, such as dates,
' decimals and passport series and number splitting.
Imports OBVEVO.Domain.RegistryBuilding


Namespace App.Messaging
Public NotInheritable Class ImportRow
    Inherits RegistryBuildingImportInfo


#Region " Свойства "

    Public Property SourceText As String
    Public Property HasError As Boolean

    ''' <summary>
    ''' Expects the whole raw line. An empty line, or one with fewer than 37 tab-separated fields,
    ''' only sets HasError and leaves every mapped property at its default.
    ''' </summary>
    Public Sub New(ByVal p_group_title As String)
        If String.IsNullOrEmpty(p_group_title) Then
            HasError = True
            SourceText = String.Empty
            Return
        End If
        SourceText = p_group_title

        Dim rows = SourceText.Split(vbTab)
        If rows.Length = 0 Then
            HasError = True
            SourceText = String.Empty
            Return
        End If

        ' Columns 0 to 36 are required. Columns 37 to 40 are read further down only when present.
        If rows.Length < 37 Then
            HasError = True
            Return
        End If

        Number = rows(0)

        SetDate2(rows(1), CreditorDateIn)

        ' A value that is present but not numeric makes CLng throw. Unlike the dates and decimals,
        ' it does not just set HasError.
        If Not String.IsNullOrEmpty(rows(2)) AndAlso Not String.IsNullOrEmpty(rows(2).Trim) Then
            CreditorNumber = CLng(rows(2))
        End If

        CreditorName = rows(3)

        SetPassportParams(rows(4), rows(5))
        ' Concatenates the raw series with the number after removing its spaces. For example, "45
        ' 06" and "123 456" give "45 06123456". When both are empty, a new GUID is used so the
        ' identifier is never empty.
        CreditorPassportId = rows(4) + rows(5).Replace(" ", "")
        If String.IsNullOrEmpty(CreditorPassportId) Then
            CreditorPassportId = Guid.NewGuid.ToString()
        End If

        SetDate2(rows(6), PassportDate)
        PassportCode = rows(7)
        Address = rows(8)
        PhoneNumber = rows(9)
        Email = rows(10)
        BankRequisites = rows(11)
        ClaimReasonDocumentNumber = rows(12)
        SetDate2(rows(13), ClaimReasonDocumentDate)
        ClaimSumPaid = GetDecimal(rows(14))
        ClaimSumUnpaid = GetDecimal(rows(15))
        PremiseType = rows(16)
        BuildingNumber = rows(17)
        BuildingSquare = rows(18)
        RoomsCount = rows(19)
        BuildingSection = rows(20)
        BuildingEntrance = rows(21)
        BuildingLevel = rows(22)
        CostDDU = GetDecimal(rows(23))
        SetDate2(rows(24), DateOfClaim)
        ClaimSum = GetDecimal(rows(25))
        ClaimType = rows(26)
        BuilderPaymentData = rows(27)
        SetDate2(rows(28), ClaimCancelDate)
        ClaimCancelSum = GetDecimal(rows(29))
        ClaimExcludedReason = rows(30)
        ClaimChangedReason = rows(31)
        ProjectName = rows(32)
        HouseNumber = rows(33)
        HousingNumber = rows(34)
        ' For example, ProjectName "Sunrise", HouseNumber "5" and HousingNumber "2" give "Sunrise
        ' № 5-2". An empty part drops its separator too.
        BuildingName = ProjectName + IIf(String.IsNullOrEmpty(HouseNumber), "", " № " + HouseNumber) + IIf(String.IsNullOrEmpty(HousingNumber), "", "-" + HousingNumber)
        MarketPrice = GetDecimal(rows(35))

        SetDate2(rows(36), DateOfNotificationCreditor)

        ' The yes/no columns count as true only for "да" (yes) in any case. A missing column
        ' counts as false.
        BuildingWasPassed = rows.Length > 37 AndAlso (Not String.IsNullOrEmpty(rows(37)) AndAlso rows(37).ToLower = "да")
        BuildingHasCompensation = rows.Length > 38 AndAlso (Not String.IsNullOrEmpty(rows(38)) AndAlso rows(38).ToLower = "да")
        AmountOfDamage = GetDecimal(If(rows.Length > 39, rows(39), Nothing))
        ' Marks a co-owner when the trimmed, upper-cased value is one of the two "C"/"С" spellings
        ' or "ДА". BuildingClipboardImporter groups these rows into a shared claim.
        IsCoOwner = rows.Length > 40 AndAlso (Not String.IsNullOrEmpty(rows(40)) AndAlso (rows(40).Trim.ToUpper = "C" OrElse rows(40).Trim.ToUpper = "С" OrElse rows(40).Trim.ToUpper = "ДА"))
    End Sub

    ''' <summary>
    ''' An empty value leaves the target untouched. An unparsable value sets HasError and stores
    ''' DateTime.MinValue. Parsing follows the current culture.
    ''' </summary>
    Private Sub SetDate2(ByVal value As String, ByRef target As DateTime?)
        If Not String.IsNullOrEmpty(value) Then
            Dim parsed As DateTime
            If DateTime.TryParse(value, parsed) Then
                target = parsed
                Return
            End If
            HasError = True
            target = DateTime.MinValue
        End If
    End Sub

    ''' <summary>
    ''' Accepts a series of four digits with an optional space in the middle, stored without the
    ''' space (for example "45 06" becomes "4506"), and a number of exactly six digits. Input that
    ''' fails either pattern leaves that property empty and goes to PassportGiven instead. When both
    ''' fail, PassportGiven gets series and number together.
    ''' </summary>
    Private Sub SetPassportParams(ByVal pSeries As String, ByVal pNumber As String)
        If String.IsNullOrEmpty(pSeries) AndAlso String.IsNullOrEmpty(pNumber) Then Return
        If Not String.IsNullOrEmpty(pSeries) Then
            pSeries = pSeries.Trim
            Dim seriesRegex = New System.Text.RegularExpressions.Regex("^\d{2}\s?\d{2}$")
            PassportSeries = seriesRegex.Match(pSeries).Value.ToString().Replace(" ", "")
            If String.IsNullOrEmpty(PassportSeries) Then PassportGiven = pSeries
        End If
        If Not String.IsNullOrEmpty(pNumber) Then
            pNumber = pNumber.Trim
            Dim numberRegex = New System.Text.RegularExpressions.Regex("^\d{6}$")
            PassportNumber = numberRegex.Match(pNumber).Value.ToString()
            If String.IsNullOrEmpty(PassportNumber) Then
                If String.IsNullOrEmpty(PassportSeries) Then
                    PassportGiven = pSeries + pNumber
                Else
                    PassportGiven = pNumber
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 for Nothing, empty or unparsable text, so missing sums never raise HasError.
    ''' </summary>
    Private Function GetDecimal(ByVal str As String) As Decimal
        Dim res As Decimal
        If Decimal.TryParse(str, res) Then
            Return res
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Returns Nothing for lines that should be counted as skipped rather than imported.
    ''' </summary>
    Public Shared Function ParseLine(ByVal paramInfo As String) As ImportRow
        If String.IsNullOrEmpty(paramInfo) Then Return Nothing
        paramInfo = paramInfo.Replace(vbLf, String.Empty)
        Dim rows = paramInfo.Split(vbTab)
        If rows.Length = 0 Then Return Nothing
        ' And binds tighter than OrElse, so the line is rejected when it has fewer than two fields
        ' or when both of its first two fields are empty.
        If rows.Length < 2 OrElse String.IsNullOrEmpty(rows(0)) And String.IsNullOrEmpty(rows(1)) Then Return Nothing

        ' Drops the column-title row and the row that numbers the columns (for example "2" in the
        ' second field or "4" in the fourth), since both are usually copied along with the data.
        If rows(0) = "№ п/п" OrElse rows(1) = "Дата внесения записи о кредиторе" Then Return Nothing
        If rows(1) = "2" OrElse (rows.Length > 3 AndAlso rows(3) = "4") Then Return Nothing
        Return New ImportRow(paramInfo)
    End Function

#End Region

End Class

End Namespace
