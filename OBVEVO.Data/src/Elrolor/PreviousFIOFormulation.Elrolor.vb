Imports GARTARO.NameDeclension.Core
Imports Newtonsoft.Json
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Declension

Namespace BO.Deptor

    ''' <summary>
    ''' The wording of a citizen debtor's previous names (Deptor.previous_fio_list, a JSON list of
    ''' DebtorFIO): "ранее имевшая фамилию Петрова; ФИО Сидорова Анна Ивановна". A previous name
    ''' is told by the parts that differ from the current one, or (fullNames) always as a whole.
    ''' </summary>
    Public NotInheritable Class PreviousFIOFormulation

        Private Sub New()
        End Sub

        Public Shared Function GetFullFormulation(ByVal row As DeptorDS.DeptorRow, Optional ByVal fullNames As Boolean = False) As String
            Return GetFullFormulation(Current(row), Previous(row), fullNames, IsWoman(row))
        End Function

        Public Shared Function GetFullFormulation(ByVal current As DebtorFIO, ByVal previous As List(Of DebtorFIO), ByVal fullNames As Boolean) As String
            Dim middle As String = If(current.Middlename, String.Empty).Trim().ToLower()
            Return GetFullFormulation(current, previous, fullNames, middle.EndsWith("на") OrElse middle.EndsWith("кызы"))
        End Function

        Private Shared Function GetFullFormulation(ByVal current As DebtorFIO, ByVal previous As List(Of DebtorFIO), ByVal fullNames As Boolean, ByVal woman As Boolean) As String
            Dim items As String = Formulation(current, previous, fullNames)
            Return If(items = String.Empty, String.Empty, If(woman, "ранее имевшая ", "ранее имевший ") & items)
        End Function

        ''' <summary>The previous names without the opening words.</summary>
        Public Shared Function GetFormulationEnd(ByVal row As DeptorDS.DeptorRow, Optional ByVal fullNames As Boolean = False) As String
            Return Formulation(Current(row), Previous(row), fullNames)
        End Function

        ''' <summary>The previous whole names declined in the case, "; " between them.</summary>
        Public Shared Function GetFormulationEndToPadezh(ByVal row As DeptorDS.DeptorRow, ByVal padezh As Padezh) As String
            Dim decliner = DeclinerFactory.CreateForPerson()
            Return String.Join("; ", Previous(row).Where(Function(fio) fio.ToString().Trim() <> String.Empty).
                Select(Function(fio) DeclensionUtils.GetFullName(decliner.GetDeclensionByName(fio.Lastname, fio.Firstname, fio.Middlename, IsWoman(row)), padezh)))
        End Function

        Private Shared Function Formulation(ByVal current As DebtorFIO, ByVal previous As IEnumerable(Of DebtorFIO), ByVal fullNames As Boolean) As String
            Dim items As New List(Of String)
            For Each fio As DebtorFIO In If(previous, Enumerable.Empty(Of DebtorFIO)())
                Dim name As String = fio.ToString().Trim()
                If name = String.Empty OrElse fio.Equals(current) Then Continue For
                Dim parts As New List(Of String)
                If Not fullNames Then
                    If Differs(fio.Lastname, current.Lastname) Then parts.Add("фамилию " & fio.Lastname.Trim())
                    If Differs(fio.Firstname, current.Firstname) Then parts.Add("имя " & fio.Firstname.Trim())
                    If Differs(fio.Middlename, current.Middlename) Then parts.Add("отчество " & fio.Middlename.Trim())
                End If
                items.Add(If(fullNames OrElse parts.Count <> 1, "ФИО " & name, parts(0)))
            Next
            Return String.Join("; ", items)
        End Function

        Private Shared Function Differs(ByVal previous As String, ByVal current As String) As Boolean
            Return Not String.Equals(If(previous, String.Empty).Trim(), If(current, String.Empty).Trim(), StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function Current(ByVal row As DeptorDS.DeptorRow) As DebtorFIO
            Return New DebtorFIO() With {
                .Lastname = If(row.Islast_nameNull(), String.Empty, row.last_name),
                .Firstname = If(row.Isfirst_nameNull(), String.Empty, row.first_name),
                .Middlename = If(row.Ismiddle_nameNull(), String.Empty, row.middle_name)}
        End Function

        Private Shared Function Previous(ByVal row As DeptorDS.DeptorRow) As List(Of DebtorFIO)
            If row.Isprevious_fio_listNull() OrElse row.previous_fio_list.Trim() = String.Empty Then Return New List(Of DebtorFIO)
            Return If(JsonConvert.DeserializeObject(Of List(Of DebtorFIO))(row.previous_fio_list), New List(Of DebtorFIO))
        End Function

        Private Shared Function IsWoman(ByVal row As DeptorDS.DeptorRow) As Boolean
            Return Not row.IssexNull() AndAlso Not row.sex
        End Function

    End Class

End Namespace
