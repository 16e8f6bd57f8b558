' Holds one creditor register row as named text fields and fills them by matching each source
' column's header text to a field. The constructor only stores the table and the raw row, so
' FillFromRows must be called before the fields hold data. For each position, the table's
' HandsIndex gives that column's place in the row and Hand gives its header text, so the two must
' line up by position. Fields whose column is absent or whose header is not recognised keep their
' empty-string default.
Imports OBVEVO.Common

Namespace App.CreditorImport
    Friend Class CreditorRecord
        Public Notes As String = String.Empty
        Public ItemNumber As String = String.Empty
        Public CreditorName As String = String.Empty
        Public PassportData As String = String.Empty
        Public NoticeAddress As String = String.Empty
        Public LegalAddress As String = String.Empty
        Public BankDetails As String = String.Empty
        Public Director As String = String.Empty
        Public RegisterNumber As String = String.Empty
        Public ClaimNumber As String = String.Empty
        Public ClaimOriginDate As String = String.Empty
        Public RegisterEntryDate As String = String.Empty
        Public ObligationType As String = String.Empty
        Public ClaimAmount As String = String.Empty
        Public CourtDeterminationDetails As String = String.Empty
        Public ClaimBasisDocument As String = String.Empty
        Public Section3Part1Reference As String = String.Empty
        Public RepaymentDate As String = String.Empty
        Public ExclusionDate As String = String.Empty
        Public ExclusionGrounds As String = String.Empty
        Public PledgeAgreement As String = String.Empty
        Public Section1Reference As String = String.Empty
        Public Section2Reference As String = String.Empty
        Public ChangeMark As String = String.Empty
        Public InterestRate As String = String.Empty
        Public InterestPeriod As String = String.Empty
        Public InterestClaimNumber As String = String.Empty
        Public InterestClaimAmount As String = String.Empty

        ''' <summary>
        ''' Supplies both HandsIndex and Hand, which FillFromRows reads together by the same
        ''' position.
        ''' </summary>
        Private _table As OBVEVO.Interop.ImportCreditorTable
        ''' <summary>
        ''' Raw cell values of one row, addressed by the column positions stored in the table's
        ''' HandsIndex.
        ''' </summary>
        Private _row As ArrayList

        ''' <summary>
        ''' Only stores references; no field is filled until FillFromRows runs.
        ''' </summary>
        Public Sub New(ByVal table As OBVEVO.Interop.ImportCreditorTable, ByVal row As ArrayList)
            _table = table
            _row = row
        End Sub

        Public Sub FillFromRows()
            ' Loops over HandsIndex, so Hand needs at least as many entries, and every
            ' non-negative index must fall inside the row or the lookup fails.
            For index As Integer = 0 To _table.HandsIndex.Count - 1
                ' A negative index marks a header with no matching column, so its field is skipped
                ' and stays empty.
                If _table.HandsIndex(index) >= 0 Then
                    ' Trims whitespace and then strips leading and trailing dashes, commas and
                    ' semicolons, so " 12,5; " becomes "12,5" and a cell holding only " - "
                    ' becomes an empty string.
                    Dim value As String = CStr(_row(CInt(_table.HandsIndex(index))).Trim().Trim("-,;".ToCharArray()))
                    ' The second element of each Hand entry is the header text that chooses the
                    ' target field.
                    Dim header As String = CStr(_table.Hand(index)(1))
                    ' Headers must match exactly. A header matching no case is ignored, and if two
                    ' columns share a header, the later column overwrites the earlier value.
                    Select Case header
                        Case "Имя кредитора"
                            CreditorName = value
                        Case "Паспортные данные"
                            PassportData = value
                        Case "Адрес кредитора для почтовых уведомлений"
                            NoticeAddress = value
                        Case "Местонахождение юрид. лица"
                            LegalAddress = value
                        Case "Банковские реквизиты"
                            BankDetails = value
                        Case "Руководитель"
                            Director = value
                        Case "№ кредитора по реестру"
                            RegisterNumber = value
                        Case "Номер пункта"
                            ItemNumber = value
                        Case "№ требования по реестру"
                            ClaimNumber = value
                        Case "Дата возникновения требования"
                            ' The four date columns are passed through Parser.GetData instead of
                            ' being stored as read.
                            ClaimOriginDate = Parser.GetData(value)
                        Case "Дата внесения записи в реестр"
                            RegisterEntryDate = Parser.GetData(value)
                        Case "Вид обязательства"
                            ObligationType = value
                        Case "Размер требования в рублях"
                            ClaimAmount = value
                        Case "Реквизиты документа, являющегося основанием возникновения требования"
                            ClaimBasisDocument = value
                        Case "Реквизиты определения арбитражного суда о включении требования в реестр"
                            CourtDeterminationDetails = value
                        Case "Ссылка на часть 1 раздела 3 реестра"
                            Section3Part1Reference = value
                        Case "Дата погашения"
                            RepaymentDate = Parser.GetData(value)
                        Case "Дата исключения из реестра"
                            ExclusionDate = Parser.GetData(value)
                        Case "Основания исключения из реестра"
                            ExclusionGrounds = value
                        Case "Отметка о внесении изменений"
                            ChangeMark = value
                        Case "Реквизиты договора залога"
                            PledgeAgreement = value
                        Case "Ссылка на раздел 1 реестра"
                            Section1Reference = value
                        Case "Ссылка на раздел 2 реестра"
                            Section2Reference = value
                        Case "Ставка начисляемого процента"
                            InterestRate = value
                        Case "Период начисления процентов"
                            InterestPeriod = value
                        Case "Номер требования по процентам по реестру"
                            InterestClaimNumber = value
                        Case "Размер требования по процентам"
                            InterestClaimAmount = value
                    End Select
                End If
            Next
        End Sub
    End Class
End Namespace
