' Renders an HTML table of persons held to subsidiary liability in one procedure. Each row gives
' the persons, the claim date, the claim sum and the result, and a total row follows. Rows come
' from two sources in turn: a JSON list stored in the procedure's subsidiary field, then the
' prosecution records from ProsecutionBO. Numbering runs on across both sources. Each AddRow
' overload appends one row and adds its rounded sum to a running total passed ByRef. The
' constructor fixes the money unit and the decimal places once, from the settings.
Imports System.Web.Script.Serialization
Imports System.Text
Imports OBVEVO.Common
Imports OBVEVO.Domain.Procedures

Public Class SubsidiaryTable

    Private Property _manProcID() As Guid

    ''' <summary>
    ''' Defaults for the thousand-ruble unit: divide by 1000 and show three decimals. The
    ''' constructor switches to 1 and two decimals when that setting is off.
    ''' </summary>
    Private ReadOnly _thousand As Integer = 1000
    Private ReadOnly _sumFormat As String = "{0:0.000}"
    Private ReadOnly _sumRound As Integer = 3

    Public Sub New(ByVal manprocID As Guid)

        _manProcID = manprocID
        ' For example, a claim of 1234567.89 appears as 1234.568 in thousands mode and as
        ' 1234567.89 in ruble mode.
        If Not Settings.Instance.AIsUnitThousand Then
            _thousand = 1
            _sumFormat = "{0:0.00}"
            _sumRound = 2
        End If

    End Sub

    Public Function GetSubsidiaryTable() As String
        Dim sb As New StringBuilder

        sb.Append("<table border='1' width='100%' cellpadding='3' cellspacing='0'>")
        sb.Append("<tr align='center'>")
        sb.Append("<td width='5%'>№ п/п</td>")
        sb.Append("<td width='30%'>Привлеченные к субсидиарной ответственности лица</td>")
        sb.Append("<td width='15%'>Дата предъявления требований</td>")
        ' Uses the same setting as the constructor, so the header unit matches the scaling of the
        ' figures.
        sb.AppendFormat("<td width='15%'>Сумма требований ({0}руб.)</td>", IIf(Settings.Instance.AIsUnitThousand, "тыс. ", String.Empty))
        sb.Append("<td width='35%'>Результат</td>")

        sb.Append("</tr>")

        Dim mgmProcDS As Data.ManagerProcedureDS = Data.BO.ManagerProcedureBO.GetByManProcId(_manProcID)

        Dim prosecutions As IList(Of Global.GARTARO.Subsidiary.Data.ProsecutionFull) = Nothing
        Dim prosecutionBO As Global.GARTARO.Subsidiary.Data.BO.ProsecutionBO = New Global.GARTARO.Subsidiary.Data.BO.ProsecutionBO(Data.DB.g_Connection, _manProcID)
        If prosecutionBO IsNot Nothing Then
            prosecutions = prosecutionBO.GetAllProsecutionsFull()
        End If

        ' When there are no prosecutions and no procedure row, one "not held" row is written. The
        ' jump to FIN then skips the total row.
        If (prosecutions Is Nothing OrElse Not prosecutions.Any) AndAlso mgmProcDS.ManagerProcedure.Count = 0 Then
            Call AddEmptyRow(sb)
            GoTo FIN
        End If

        Dim i As Integer = 1
        Dim sum As Decimal = 0

        If mgmProcDS.ManagerProcedure.Count > 0 Then
            Dim subsidiaryInfos As List(Of SubsidiaryInfo)
            ' Only the first procedure row's subsidiary field is read; it holds the JSON list of
            ' entries.
            subsidiaryInfos = New JavaScriptSerializer().Deserialize(Of List(Of SubsidiaryInfo))(mgmProcDS.ManagerProcedure(0).subsidiary)

            If subsidiaryInfos Is Nothing OrElse subsidiaryInfos.Count = 0 Then
                ' The placeholder row is written only if the prosecutions are empty too. In that
                ' case the total row still follows, with a blank sum.
                If prosecutions Is Nothing OrElse Not prosecutions.Any Then
                    AddEmptyRow(sb)
                End If
            Else
                ' Sorted by claim date, with entries lacking a date placed first, then by the
                ' persons text.
                subsidiaryInfos = subsidiaryInfos.OrderBy(Function(s) s.ДатаТребований).ThenBy(Function(s) s.ПривлечённыеЛица).ToList
                For Each subsidiary As SubsidiaryInfo In subsidiaryInfos
                    AddRow(sb, sum, subsidiary, i)
                    i += 1
                Next
            End If
        End If

        ' Prosecutions are appended in the order the business object returns them, numbered after
        ' the JSON rows. For example, two JSON entries and one prosecution give numbers 1, 2 and
        ' 3.
        If prosecutions IsNot Nothing AndAlso prosecutions.Any Then
            For Each prosecution As Global.GARTARO.Subsidiary.Data.ProsecutionFull In prosecutions
                AddRow(sb, sum, prosecution, i)
                i += 1
            Next
        End If

        sb.Append("<tr>")
        sb.Append("<td>&#xA0;</td>")
        sb.Append("<td>Итого:</td>")
        sb.Append("<td>&#xA0;</td>")
        ' The total cell stays blank unless the sum is positive.
        If sum > 0 Then

            ' The total is the sum of the already-rounded row amounts. For example, in thousands
            ' mode, claims of 1500 and 2250 rubles give 1.500 + 2.250 = 3.750.
            sb.AppendFormat("<td align='right'>{0}</td>", String.Format(_sumFormat, sum))
        Else
            sb.Append("<td align='right'>&#xA0;</td>")
        End If
        sb.Append("<td>&#xA0;</td>")
        sb.Append("</tr>")

