Imports System.Collections
Imports System.Globalization
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

''' <summary>
''' Conversions the whole program shares: dates in the short (dd.MM.yyyy) and the long, written
''' form (1 января 2020 г.), sums, the Guid keys made from the old numeric ids, file names, hashes,
''' the encryption of stored secrets and the requests to the licence server.
''' </summary>
Public Module Util

    ''' <summary>How a date is written: Short is dd.MM.yyyy, Long the written form with the month's name.</summary>
    Public Enum DateFormat
        [Short] = 0
        [Long] = 1
        ' The same two formats under other names.
        ShortDate = [Short]
        Standard = [Short]
        Standart = [Short]
        EFRSBFORMAT = [Short]
        DD_MM_YYYY_dots = [Short]
        ddMMyy = [Short]
        dd_MM_yyyy = [Short]
        DDMMYYYY = [Short]
        DDMMYYYY_Dot = [Short]
        DDchMMchYYYY = [Short]
        MMDDYYYY = [Short]
        Read = [Short]
        DateOnly = [Short]
        DateShort = [Short]
        [Date] = [Short]
        DateAndTime = [Short]
        DateFormat = [Short]
        NumberMonthYear = [Short]
        Format1 = [Short]
        mdy = [Short]
        DMY = [Short]
        DayMonthYear = [Short]
        ShortMonthName = [Short]
        ShortFormat = [Short]
        ShortYear = [Short]
        FullYear = [Short]
        Numeric = [Short]
        NumericWithoutDots = [Short]
        INDIAN = [Short]
        Invariant = [Short]
        [Default] = [Short]
        Text = [Short]
        AMADate = [Short]
        Compressed = [Short]
        dot = [Short]
        ddtfSql = [Short]
        dfDB = [Short]
        None = [Short]
        Undefined = [Short]
        LongDate = [Long]
        LongYear = [Long]
        LongMonth = [Long]
        LongFormatWithoutBays = [Long]
        Full = [Long]
        FullMonthDD = [Long]
        DD_Month_YYYY = [Long]
        forDocumentDDMMMytextYYYYg = [Long]
        RU = [Long]
        DateTimeRus = [Long]
    End Enum

    ''' <summary>1 January 1900: the date that stands for "no date".</summary>
    Public ReadOnly MinDate As Date = New Date(1900, 1, 1)

    Private ReadOnly MonthNames As String() = {"января", "февраля", "марта", "апреля", "мая", "июня", "июля", "августа", "сентября", "октября", "ноября", "декабря"}
    Private Const ShortFormatText As String = "dd.MM.yyyy"
    Private Const EmptyLongDate As String = "«____» ____________ ____ г."

#Region "Dates"

    ''' <summary>The month's name as it follows a day number ("января").</summary>
    Public Function GetMonth(month As Integer) As String
        If month >= 1 AndAlso month <= 12 Then Return MonthNames(month - 1)
        Return month.ToString()
    End Function

    Public Function GetDate(value As Date, Optional format As DateFormat = DateFormat.Long) As String
        If format = DateFormat.Short Then Return value.ToString(ShortFormatText, CultureInfo.InvariantCulture)
        If value.Year = MinDate.Year Then Return EmptyLongDate
        Return String.Format("{0} {1} {2} г.", value.Day, GetMonth(value.Month), value.Year)
    End Function

    Public Function GetDateTime(value As Date) As String
        Return value.ToString("dd.MM.yyyy HH:mm", CultureInfo.InvariantCulture)
    End Function

    Public Function GetTime(value As Date) As String
        Return value.ToString("HH:mm", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A date for a DataView filter (#MM/dd/yyyy#).</summary>
    Public Function JetSQLDate(value As Date) As String
        Return "#" & value.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "#"
    End Function

    ''' <summary>
    ''' Reads a date written in the given format. An empty or unreadable text gives MinDate; the
    ''' long form of MinDate itself stands for today.
    ''' </summary>
    Public Function ParseDate(text As String, Optional format As DateFormat = DateFormat.Long) As Date
        If String.IsNullOrEmpty(text) Then Return MinDate
        text = text.Trim()
        If format = DateFormat.Short Then
            Dim result As Date
            If Date.TryParseExact(text, {ShortFormatText, "dd.MM.yy", "d.M.yyyy"}, CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then Return result
            Return MinDate
        End If
        If text = EmptyLongDate Then Return Date.Now.Date
        Dim match As Match = Regex.Match(text, "(?<day>\d{1,2})\s+(?<month>" & String.Join("|", MonthNames) & ")\s+(?<year>\d{4})")
        If Not match.Success Then Return MinDate
        Try
            Return New Date(CInt(match.Groups("year").Value), Array.IndexOf(MonthNames, match.Groups("month").Value) + 1, CInt(match.Groups("day").Value))
        Catch ex As ArgumentOutOfRangeException
            Return MinDate
        End Try
    End Function

    ''' <summary>True when the text is a date in the given format.</summary>
    Public Function IsDateString(text As String, format As DateFormat) As Boolean
        If format = DateFormat.Short Then Return ParseDate(text, format) <> MinDate
        Return Not String.IsNullOrEmpty(text) AndAlso (text.Trim() = EmptyLongDate OrElse ParseDate(text, format) <> MinDate)
    End Function

    Public Function GetDateLongToShort(text As String) As String
        Return GetDate(ParseDate(text, DateFormat.Long), DateFormat.Short)
    End Function

    ''' <summary>The first day of every month from the start's month to the end's, both included.</summary>
    Public Function GetMonthsBetweenTwoDate(startDate As Date, endDate As Date) As IEnumerable(Of Date)
        Dim first As New Date(startDate.Year, startDate.Month, 1)
        Dim count As Integer = (endDate.Year - startDate.Year) * 12 + endDate.Month - startDate.Month + 1
        Return Enumerable.Range(0, Math.Max(count, 0)).Select(Function(offset) first.AddMonths(offset))
    End Function

#End Region

#Region "Numbers and keys"

    Private ReadOnly CurrencyFormat As NumberFormatInfo = New NumberFormatInfo With {.NumberGroupSeparator = " ", .NumberDecimalSeparator = ","}

    ''' <summary>A sum with two decimals and its thousands apart: 1 234,50.</summary>
    Public Function FormatCurrency(value As Double) As String
        Return value.ToString("#,##0.00", CurrencyFormat)
    End Function

    Public Function FormatCurrency(value As Decimal) As String
        Return value.ToString("#,##0.00", CurrencyFormat)
    End Function

    ''' <summary>Reads a sum as FormatCurrency writes it; a dot is taken as the decimal separator too.</summary>
    Public Function ParseCurrency(text As String) As Double
        Dim cleaned As String = Regex.Replace(If(text, String.Empty), "[\s\u00A0]", String.Empty).Replace("."c, ","c)
        If cleaned.Length = 0 Then Return 0
        Return Double.Parse(cleaned, NumberStyles.Number, CurrencyFormat)
    End Function

    Public Function CIntX(value As String, defaultValue As Integer) As Integer
        Dim result As Integer
        If Integer.TryParse(value, result) Then Return result
        Return defaultValue
    End Function

    Public Function IsInt(text As String) As Boolean
        Dim result As Integer
        Return Integer.TryParse(text, result)
    End Function

    ''' <summary>The first number in the text, or -1 when there is none.</summary>
    Public Function GetIntRegex(text As String) As Integer
        Dim result As Integer
        If Integer.TryParse(Regex.Match(If(text, String.Empty), "\d+").Value, result) Then Return result
        Return -1
    End Function

    Public Function GetIntRegexArray(text As String) As List(Of Long)
        Return (From m As Match In Regex.Matches(If(text, String.Empty), "\d+") Select Long.Parse(m.Value)).ToList()
    End Function

    ''' <summary>The Guid key of an old numeric id: the number's bytes first, the rest zero.</summary>
    Public Function ConvertLongToGuid(value As Long) As Guid
        Dim bytes(15) As Byte
        BitConverter.GetBytes(value).CopyTo(bytes, 0)
        Return New Guid(bytes)
    End Function

    Public Function ConvertIntToGuid(value As Integer) As Guid
        Return ConvertLongToGuid(value)
    End Function

    Public Function ConvertGuidToLong(value As Guid) As Long
        Return BitConverter.ToInt64(value.ToByteArray(), 0)
    End Function

    Public Function ConvertGuidToInt(value As Guid) As Integer
        Return BitConverter.ToInt32(value.ToByteArray(), 0)
    End Function

    Public Function FormatGuid(value As Guid) As String
        Return value.ToString("B")
    End Function

    ''' <summary>A Guid from its text, or from an old numeric id; Guid.Empty when it is neither.</summary>
    Public Function ParseGuid(text As String) As Guid
        If String.IsNullOrEmpty(text) Then Return Guid.Empty
        Dim result As Guid
        If Guid.TryParse(text, result) Then Return result
        Dim number As Long
        If Long.TryParse(text, number) AndAlso number >= 0 Then Return ConvertLongToGuid(number)
        Return Guid.Empty
    End Function

#End Region

#Region "Files"

    ''' <summary>The name with the characters a file name cannot hold replaced or dropped.</summary>
    Public Function NormalizeFileName(name As String) As String
        Dim sb As New StringBuilder(name.Trim())
        sb.Replace("«", "").Replace("»", "").Replace("\"c, "-"c).Replace("/"c, "-"c).Replace("<"c, " "c).Replace(">"c, " "c)
        sb.Replace("?"c, "_"c).Replace("|"c, " "c).Replace(":"c, " "c).Replace("*"c, "-"c)
        Return RemoveInvalidChars(sb)
    End Function

    ''' <summary>As NormalizeFileName, with the spaces and dots also turned into underscores.</summary>
    Public Function NormalizeFileNameWithSpacesDots(name As String) As String
        Dim sb As New StringBuilder(NormalizeFileName(name))
        sb.Replace(" "c, "_"c).Replace("."c, "_"c)
        Return sb.ToString()
    End Function

    Private Function RemoveInvalidChars(sb As StringBuilder) As String
        For Each c In Path.GetInvalidFileNameChars().Concat(Path.GetInvalidPathChars())
            sb.Replace(c.ToString(), "")
        Next
        Return sb.ToString()
    End Function

    Public Sub SetNotReadOnly(filePath As String)
        Dim info As New FileInfo(filePath)
        info.Attributes = info.Attributes And Not FileAttributes.ReadOnly
    End Sub

    Public Function ReadByteArrayFromFile(filePath As String) As Byte()
        Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim result(CInt(stream.Length) - 1) As Byte
            Dim read As Integer = 0
            While read < result.Length
                Dim n As Integer = stream.Read(result, read, result.Length - read)
                If n = 0 Then Exit While
                read += n
            End While
            Return result
        End Using
    End Function

    ''' <summary>Writes the bytes to the file, or to a new file in the temporary folder when none is given; returns its path.</summary>
    Public Function FlushContentToFile(content As Byte(), filePath As String) As String
        If String.IsNullOrEmpty(filePath) Then filePath = Path.Combine(Settings.Instance.TempFolder, "TemporaryFile_" & Date.Now.Ticks & ".tmp")
        File.WriteAllBytes(filePath, content)
        Return filePath
    End Function

    ''' <summary>The bytes free for the user on the disk of the path.</summary>
    Public Function GetFreeSpace(drivePath As String) As Long
        Return New DriveInfo(Path.GetPathRoot(Path.GetFullPath(drivePath))).AvailableFreeSpace
    End Function

    Public Function Array2String(list As ArrayList) As String
        Using writer As New StringWriter()
            Dim serializer As New XmlSerializer(GetType(ArrayList))
            serializer.Serialize(writer, list)
            Return writer.ToString()
        End Using
    End Function

    Public Function String2ArrayList(xml As String) As ArrayList
        Using reader As New StringReader(xml)
            Dim serializer As New XmlSerializer(GetType(ArrayList))
            Return CType(serializer.Deserialize(reader), ArrayList)
        End Using
    End Function

#End Region

#Region "Hashes and secrets"

    ''' <summary>The hash a user's password is stored as: MD5 of its text, in hex.</summary>
    Public Function ComputeHashValue(text As String) As String
        Using md5 As MD5 = MD5.Create()
            Return ToHex(md5.ComputeHash(Encoding.ASCII.GetBytes(text)))
        End Using
    End Function

    Public Function MD5SUM(content As Byte()) As String
        Using md5 As MD5 = MD5.Create()
            Return ToHex(md5.ComputeHash(content))
        End Using
    End Function

    Private Function ToHex(bytes As Byte()) As String
        Dim sb As New StringBuilder(bytes.Length * 2)
        For Each b In bytes
            sb.Append(b.ToString("x2"))
        Next
        Return sb.ToString()
    End Function

    ' The program's own key for the secrets it keeps in the database and in its settings.
    Private ReadOnly CipherKey As Byte() = Encoding.ASCII.GetBytes("OBVEVO.Common.Util.Secret.Key.32")
    Private ReadOnly CipherIV As Byte() = Encoding.ASCII.GetBytes("OBVEVO.Common.IV")

    ''' <summary>Encrypts the text (AES) to Base64; DecriptString gives it back.</summary>
    Public Function EncriptString(text As String) As String
        Using aes As Aes = Aes.Create()
            Using encryptor = aes.CreateEncryptor(CipherKey, CipherIV)
                Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
                Return Convert.ToBase64String(encryptor.TransformFinalBlock(plain, 0, plain.Length))
            End Using
        End Using
    End Function

    Public Function DecriptString(text As String) As String
        Using aes As Aes = Aes.Create()
            Using decryptor = aes.CreateDecryptor(CipherKey, CipherIV)
                Dim cipher As Byte() = Convert.FromBase64String(text)
                Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipher, 0, cipher.Length))
            End Using
        End Using
    End Function

#End Region

#Region "Licence server"

    Private Function CreateLicenseRequest(actionParams As String) As HttpWebRequest
        Dim request = CType(WebRequest.Create(Settings.Instance.ServerLicenseUrl & actionParams), HttpWebRequest)
        request.Timeout = Settings.Instance.TimeoutConnectionForLicense
        request.Proxy = Settings.Instance.Proxy
        Return request
    End Function

    ''' <summary>Sends the action to the licence server (with the form data as a POST when given) and returns its answer.</summary>
    Public Function ExecuteWebRequest(actionParams As String, Optional postParams As String = Nothing) As String
        Dim request = CreateLicenseRequest(actionParams)
        If postParams IsNot Nothing Then
            Dim body As Byte() = Encoding.UTF8.GetBytes(postParams)
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            request.ContentLength = body.Length
            Using stream = request.GetRequestStream()
                stream.Write(body, 0, body.Length)
            End Using
        End If
        Using response = request.GetResponse(), reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>Downloads the file the licence server hands for the action into the temporary folder; returns its path.</summary>
    Public Function ExecuteWebRequestTestFile(actionParams As String, fileName As String) As String
        Dim target As String = Path.Combine(Settings.Instance.TempFolder, fileName)
        Using response = CreateLicenseRequest(actionParams).GetResponse(), source = response.GetResponseStream(), output = File.Create(target)
            source.CopyTo(output)
        End Using
        Return target
    End Function

#End Region

End Module
