Namespace CreditorClaims
Friend Class ChecksumFormatter

#Region "Methods"

    ''' <summary>
    ''' Подсчет ккс
    ''' </summary>
    ''' <param name="DayNumber">Число</param>
    ''' <param name="TerminalDocumentCode">Код ТД</param>
    ''' <param name="Registrar">Ответственный</param>
    ''' <param name="Code">Код</param>
    ''' <param name="YearNumber">Год</param>
    ''' <param name="MonthNumber">Месяц</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ComputeChecksumCode(ByVal DayNumber As Integer, ByVal TerminalDocumentCode As String, ByVal Registrar As String, ByVal Code As String, ByVal YearNumber As Integer, ByVal MonthNumber As Integer) As String
        Dim lsCaseBookCheckSumma As String = String.Format("D{0} {1} {2} {3} M{4} Y{5}", CStr(DayNumber), TerminalDocumentCode.ToUpper, Registrar.ToUpper, Code.ToUpper, CStr(MonthNumber), CStr(YearNumber))

        Dim lCrc32 As New ICSharpCode.SharpZipLib.Checksum.Crc32
        lCrc32.Update(System.Text.Encoding.Default.GetBytes(lsCaseBookCheckSumma))

        ComputeChecksumCode = lCrc32.Value.ToString.PadLeft(10, "0"c)
    End Function

    ''' <summary>
    ''' Преобразование номера для вывода
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FormatPhoneNumber(ByVal value As String) As String
        Return String.Format("{0}-{1}-{2}", value.Substring(0, 3), value.Substring(3, 3), value.Substring(6, 4))
    End Function

#End Region

End Class
End Namespace
