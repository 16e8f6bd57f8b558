' Turns a spouse record into the text pieces inserted into documents: name forms, declined names,
' identity numbers, passport data, and marriage, divorce and marriage contract details. Each
' method is a shared function of the spouse alone, and the only other value involved is the
' TempString placeholder. Plain getters return an empty string when a value or its parent object
' is missing. The description methods and FormatMarriageContract put underscore blanks in place of
' missing parts, so the printed sentence keeps every slot. Name declension goes through
' ExclusionWordsName, with the gender flag taken as the negation of GetGenderByMiddleName on the
' middle name.
Imports System.Text
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Domain
Imports OBVEVO.Domain.ControlPerson
Imports OBVEVO.Domain.Declension
Imports GARTARO.NameDeclension.Core.MorpherDeclension
Imports GARTARO.Subsidiary.Data


Namespace ManagerProcedureForms
''' <summary>
''' Has no instance state: all methods are Shared and read only the spouse passed in.
''' </summary>
Public Class SpouseFormatter

    ''' <summary>
    ''' A blank of eight underscores that stands in for each missing passport, marriage or divorce
    ''' field in the description sentences.
    ''' </summary>
    Private Const TempString As String = "________"


#Region "Вычисляемые поля"

    ''' <summary>
    ''' Joins last, first and middle name with single spaces. Trim removes only outer spaces, so a
    ''' missing first name leaves a double space inside, e.g. "Last  Middle".
    ''' </summary>
    Public Shared Function FormatFullName(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        Dim lastName As String = If(String.IsNullOrEmpty(spouse.LastName), String.Empty, spouse.LastName)
        Dim firstName As String = If(String.IsNullOrEmpty(spouse.FirstName), String.Empty, spouse.FirstName)
        Dim middleName As String = If(String.IsNullOrEmpty(spouse.MiddleName), String.Empty, spouse.MiddleName)
        Return String.Format("{0} {1} {2}", lastName, firstName, middleName).Trim
    End Function

    ''' <summary>
    ''' Follows the same rule as FormatFullName without the last name; a missing middle name gives
    ''' just the first name.
    ''' </summary>
    Public Shared Function FormatFirstMiddleName(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        Dim firstName As String = If(String.IsNullOrEmpty(spouse.FirstName), String.Empty, spouse.FirstName)
        Dim middleName As String = If(String.IsNullOrEmpty(spouse.MiddleName), String.Empty, spouse.MiddleName)

        Return String.Format("{0} {1}", firstName, middleName).Trim
    End Function

    ''' <summary>
    ''' Returns the genitive form of the full name. The gender flag is the negation of
    ''' GetGenderByMiddleName, as in the other two case methods.
    ''' </summary>
    Public Shared Function GetFullNameCaseOne(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        Return ExclusionWordsName.GetFIOToPadezh(FormatFullName(spouse), Padezh.Genitive, Not StringUtils.GetGenderByMiddleName(spouse.MiddleName))
    End Function

    ''' <summary>
    ''' Returns the ablative form of the full name, built the same way as the genitive.
    ''' </summary>
    Public Shared Function GetFullNameCaseTwo(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        Return ExclusionWordsName.GetFIOToPadezh(FormatFullName(spouse), Padezh.Ablative, Not StringUtils.GetGenderByMiddleName(spouse.MiddleName))
    End Function

    ''' <summary>
    ''' Returns the dative form of the full name, built the same way as the genitive.
    ''' </summary>
    Public Shared Function GetFullNameCaseThree(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        Return ExclusionWordsName.GetFIOToPadezh(FormatFullName(spouse), Padezh.Dative, Not StringUtils.GetGenderByMiddleName(spouse.MiddleName))
    End Function

    ''' <summary>
    ''' Returns the surname followed by initials with no space between the initials, e.g. Last,
    ''' First, Middle gives "Last F.M.". Without a middle name it gives "Last F.".
    ''' </summary>
    Public Shared Function FormatShortName(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        Dim retStr As New System.Text.StringBuilder

        Dim lastName As String = If(String.IsNullOrEmpty(spouse.LastName), String.Empty, spouse.LastName)
        Dim firstName As String = If(String.IsNullOrEmpty(spouse.FirstName), String.Empty, spouse.FirstName)
        Dim middleName As String = If(String.IsNullOrEmpty(spouse.MiddleName), String.Empty, spouse.MiddleName)

        ' The last name is appended even when it is empty, so with no last name the result starts
        ' with a space before the first initial.
        retStr.AppendFormat("{0}", lastName.Trim)

        ' Names are trimmed before the first character is taken, so a leading space never becomes
        ' the initial.
        If firstName.Trim <> String.Empty Then
            retStr.Append(" ").Append(firstName.Trim.Substring(0, 1)).Append(".")
        End If

        If middleName.Trim <> String.Empty Then
            retStr.Append(middleName.Trim.Substring(0, 1)).Append(".")
        End If

        Return retStr.ToString
    End Function

    ''' <summary>
    ''' Unlike FormatShortName, the surname is declined into the dative case and a space separates
    ''' it from the initials. Whitespace-only first or middle names are treated as absent.
    ''' </summary>
    Public Shared Function FormatSurnameWithInitials(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        Dim lastName As String = ExclusionWordsName.GetLastNameToPadezh(spouse.LastName, Padezh.Dative, Not StringUtils.GetGenderByMiddleName(spouse.MiddleName))

        ' The whitespace check comes first, so after Trim at least one character remains for
        ' Substring.
        Dim firstName As String = If(String.IsNullOrWhiteSpace(spouse.FirstName), String.Empty, spouse.FirstName.Trim.Substring(0, 1) & ".")
        Dim middleName As String = String.Empty
        If Not String.IsNullOrWhiteSpace(spouse.MiddleName) Then
            middleName = spouse.MiddleName.Trim.Substring(0, 1) & "."
        End If

        Return String.Format("{0} {1}{2}", lastName, firstName, middleName).Trim
    End Function

    ''' <summary>
    ''' Returns the INN as stored, without trimming, or an empty string when it is null or empty.
    ''' </summary>
    Public Shared Function GetInn(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If Not String.IsNullOrEmpty(spouse.INN) Then
            Return spouse.INN
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' A whitespace-only SNILS counts as missing; otherwise the value is returned trimmed.
    ''' </summary>
    Public Shared Function GetSnils(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If Not String.IsNullOrWhiteSpace(spouse.SNILS) Then
            Return spouse.SNILS.Trim()
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Checks the Address object first and then its FullAddress, so neither being null reaches
    ''' Trim.
    ''' </summary>
    Public Shared Function GetFullAddress(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If spouse.Address Is Nothing Then
            Return String.Empty
        Else
            Return If(String.IsNullOrEmpty(spouse.Address.FullAddress), String.Empty, spouse.Address.FullAddress.Trim())
        End If
    End Function

    ''' <summary>
    ''' All four passport getters follow one pattern: no Passport or an empty field gives an empty
    ''' string, and otherwise the field is returned trimmed.
    ''' </summary>
    Public Shared Function GetPassportSeries(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If spouse.Passport Is Nothing Then
            Return String.Empty
        Else
            Return If(String.IsNullOrEmpty(spouse.Passport.Series), String.Empty, spouse.Passport.Series.Trim())
        End If
    End Function

    Public Shared Function GetPassportNumber(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If spouse.Passport Is Nothing Then
            Return String.Empty
        Else
            Return If(String.IsNullOrEmpty(spouse.Passport.Number), String.Empty, spouse.Passport.Number.Trim())
        End If
    End Function

    Public Shared Function GetPassportIssuer(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If spouse.Passport Is Nothing Then
            Return String.Empty
        Else
            Return If(String.IsNullOrEmpty(spouse.Passport.Given), String.Empty, spouse.Passport.Given.Trim())
        End If
    End Function

    Public Shared Function GetPassportDivisionCode(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If spouse.Passport Is Nothing Then
            Return String.Empty
        Else
            Return If(String.IsNullOrEmpty(spouse.Passport.Code), String.Empty, spouse.Passport.Code.Trim())
        End If
    End Function

    ''' <summary>
    ''' Birth place is held as text; it is returned trimmed, and null or empty gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetBirthPlace(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If Not String.IsNullOrEmpty(spouse.BirthPlace) Then
            Return spouse.BirthPlace.Trim()
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' BirthDate is stored text and is only trimmed here. No date parsing or reformatting happens.
    ''' </summary>
    Public Shared Function GetBirthDate(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If Not String.IsNullOrEmpty(spouse.BirthDate) Then
            Return spouse.BirthDate.Trim()
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Each missing part, or a missing Passport altogether, is replaced by TempString, so all four
    ''' slots are filled. Present values are inserted untrimmed, unlike in the single-field getters.
    ''' </summary>
    Public Shared Function FormatPassportDescription(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        Return String.Format(
           "Паспорт РФ, серия {0}, номер {1}, выдан {2}, код подразделения: {3}",
           If(spouse.Passport Is Nothing OrElse String.IsNullOrEmpty(spouse.Passport.Series), TempString, spouse.Passport.Series),
           If(spouse.Passport Is Nothing OrElse String.IsNullOrEmpty(spouse.Passport.Number), TempString, spouse.Passport.Number),
           If(spouse.Passport Is Nothing OrElse String.IsNullOrEmpty(spouse.Passport.Given), TempString, spouse.Passport.Given),
           If(spouse.Passport Is Nothing OrElse String.IsNullOrEmpty(spouse.Passport.Code), TempString, spouse.Passport.Code)
           )
    End Function

    ''' <summary>
    ''' Checks MarriageCert directly rather than through HasMarriageCert, so the spouse itself must
    ''' not be Nothing here. A present date is written as day.month.year.
    ''' </summary>
    Public Shared Function GetMarriageCertDate(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If spouse.MarriageCert Is Nothing Then
            Return String.Empty
        ElseIf Not spouse.MarriageCert.Date.HasValue Then
            Return String.Empty
        Else
            Return spouse.MarriageCert.Date.Value.ToString("dd.MM.yyyy")
        End If
    End Function

    ''' <summary>
    ''' HasMarriageCert also accepts a Nothing spouse and then yields an empty string. A
    ''' whitespace-only serial is treated as missing.
    ''' </summary>
    Public Shared Function GetMarriageCertSerial(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If Not HasMarriageCert(spouse) Then
            Return String.Empty
        Else
            If Not String.IsNullOrWhiteSpace(spouse.MarriageCert.Serial) Then
                Return spouse.MarriageCert.Serial.Trim()
            Else
                Return String.Empty
            End If
        End If
    End Function

    Public Shared Function GetMarriageCertNumber(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If Not HasMarriageCert(spouse) Then
            Return String.Empty
        Else
            If Not String.IsNullOrWhiteSpace(spouse.MarriageCert.Number) Then
                Return spouse.MarriageCert.Number.Trim()
            Else
                Return String.Empty
            End If
        End If
    End Function

    ''' <summary>
    ''' The issuer follows the same rule as serial and number: trimmed when present, empty
    ''' otherwise.
    ''' </summary>
    Public Shared Function GetMarriageCertIssuer(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If Not HasMarriageCert(spouse) Then
            Return String.Empty
        Else
            If Not String.IsNullOrWhiteSpace(spouse.MarriageCert.GivenBy) Then
                Return spouse.MarriageCert.GivenBy.Trim()
            Else
                Return String.Empty
            End If
        End If
    End Function

    ''' <summary>
    ''' No certificate at all gives an empty string. A certificate with gaps gives the full sentence
    ''' with TempString in each missing slot, including a missing date.
    ''' </summary>
    Public Shared Function FormatMarriageCertDescription(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If Not HasMarriageCert(spouse) Then
            Return String.Empty
        Else
            Return String.Format(
           "Свидетельство о заключении брака: дата заключения {0}, серия {1}, номер {2}, выдано: {3}",
           If(Not spouse.MarriageCert.Date.HasValue, TempString, spouse.MarriageCert.Date.Value.ToString("dd.MM.yyyy")),
           If(String.IsNullOrWhiteSpace(spouse.MarriageCert.Serial), TempString, spouse.MarriageCert.Serial.Trim()),
           If(String.IsNullOrWhiteSpace(spouse.MarriageCert.Number), TempString, spouse.MarriageCert.Number.Trim()),
           If(String.IsNullOrWhiteSpace(spouse.MarriageCert.GivenBy), TempString, spouse.MarriageCert.GivenBy.Trim())
           )
        End If
    End Function

    ''' <summary>
    ''' Checks only the spouse and the MarriageCert object; the certificate's fields may still be
    ''' empty.
    ''' </summary>
    Private Shared Function HasMarriageCert(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As Boolean
        If (spouse Is Nothing) Then Return False
        If (spouse.MarriageCert Is Nothing) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The divorce getters guard only against a missing DivorceCert, not against a Nothing spouse.
    ''' </summary>
    Public Shared Function GetDivorceCertDate(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If (spouse.DivorceCert IsNot Nothing) Then
            If (spouse.DivorceCert.Date.HasValue) Then
                Return spouse.DivorceCert.Date.Value.ToString("dd.MM.yyyy")
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Serial, number and issuer are returned only when the certificate also has a date. A dated
    ''' certificate with a blank serial, or an undated one with a serial, both give an empty string.
    ''' </summary>
    Public Shared Function GetDivorceCertSerial(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If (spouse.DivorceCert IsNot Nothing) Then
            If (spouse.DivorceCert.Date.HasValue AndAlso
                Not String.IsNullOrWhiteSpace(spouse.DivorceCert.Serial)) Then
                Return spouse.DivorceCert.Serial.Trim()
            End If
        End If
        Return String.Empty
    End Function

    Public Shared Function GetDivorceCertNumber(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If (spouse.DivorceCert IsNot Nothing) Then
            If (spouse.DivorceCert.Date.HasValue AndAlso
                Not String.IsNullOrWhiteSpace(spouse.DivorceCert.Number)) Then
                Return spouse.DivorceCert.Number.Trim()
            End If
        End If
        Return String.Empty
    End Function

    Public Shared Function GetDivorceCertIssuer(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If (spouse.DivorceCert IsNot Nothing) Then
            If (spouse.DivorceCert.Date.HasValue AndAlso
                Not String.IsNullOrWhiteSpace(spouse.DivorceCert.GivenBy)) Then
                Return spouse.DivorceCert.GivenBy.Trim()
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' An undated divorce certificate gives an empty string rather than a sentence with blanks,
    ''' unlike FormatMarriageCertDescription. Once the certificate is dated, a missing serial,
    ''' number or issuer becomes TempString.
    ''' </summary>
    Public Shared Function FormatDivorceCertDescription(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        If (spouse.DivorceCert IsNot Nothing) Then
            If (spouse.DivorceCert.Date.HasValue) Then
                Return String.Format(
                   "Свидетельство о расторжении брака: дата расторжения {0}, серия {1}, номер {2}, выдано: {3}",
                   spouse.DivorceCert.Date.Value.ToString("dd.MM.yyyy"),
                   If(String.IsNullOrWhiteSpace(spouse.DivorceCert.Serial), TempString, spouse.DivorceCert.Serial.Trim()),
                   If(String.IsNullOrWhiteSpace(spouse.DivorceCert.Number), TempString, spouse.DivorceCert.Number.Trim()),
                   If(String.IsNullOrWhiteSpace(spouse.DivorceCert.GivenBy), TempString, spouse.DivorceCert.GivenBy.Trim())
                   )
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Получение строки с деталями брачного договора для отображение 
    ''' в дополнительном соглашении формы №3
    ''' </summary>
    ''' <param name="spouse">Супруг</param>
    Public Shared Function FormatMarriageContract(spouse As OBVEVO.Domain.DebtorFamily.Spouse.Spouse) As String
        ' Missing parts use a twelve-underscore blank rather than TempString. The text reads the
        ' name, then "№" and the number, then "от" and the date.
        Dim retStr As New StringBuilder
        If (spouse.MarriageContract IsNot Nothing) Then
            retStr.AppendFormat("{0}", If(String.IsNullOrWhiteSpace(spouse.MarriageContract.Name), "____________", spouse.MarriageContract.Name.Trim()))
            retStr.AppendFormat(" № {0}", If(String.IsNullOrWhiteSpace(spouse.MarriageContract.Number), "____________", spouse.MarriageContract.Number.Trim()))
            retStr.AppendFormat(" от {0}", If(Not spouse.MarriageContract.Date.HasValue, "____________", spouse.MarriageContract.Date.Value.ToString("dd.MM.yyyy")))
        Else
            ' With no contract, the single argument fills all three slots, giving "____________ №
            ' ____________ от ____________".
            retStr.AppendFormat("{0} № {0} от {0}", "____________")
        End If
        Return retStr.ToString
    End Function

#End Region

End Class
End Namespace
