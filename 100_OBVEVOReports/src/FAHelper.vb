' Turns financial-analysis series into PNG chart files and HTML table fragments. CreateD picks a
' pie, cross-table or date-line chart builder from its flags, saves the PNG under savepath and
' returns only the file name. FillDateStructureHTML lays a date-value series out as pairs of date
' and value rows, six columns each. AddString, AddStringSmart and GetDateInHtml append rows or
' cells to a StringBuilder the caller owns. The module counter gs is shared by every CreateD call.
Imports System.Drawing
Imports System.Text

Module FAHelper

    ''' <summary>
    ''' Counter bumped once per saved image and placed in the file name next to the tick count, so
    ''' two images made within the same tick still get different names.
    ''' </summary>
    Friend gs As ULong = 0

    Public Function CreateD(ByVal guid As String, ByVal chartSeries As Object, ByVal savepath As String, ByVal param_name As String, Optional ByVal isdouble As Boolean = False, Optional ByVal IsPercent As Boolean = False, Optional ByVal IsPie As Boolean = False, Optional ByVal is_change As Boolean = True, Optional ByVal IsCrossTable As Boolean = False) As String
        Dim font As New Font(Common.Settings.Instance.AFontFamily, Common.Settings.Instance.AFontSize, FontStyle.Bold, GraphicsUnit.Point, 204)
        Dim picture As Bitmap
        ' IsPie takes precedence over IsCrossTable, and isdouble over IsPercent. chartSeries must
        ' be a NameValueSeries, CrossValue or DateValueSeries to match, otherwise CType throws.
        If IsPie Then
            Dim nvs As NameValueSeries = CType(chartSeries, NameValueSeries)
            picture = ImageUtils.CreatePieImage(640, 240, guid, font, nvs, "", False)
        ElseIf (IsCrossTable) Then
            picture = ImageUtils.CreateCrossGraphImage(640, 480, guid, font, CType(chartSeries, CrossValue))
        Else
            Dim dvs As DateValueSeries = CType(chartSeries, DateValueSeries)
            ' Doubles get two decimals, percents use the "P" format, which scales by 100, and
            ' everything else is shown as a grouped integer.
            If isdouble Then
                picture = ImageUtils.CreateGraphImage(640, 480, guid, font, dvs, "{0:#,###,##0.00}")
            ElseIf IsPercent Then
                picture = ImageUtils.CreateGraphImage(640, 480, guid, font, dvs, "{0:P}")
            Else
                picture = ImageUtils.CreateGraphImage(640, 480, guid, font, dvs, "{0:#,###,###,###,##0}")
            End If
        End If

        Dim ms As New IO.MemoryStream
        Try
            picture.Save(ms, Drawing.Imaging.ImageFormat.Png)
            ms.Flush()

            gs += 1

            ' For param_name "X" and counter 3 the name is "faX" followed by the ticks and
            ' "_3.png". The caller gets this bare name, not the full path.
            Dim s As String = String.Format("fa{0}{1}_{2}.png", param_name, BaseGenerator.TimeProvider.Now.Ticks, gs)

            ' OpenOrCreate does not truncate an existing file, so distinct names matter.
            Dim sw As New IO.FileStream(IO.Path.Combine(savepath, s), IO.FileMode.OpenOrCreate)
            Try
                ' The length must fit in an Integer because both CInt and FileStream.Write take an
                ' Integer count.
                If ms.Length >= Integer.MaxValue Then
                    Throw New Exception("Размер картинки больше 2Г.")
                Else
                    ' GetBuffer can be longer than the data, so only the first Length bytes are
                    ' written.
                    sw.Write(ms.GetBuffer(), 0, CInt(ms.Length))
                End If
            Finally
                sw.Close()
            End Try

            Return s
        Finally
            ms.Close()
            picture.Dispose()
            font.Dispose()
        End Try
    End Function

    'Created for displaying HTML code
    Public Sub FillDateStructureHTML(ByRef PSB As StringBuilder, ByVal history As DateValueSeries, Optional ByVal isPercent As Boolean = False, Optional ByVal isZeroReplace As Boolean = False)
        Dim header_array As New ArrayList
        Dim values_array As New ArrayList
        Dim s As String = ""
        Dim i As Integer = 0
        s = "<tr bgcolor=#E8E8E8><td width=100 align=center>периоды</td>"
        For i = 0 To history.Count - 1
            ' Every sixth date closes a row, so 14 dates give rows of 6, 6 and 2.
            If (i + 1) Mod 6 = 0 Then
                s = s & "<td width=100 align=center>" & history(i).Date.ToString("dd.MM.yy") & "</td></tr>" & vbNewLine
                header_array.Add(s)
                s = "<tr bgcolor=#E8E8E8><td width=100 align=center>периоды</td>"
            Else
                s = s & "<td width=100 align=center>" & history(i).Date.ToString("dd.MM.yy") & "</td>"
            End If
        Next
        ' After the loop i equals history.Count, and zero dates produce no rows at all. A final
        ' partial row is padded with a colspan cell only if a full row came before it, so 14 dates
        ' end with 2 cells plus colspan 4, while 4 dates get no padding.
        If (i Mod 6 <> 0) Then
            If (header_array.Count > 0) Then
                s = s & "<td colspan=" & CStr(6 - (i Mod 6)) & ">&nbsp;</td>"
            End If
            s = s & "</tr>" & vbNewLine
            header_array.Add(s)
        End If
        i = 0
        s = "<tr><td width=100 align=center>значение</td>"
        For i = 0 To history.Count - 1
            Dim value As String
            Dim tempval As Double
            tempval = history(i).Value
            ' A value of 0.125 becomes 12.5 and is shown as "12.5%".
            If (isPercent) Then
                tempval = tempval * 100
            End If
            ' Zero and negative values show as "-", and the percent sign is never added to the
            ' dash.
            If (isZeroReplace) Then
                If (tempval > 0) Then
                    value = tempval.ToString
                Else
                    value = "-"
                End If
            Else
                value = tempval.ToString
            End If

            If (isPercent) AndAlso (value <> "-") Then
                value = value & "%"
            End If

            If (i + 1) Mod 6 = 0 Then
                s = s & "<td align=center>" & value & "</td></tr>" & vbNewLine
                values_array.Add(s)
                s = "<tr><td align=center>значение</td>"
            Else
                s = s & "<td align=center>" & value & "</td>"
            End If
        Next
        If (i Mod 6 <> 0) Then
            If (values_array.Count > 0) Then
                s = s & "<td colspan=" & CStr(6 - (i Mod 6)) & ">&nbsp;</td>"
            End If
            s = s & "</tr>" & vbNewLine
            values_array.Add(s)
        End If

        PSB.Append("<table border=""1"" cellspacing=""0"" cellpadding=""3"">")
        ' Both loops split at the same positions, so header_array and values_array have equal
        ' counts and are emitted in pairs.
        Dim m As Integer = header_array.Count
        For j As Integer = 0 To m - 1
            PSB.Append(header_array(j))
            PSB.Append(values_array(j))
        Next
        PSB.Append("</table>")
    End Sub

    'Created for displaying HTML code
    Public Sub AddString(ByVal name As String, ByRef PSB As StringBuilder, ByRef header_array As ArrayList, ByRef values_array As ArrayList)
        ' i walks values_array in step with header_array, so values_array needs at least as many
        ' entries. Only the first header gets class=firstrow instead of class=inner.
        Dim i As Integer = 0 'to replace first row
        Dim s As String = ""
        PSB.Append("<tr>")
        PSB.Append("<td>" & name & "</td><td valign=center align=center><table border=1 rules=rows class=inner>")
        For Each str As String In header_array
            If (i = 0) Then
                s = s & str.Replace("class=inner", "class=firstrow")
            Else
                s = s & str
            End If
            s = s & CStr(values_array(i))
            i += 1
        Next
        PSB.Append(s & "</table></td></tr>")
    End Sub

    'Created for displaying HTML code
    Public Sub AddStringSmart(ByVal PSB As StringBuilder, ByVal Name As String, ByVal Value As Double, ByVal ItemsSum As Double, ByVal GroundSum As Double, _
                      Optional ByVal dasx As Boolean = False)
        ' Writes the name, the formatted value, then the value's share of ItemsSum and of
        ' GroundSum as percentages rounded to two places. Value 250 with ItemsSum 1000 gives 25
        ' before formatting.
        PSB.Append("<tr>")
        PSB.Append("<td>" + Name + "</td>")
        PSB.Append("<td>" + Common.Util.FormatCurrency(Value) + "</td>")
        If (dasx) Then
            PSB.Append("<td align=""center"">&mdash;</td>")
        Else
            ' Adding Double.Epsilon keeps a zero value over a zero sum at 0 instead of NaN, and it
            ' has no visible effect on nonzero sums.
            PSB.Append("<td>" + Common.Util.FormatCurrency(Math.Round(Value / (ItemsSum + Double.Epsilon) * 100, 2)) + "%</td>")
        End If
        PSB.Append("<td>" + Common.Util.FormatCurrency(Math.Round(Value / (GroundSum + Double.Epsilon) * 100, 2)) + "%</td>")
    End Sub

    ''' <summary>
    ''' Rounds the value to two places. Prev is shown in parentheses only when it is not negative,
    ''' so the default -1 hides it: 3.14159 with Prev 2 gives "3.14 (2)". LastData closes the row.
    ''' </summary>
    Public Function GetDateInHtml(ByVal Value As Double, Optional ByVal LastData As Boolean = False, Optional ByVal Prev As Double = -1) As String
        Dim res As String = "<td class=inner width=100 align=center>" & System.Math.Round(Value, 2).ToString()
        If (Prev >= 0) Then
            res = res & " (" & Prev.ToString & ")"
        End If
        res = res & "</td>"
        If (LastData) Then
            res = res & "</tr>" & vbNewLine
        End If
        Return res
    End Function

End Module
