' Shared helpers that turn a Spouse into text fields for documents. Each one reads the Spouse
' directly, and most turn an empty value into String.Empty, trimming only where they use Trim. The
' full-name and surname helpers decline names by case, using the negated result of
' GetGenderByMiddleName as the gender flag. The same CertificateSerial, CertificateNumber and
' CertificateIssued fields serve as either the marriage or the divorce certificate. Which one
' depends on whether Marriage.DateOfDivorce holds non-whitespace text, so the two groups of
' certificate helpers never both return data for the same spouse.
Imports OBVEVO.Common
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Declension
Imports GARTARO.NameDeclension.Core.MorpherDeclension

Namespace CreditorClaims
    Public Class SpouseFormatter
        ''' <summary>
        ''' Placeholder printed by PassportDescription and the certificate descriptions in place of
        ''' any missing part.
        ''' </summary>
        Private Const EmptyValue As String = "________"

        ''' <summary>
        ''' Empty or Nothing parts become String.Empty before joining. Trim removes only the outer
        ''' spaces, so a missing first name leaves two spaces between the last and middle names.
        ''' </summary>
        Public Shared Function FormatFullName(ByVal spouse As Spouse) As String
            Dim lastName As String = If(String.IsNullOrEmpty(spouse.LastName), String.Empty, spouse.LastName)
            Dim firstName As String = If(String.IsNullOrEmpty(spouse.FirstName), String.Empty, spouse.FirstName)
            Dim middleName As String = If(String.IsNullOrEmpty(spouse.MiddleName), String.Empty, spouse.MiddleName)
            Return String.Format("{0} {1} {2}", lastName, firstName, middleName).Trim()
        End Function

        ''' <summary>
        ''' Joins the first and middle names with one space; when either is missing, Trim drops the
        ''' leftover outer space.
        ''' </summary>
        Public Shared Function FormatFirstAndMiddleName(ByVal spouse As Spouse) As String
            Dim firstName As String = If(String.IsNullOrEmpty(spouse.FirstName), String.Empty, spouse.FirstName)
            Dim middleName As String = If(String.IsNullOrEmpty(spouse.MiddleName), String.Empty, spouse.MiddleName)
            Return String.Format("{0} {1}", firstName, middleName).Trim()
        End Function

        ''' <summary>
        ''' The declension helpers pass FormatFullName's output to GetFIOToPadezh, together with the
        ''' case named in the call and the negated GetGenderByMiddleName result as the gender flag.
        ''' </summary>
        Public Shared Function FormatFullNameGenitive(ByVal spouse As Spouse) As String
            Return ExclusionWordsName.GetFIOToPadezh(FormatFullName(spouse), Padezh.Genitive, Not StringUtils.GetGenderByMiddleName(spouse.MiddleName))
        End Function

        Public Shared Function FormatFullNameDative(ByVal spouse As Spouse) As String
            Return ExclusionWordsName.GetFIOToPadezh(FormatFullName(spouse), Padezh.Ablative, Not StringUtils.GetGenderByMiddleName(spouse.MiddleName))
        End Function

        Public Shared Function FormatFullNameAccusative(ByVal spouse As Spouse) As String
            Return ExclusionWordsName.GetFIOToPadezh(FormatFullName(spouse), Padezh.Dative, Not StringUtils.GetGenderByMiddleName(spouse.MiddleName))
        End Function

        ''' <summary>
        ''' Builds the last name followed by initials, with no space between the initials. For
        ''' example, LastName "Petrov", FirstName "Ivan" and MiddleName "Sergeevich" give "Petrov
        ''' I.S.".
        ''' </summary>
        Public Shared Function FormatShortName(ByVal spouse As Spouse) As String
            Dim sb As New System.Text.StringBuilder
            Dim lastName As String = If(String.IsNullOrEmpty(spouse.LastName), String.Empty, spouse.LastName)
            Dim firstName As String = If(String.IsNullOrEmpty(spouse.FirstName), String.Empty, spouse.FirstName)
            Dim middleName As String = If(String.IsNullOrEmpty(spouse.MiddleName), String.Empty, spouse.MiddleName)
            sb.AppendFormat("{0}", lastName.Trim())
            If firstName.Trim() <> String.Empty Then
                ' An initial is added only when the trimmed name is non-empty, so Substring(0, 1)
                ' always has a character to take.
                sb.Append(" ").Append(firstName.Trim().Substring(0, 1)).Append(".")
            End If
            If middleName.Trim() <> String.Empty Then
                sb.Append(middleName.Trim().Substring(0, 1)).Append(".")
            End If
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' The surname is declined with Padezh.Dative, while the initials are taken as they are.
        ''' </summary>
        Public Shared Function FormatLastNameWithInitials(ByVal spouse As Spouse) As String
            Dim lastName As String = ExclusionWordsName.GetLastNameToPadezh(spouse.LastName, Padezh.Dative, Not StringUtils.GetGenderByMiddleName(spouse.MiddleName))
            ' The first and middle initials are the first trimmed character plus a dot, joined
            ' with no space between them.
            Dim firstInitial As String = If(String.IsNullOrEmpty(spouse.FirstName.Trim()), String.Empty, spouse.FirstName.Trim().Substring(0, 1) & ".")
            Dim middleInitial As String = String.Empty
            If Not String.IsNullOrEmpty(spouse.MiddleName) Then
                middleInitial = spouse.MiddleName.Trim().Substring(0, 1) & "."
            End If
            ' The outer Trim removes the trailing space when neither initial is present, leaving
            ' the declined surname alone.
            Return String.Format("{0} {1}{2}", lastName, firstInitial, middleInitial).Trim()
        End Function

        ''' <summary>
        ''' INN is returned exactly as stored, without trimming; only Nothing or empty becomes
        ''' String.Empty.
        ''' </summary>
        Public Shared Function Inn(ByVal spouse As Spouse) As String
            If Not String.IsNullOrEmpty(spouse.INN) Then
                Return spouse.INN
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Unlike Inn, whitespace-only SNILS counts as missing, and a present value is trimmed.
        ''' </summary>
        Public Shared Function Snils(ByVal spouse As Spouse) As String
            If Not String.IsNullOrWhiteSpace(spouse.SNILS) Then
                Return spouse.SNILS.Trim()
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' A missing Address object or an empty FullAddress both give String.Empty; otherwise the
        ''' address is trimmed.
        ''' </summary>
        Public Shared Function AddressText(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Address Is Nothing Then
                result = String.Empty
            Else
                result = If(String.IsNullOrEmpty(spouse.Address.FullAddress), String.Empty, spouse.Address.FullAddress.Trim())
            End If
            Return result
        End Function

        ''' <summary>
        ''' The passport helpers return String.Empty when Passport is Nothing or the field is empty,
        ''' and otherwise return the field trimmed.
        ''' </summary>
        Public Shared Function PassportSeries(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Passport Is Nothing Then
                result = String.Empty
            Else
                result = If(String.IsNullOrEmpty(spouse.Passport.Series), String.Empty, spouse.Passport.Series.Trim())
            End If
            Return result
        End Function

        Public Shared Function PassportNumber(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Passport Is Nothing Then
                result = String.Empty
            Else
                result = If(String.IsNullOrEmpty(spouse.Passport.Number), String.Empty, spouse.Passport.Number.Trim())
            End If
            Return result
        End Function

        Public Shared Function PassportIssuer(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Passport Is Nothing Then
                result = String.Empty
            Else
                result = If(String.IsNullOrEmpty(spouse.Passport.Given), String.Empty, spouse.Passport.Given.Trim())
            End If
            Return result
        End Function

        Public Shared Function PassportDepartmentCode(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Passport Is Nothing Then
                result = String.Empty
            Else
                result = If(String.IsNullOrEmpty(spouse.Passport.Code), String.Empty, spouse.Passport.Code.Trim())
            End If
            Return result
        End Function

        Public Shared Function BirthPlace(ByVal spouse As Spouse) As String
            If Not String.IsNullOrEmpty(spouse.BirthPlace) Then
                Return spouse.BirthPlace.Trim()
            End If
            Return String.Empty
        End Function

        Public Shared Function BirthDate(ByVal spouse As Spouse) As String
            If Not String.IsNullOrEmpty(spouse.BirthDate) Then
                Return spouse.BirthDate.Trim()
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' A missing Passport or field prints EmptyValue, and present values are not trimmed.
        ''' </summary>
        Public Shared Function PassportDescription(ByVal spouse As Spouse) As String
            Return String.Format("Паспорт РФ, серия {0}, номер {1}, выдан {2}, код подразделения: {3}",
                                 If(spouse.Passport Is Nothing OrElse String.IsNullOrEmpty(spouse.Passport.Series), EmptyValue, spouse.Passport.Series),
                                 If(spouse.Passport Is Nothing OrElse String.IsNullOrEmpty(spouse.Passport.Number), EmptyValue, spouse.Passport.Number),
                                 If(spouse.Passport Is Nothing OrElse String.IsNullOrEmpty(spouse.Passport.Given), EmptyValue, spouse.Passport.Given),
                                 If(spouse.Passport Is Nothing OrElse String.IsNullOrEmpty(spouse.Passport.Code), EmptyValue, spouse.Passport.Code))
        End Function

        ''' <summary>
        ''' A missing Marriage object or an empty DateOfMarriage both give String.Empty.
        ''' </summary>
        Public Shared Function MarriageDate(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Marriage Is Nothing Then
                result = String.Empty
            Else
                result = If(String.IsNullOrEmpty(spouse.Marriage.DateOfMarriage), String.Empty, spouse.Marriage.DateOfMarriage.Trim())
            End If
            Return result
        End Function

        ''' <summary>
        ''' When a divorce date is present, the shared certificate fields are treated as the divorce
        ''' certificate, so the marriage-certificate helpers return String.Empty.
        ''' </summary>
        Public Shared Function MarriageCertificateSerial(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Marriage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
                result = String.Empty
            Else
                result = If(String.IsNullOrEmpty(spouse.CertificateSerial), String.Empty, spouse.CertificateSerial.Trim())
            End If
            Return result
        End Function

        Public Shared Function MarriageCertificateNumber(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Marriage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
                result = String.Empty
            Else
                result = If(String.IsNullOrEmpty(spouse.CertificateNumber), String.Empty, spouse.CertificateNumber.Trim())
            End If
            Return result
        End Function

        Public Shared Function MarriageCertificateIssuer(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Marriage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
                result = String.Empty
            Else
                result = If(String.IsNullOrEmpty(spouse.CertificateIssued), String.Empty, spouse.CertificateIssued.Trim())
            End If
            Return result
        End Function

        ''' <summary>
        ''' When no divorce date is present, builds the marriage-certificate sentence, with
        ''' EmptyValue for each blank part. When a divorce date is present, returns String.Empty.
        ''' </summary>
        Public Shared Function MarriageCertificateDescription(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Marriage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
                result = String.Empty
            Else
                result = String.Format("Свидетельство о заключении брака: дата заключения {0}, серия {1}, номер {2}, выдано: {3}",
                                       If(String.IsNullOrWhiteSpace(spouse.Marriage.DateOfMarriage.Trim()), EmptyValue, spouse.Marriage.DateOfMarriage.Trim()),
                                       If(String.IsNullOrWhiteSpace(spouse.CertificateSerial), EmptyValue, spouse.CertificateSerial.Trim()),
                                       If(String.IsNullOrWhiteSpace(spouse.CertificateNumber), EmptyValue, spouse.CertificateNumber.Trim()),
                                       If(String.IsNullOrWhiteSpace(spouse.CertificateIssued), EmptyValue, spouse.CertificateIssued.Trim()))
            End If
            Return result
        End Function

        Public Shared Function DivorceDate(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Marriage Is Nothing Then
                result = String.Empty
            Else
                result = If(String.IsNullOrEmpty(spouse.Marriage.DateOfDivorce), String.Empty, spouse.Marriage.DateOfDivorce.Trim())
            End If
            Return result
        End Function

        ''' <summary>
        ''' When a divorce date is present, the divorce-certificate helpers return the shared
        ''' certificate field exactly as stored, untrimmed. Otherwise they return String.Empty.
        ''' </summary>
        Public Shared Function DivorceCertificateSerial(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Marriage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
                result = spouse.CertificateSerial
            Else
                result = String.Empty
            End If
            Return result
        End Function

        Public Shared Function DivorceCertificateNumber(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Marriage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
                result = spouse.CertificateNumber
            Else
                result = String.Empty
            End If
            Return result
        End Function

        Public Shared Function DivorceCertificateIssuer(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Marriage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
                result = spouse.CertificateIssued
            Else
                result = String.Empty
            End If
            Return result
        End Function

        ''' <summary>
        ''' Builds the divorce-certificate sentence only when DateOfDivorce holds non-whitespace
        ''' text. Blank certificate parts print EmptyValue, and present parts are trimmed.
        ''' </summary>
        Public Shared Function DivorceCertificateDescription(ByVal spouse As Spouse) As String
            Dim result As String
            If spouse.Marriage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce.Trim()) Then
                result = String.Format("Свидетельство о расторжении брака: дата расторжения {0}, серия {1}, номер {2}, выдано: {3}",
                                       If(String.IsNullOrWhiteSpace(spouse.Marriage?.DateOfDivorce.Trim()), EmptyValue, spouse.Marriage.DateOfDivorce.Trim()),
                                       If(String.IsNullOrWhiteSpace(spouse.CertificateSerial), EmptyValue, spouse.CertificateSerial.Trim()),
                                       If(String.IsNullOrWhiteSpace(spouse.CertificateNumber), EmptyValue, spouse.CertificateNumber.Trim()),
                                       If(String.IsNullOrWhiteSpace(spouse.CertificateIssued), EmptyValue, spouse.CertificateIssued.Trim()))
            Else
                result = String.Empty
            End If
            Return result
        End Function

        ''' <summary>
        ''' The null-conditional reads let a Nothing spouse or Marriage still produce text. A
        ''' missing name or date prints a long underscore placeholder, giving "____________ от
        ''' ____________".
        ''' </summary>
        Public Shared Function ContractDescription(ByVal spouse As Spouse) As String
            Dim sb As New System.Text.StringBuilder
            sb.AppendFormat("{0}", If(String.IsNullOrEmpty(spouse?.Marriage?.ContractName), "____________", spouse.Marriage.ContractName))
            ' The " № " part is left out entirely when there is no contract number, so a contract
            ' named "N" and dated "D" reads "N от D".
            If Not String.IsNullOrEmpty(spouse?.Marriage?.ContractNumber) Then
                sb.AppendFormat(" № {0}", spouse.Marriage.ContractNumber)
            End If
            sb.AppendFormat(" от {0}", If(String.IsNullOrEmpty(spouse?.Marriage?.ContractDate), "____________", spouse.Marriage.ContractDate))
            Return sb.ToString()
        End Function
    End Class
End Namespace