' Reached either after the total row or directly from the empty case, so the table is closed on
' both paths.
FIN:
        sb.Append("</table>")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Writes five cells so that the row matches the five header columns.
    ''' </summary>
    Private Sub AddEmptyRow(ByRef sb As StringBuilder)
        sb.Append("<tr>")
        sb.Append("<td>&#xA0;</td>")
        sb.Append("<td>Лица не привлекались</td>")
        sb.Append("<td>&#xA0;</td>")
        sb.Append("<td>&#xA0;</td>")
        sb.Append("<td>&#xA0;</td>")
        sb.Append("</tr>")
    End Sub

    Private Sub AddRow(ByRef sb As StringBuilder, ByRef sum As Decimal, ByVal prosecution As Global.GARTARO.Subsidiary.Data.ProsecutionFull, ByVal num As Integer)
        sb.Append("<tr>")
        sb.AppendFormat("<td align='center'>{0}</td>", num)

        ' Names are joined with a comma and escaped, because they are placed into HTML markup.
        Dim persons As String = String.Join(", ", prosecution.GetControlPersonNames)

        sb.AppendFormat("<td>{0}</td>", XmlUtils.EscapeTags(persons))

        If prosecution.SendDate.HasValue Then
            ' ToShortDateString formats the date with the current culture.
            sb.AppendFormat("<td align='center'>{0}</td>", prosecution.SendDate.Value.ToShortDateString)
        Else
            sb.Append("<td align='center'>&#xA0;</td>")
        End If

        If prosecution.ClaimSum.HasValue Then
            sb.AppendFormat("<td align='right'>{0}</td>", String.Format(_sumFormat, prosecution.ClaimSum.Value / _thousand))
            ' Adds the quotient rounded to _sumRound places, away from zero. For example, 1234.5
            ' rubles in thousands mode gives 1.2345, which rounds to 1.235.
            sum += Math.Round(prosecution.ClaimSum.Value / _thousand, _sumRound, MidpointRounding.AwayFromZero)
        Else
            sb.Append("<td align='right'>&#xA0;</td>")
        End If

        ' A null or empty result gives a non-breaking-space cell.
        If Not String.IsNullOrEmpty(prosecution.ProsecutionResult) Then
            sb.AppendFormat("<td>{0}</td>", XmlUtils.EscapeTags(prosecution.ProsecutionResult))
        Else
            sb.Append("<td>&#xA0;</td>")
        End If

        sb.Append("</tr>")
    End Sub
    ''' <summary>
    ''' Handles one entry from the stored JSON list and follows the same column layout, scaling and
    ''' running total as the prosecution overload.
    ''' </summary>
    Private Sub AddRow(ByRef sb As StringBuilder, ByRef sum As Decimal, ByVal subsidiary As SubsidiaryInfo, ByVal num As Integer)

        sb.Append("<tr>")
        sb.AppendFormat("<td align='center'>{0}</td>", num)
        sb.AppendFormat("<td>{0}</td>", XmlUtils.EscapeTags(subsidiary.ПривлечённыеЛица))

        If subsidiary.ДатаТребований.HasValue Then
            sb.AppendFormat("<td align='center'>{0}</td>", subsidiary.ДатаТребований.Value.ToShortDateString)
        Else
            sb.Append("<td align='center'>&#xA0;</td>")
        End If

        If subsidiary.СуммаТребований.HasValue Then
            sb.AppendFormat("<td align='right'>{0}</td>", String.Format(_sumFormat, subsidiary.СуммаТребований.Value / _thousand))
            sum += Math.Round(subsidiary.СуммаТребований.Value / _thousand, _sumRound, MidpointRounding.AwayFromZero)
        Else
            sb.Append("<td align='right'>&#xA0;</td>")
        End If

        ' The result is written without the empty check that the prosecution overload makes.
        sb.AppendFormat("<td>{0}</td>", XmlUtils.EscapeTags(subsidiary.Результат))

        sb.Append("</tr>")
    End Sub
End Class
