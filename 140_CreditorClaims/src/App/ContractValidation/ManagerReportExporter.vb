' Writes the data a manager-report preview needs into a timestamped folder under the user's
' application-data directory. ExportAll walks every procedure and picks the personal or the
' general exporter by procedure type. Both exporters take the same steps: ensure the common folder
' exists, create a per-export folder named from the time, the procedure short name and the debtor
' name, save an XSD schema, and serialise the prepared report data to XML and JSON. They then
' write generation options and render settings as JSON. They differ only in the schema file name
' and in the report model and helper types used. A folder that cannot be created raises an info
' alert and stops that export; a failure while writing files raises an error alert, and the folder
' is still opened when requested.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Debtor
Imports Newtonsoft.Json
Imports GARTARO.Data.CS.ManagerProcedure.Report.Helpers
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports OBVEVO.Common

Namespace App.ContractValidation
Public Class ManagerReportExporter

#Region "XML OUTPUT FILES"

    ''' <summary>
    ''' Passes False so no folder opens per procedure; only the common folder opens, once, at the
    ''' end. An exception raised outside an exporter's Try ends the loop.
    ''' </summary>
    Public Shared Sub ExportAll()
        ' The typed Nothing selects the IDbConnection overload of GetAll.
        Dim procedures As ManagerProcedureDS = ManagerProcedureBO.GetAll(CType(Nothing, IDbConnection))
        For Each row As ManagerProcedureDS.ManagerProcedureRow In procedures.ManagerProcedure
            If OBVEVO.Data.DBCommon.ProcedureForPhysical(row.procedure_id) Then
                ExportPersonalProcedure(row, False)
            Else
                ExportManagerProcedure(row, False)
            End If
        Next
        Process.Start(GetCommonFolderPath())
    End Sub

    ''' <summary>
    ''' Сохраняем JSON, XML, XSD в папку пользователя
    ''' </summary>
    Public Shared Sub ExportManagerProcedure(row As ManagerProcedureDS.ManagerProcedureRow, Optional needExportReportFile As Boolean = True)
        Dim commonFolder As String = GetCommonFolderPath()
        'Инициализируем папку для архивированных отчетов АУ и ПФ
        If Not Directory.Exists(commonFolder) Then
            Directory.CreateDirectory(commonFolder)
        End If
        ' Checked again after CreateDirectory so that a folder that still does not exist is
        ' reported and the export stops before any file is written.
        If Not Directory.Exists(commonFolder) Then
            Alert.Info(Nothing, $"Ошибка при создании общей папки для данных для формирования превью отчета АУ, печатной формы и XML для витрины: {commonFolder}")
            Return
        End If

        ' Takes the first debtor row of the procedure. A procedure with no debtor row throws here,
        ' outside the Try.
        Dim debtor = DeptorBO.GetByManprocId(row.manproc_id).Deptor(0)
        ' The short name is used both in the folder name and to choose the XML file name.
        Dim procedureName = OBVEVO.Data.DBCommon.GetShortCurrentProcedureName(OBVEVO.Data.DBCommon.GetProcedureType(row.procedure_id))
        Dim reportFolder = PrepareExportFolder(debtor, procedureName, commonFolder)
        ' The folder name carries the date and displayed time. Two exports of the same debtor at
        ' the same displayed time share a folder, and their files overwrite each other.
        Directory.CreateDirectory(reportFolder)
        If Not Directory.Exists(reportFolder) Then
            Alert.Info(Nothing, $"Ошибка при создании папки для данных для формирования превью отчета АУ, печатной формы и XML для витрины, путь: {reportFolder}")
            Return
        End If

        Try

            Dim schemaName As String = "report-scheme.xsd"
            OBVEVO.DataExchange.Report.Xml.ReportInfoXmlBuilder.SaveXSDScheme(reportFolder, schemaName)

            ' Report data is prepared as of the current moment. The same object is serialised to
            ' XML and then to JSON below.
            Dim reportInfo As GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ = GARTARO.Data.CS.ManagerProcedure.Report.ManagerReportData.Prepare(row.manproc_id, DateTime.Now)
            ' UTF8Encoding(False) writes UTF-8 without a byte-order mark, while the XML
            ' declaration is kept.
            Dim xmlSettings As XmlWriterSettings = New XmlWriterSettings With {
                .Indent = True,
                .NewLineChars = Environment.NewLine,
                .OmitXmlDeclaration = False,
                .Encoding = New UTF8Encoding(False)
            }

            Dim reporSerializer = New XmlSerializer(reportInfo.GetType())

            ' Serialising into memory first means the file is created only after serialisation
            ' succeeds. The writer must be disposed before WriteTo so its buffered output reaches
            ' the stream.
            Dim xmlStream As New MemoryStream()
            Using xmlWriter = System.Xml.XmlWriter.Create(xmlStream, xmlSettings)
                reporSerializer.Serialize(xmlWriter, reportInfo)
            End Using

            ' FileMode.Create replaces any existing file of that name. The name comes from
            ' GetXmlFileName; for example, short name КП gives report_kp.xml.
            Dim reportInfoXMLFile As New FileStream(Path.Combine(reportFolder, GetXmlFileName(procedureName) & ".xml"), FileMode.Create, FileAccess.Write)
            xmlStream.WriteTo(reportInfoXMLFile)
            reportInfoXMLFile.Close()

            File.WriteAllText(Path.Combine(reportFolder, "actual.report.json"), JsonConvert.SerializeObject(reportInfo, Newtonsoft.Json.Formatting.Indented))

            ' True only for a physical debtor with a non-empty ogrn; every other case gives False.
            ' IsogrnNull is checked first because reading a null typed-dataset column throws.
            Dim is_pf = If(DeptorBO.IsPhysical(debtor), Not debtor.IsogrnNull() AndAlso Not String.IsNullOrEmpty(debtor.ogrn), False)

            ' The two section flags are fixed to True. The procedure name, the advanced-form
            ' setting and the print date vary per export.
            Dim param_config = New GARTARO.Data.CS.ManagerProcedure.Report.Параметры_генерации_отчета_АУ With {
                .Тип_процедуры = ProcedureBO.GetProcedureName(row.procedure_id),
                .Расширенная_форма = OBVEVO.Common.Settings.Instance.AdvancedVU,
                .Должник_ИП = is_pf,
                .Показать_раздел_иждивенцы = True,
                .Показать_раздел_выплаты_ПМ = True,
                .Дата_печати_отчета = XMLModelDateHelper.GetDateString(DateTime.Now)
            }
            File.WriteAllText(Path.Combine(reportFolder, "case.options.json"), JsonConvert.SerializeObject(param_config, Newtonsoft.Json.Formatting.Indented))

            Dim renderConfig = ManagerReportSettingHelper.GetManagerReportSettings(row)
            File.WriteAllText(Path.Combine(reportFolder, "render.config.json"), JsonConvert.SerializeObject(renderConfig, Newtonsoft.Json.Formatting.Indented))
        Catch ex As Exception
            Alert.Error("Ошибка при сохранении данных для превью и отчета АУ", ex)
        End Try

        ' Runs even when the Try above failed, so a partly written folder can still be opened.
        ' ExportAll passes False.
        If needExportReportFile Then
            Process.Start(reportFolder)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same sequence as ExportManagerProcedure, for procedures where
    ''' ProcedureForPhysical is True. It differs in the schema file name and in taking the report
    ''' model, date helper and settings helper from the personal report types.
    ''' </summary>
    Public Shared Sub ExportPersonalProcedure(row As ManagerProcedureDS.ManagerProcedureRow, Optional needExportReportFile As Boolean = True)
        Dim commonFolder As String = GetCommonFolderPath()
        'Инициализируем папку для архивированных отчетов АУ и ПФ
        If Not Directory.Exists(commonFolder) Then
            Directory.CreateDirectory(commonFolder)
        End If
        If Not Directory.Exists(commonFolder) Then
            Alert.Info(Nothing, $"Ошибка при создании общей папки для данных для формирования превью отчета АУ, печатной формы и XML для витрины: {commonFolder}")
            Return
        End If

        Dim debtor = DeptorBO.GetByManprocId(row.manproc_id).Deptor(0)
        Dim procedureName = OBVEVO.Data.DBCommon.GetShortCurrentProcedureName(OBVEVO.Data.DBCommon.GetProcedureType(row.procedure_id))
        Dim reportFolder = PrepareExportFolder(debtor, procedureName, commonFolder)
        Directory.CreateDirectory(reportFolder)
        If Not Directory.Exists(reportFolder) Then
            Alert.Info(Nothing, $"Ошибка при создании папки для данных для формирования превью отчета АУ, печатной формы и XML для витрины, путь: {reportFolder}")
            Return
        End If

        Try

            Dim schemaName As String = "report-personal-scheme.xsd"
            OBVEVO.DataExchange.Report.Xml.ReportInfoXmlBuilder.SaveXSDScheme(reportFolder, schemaName)

            ' The personal report model is a different type from the general one, so the XML and
            ' JSON shapes follow that type.
            Dim reportInfo As GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ = GARTARO.ReportPreviewPersonal.Report.ManagerReportData.PreparePersonal(row.manproc_id, DateTime.Now)
            Dim xmlSettings As XmlWriterSettings = New XmlWriterSettings With {
                .Indent = True,
                .NewLineChars = Environment.NewLine,
                .OmitXmlDeclaration = False,
                .Encoding = New UTF8Encoding(False)
            }

            Dim reportSerializer = New XmlSerializer(reportInfo.GetType())

            Dim xmlStream As New MemoryStream()
            Using xmlWriter = System.Xml.XmlWriter.Create(xmlStream, xmlSettings)
                reportSerializer.Serialize(xmlWriter, reportInfo)
            End Using

            Dim reportInfoXMLFile As New FileStream(Path.Combine(reportFolder, GetXmlFileName(procedureName) & ".xml"), FileMode.Create, FileAccess.Write)
            xmlStream.WriteTo(reportInfoXMLFile)
            reportInfoXMLFile.Close()

            File.WriteAllText(Path.Combine(reportFolder, "actual.report.json"), JsonConvert.SerializeObject(reportInfo, Newtonsoft.Json.Formatting.Indented))

            ' Same ogrn rule as in the general exporter.
            Dim is_pf = If(DeptorBO.IsPhysical(debtor), Not debtor.IsogrnNull() AndAlso Not String.IsNullOrEmpty(debtor.ogrn), False)

            Dim param_config = New GARTARO.ReportPreviewPersonal.Report.Параметры_генерации_отчета_АУ With {
                .Тип_процедуры = ProcedureBO.GetProcedureName(row.procedure_id),
                .Расширенная_форма = OBVEVO.Common.Settings.Instance.AdvancedVU,
                .Должник_ИП = is_pf,
                .Показать_раздел_иждивенцы = True,
                .Показать_раздел_выплаты_ПМ = True,
                .Дата_печати_отчета = GARTARO.ReportPreviewPersonal.Report.Helpers.XMLModelDateHelper.GetDateString(DateTime.Now)
        }
            File.WriteAllText(Path.Combine(reportFolder, "case.options.json"), JsonConvert.SerializeObject(param_config, Newtonsoft.Json.Formatting.Indented))

            Dim renderConfig = GARTARO.ReportPreviewPersonal.Report.Helpers.ManagerReportSettingHelper.GetManagerReportSettings(row)
            File.WriteAllText(Path.Combine(reportFolder, "render.config.json"), JsonConvert.SerializeObject(renderConfig, Newtonsoft.Json.Formatting.Indented))
        Catch ex As Exception
            Alert.Error("Ошибка при сохранении данных для превью и отчета АУ", ex)
        End Try

        If needExportReportFile Then
            Process.Start(reportFolder)
        End If
    End Sub

    ''' <summary>
    ''' Builds the folder name in stages. For example, a time displayed as 14:05:09 becomes 140509
    ''' and the date loses its dots. The procedure and debtor names are then appended, so a debtor
    ''' named Alpha Ltd. yields Alpha_Ltd_.
    ''' </summary>
    Private Shared Function PrepareExportFolder(debtor As OBVEVO.Data.DeptorDS.DeptorRow, procedureName As String, commonFolder As String) As String
        Dim reportFolderName As String = DateTime.Now.ToString("yyyy.MM.dd") & "_" & DateTime.Now.ToLongTimeString
        ' Dots and colons in the timestamp are removed before the names are appended, so there
        ' they vanish rather than becoming underscores.
        reportFolderName = reportFolderName.Replace(":", "").Replace(".", "")
        reportFolderName = reportFolderName & "_" & procedureName & "_" & debtor.name
        ' After the names are appended, dots, spaces and colons become underscores instead of
        ' being dropped.
        reportFolderName = reportFolderName.Replace("."c, "_"c).Replace(" "c, "_"c).Replace(":"c, "_"c)
        reportFolderName = IO.Path.Combine(commonFolder, CreditorClaims.PathHelper2.ReplaceInvalidFileNameChars(reportFolderName, "_"c))
        Return reportFolderName
    End Function

    ''' <summary>
    ''' Compares in lower case, so КП and кп both match. Any short name outside the seven listed
    ''' gives report_unk.
    ''' </summary>
    Private Shared Function GetXmlFileName(procedureName As String) As String
        Dim xmlFileName As String
        Select Case procedureName.ToLower
            Case "кп"
                xmlFileName = "report_kp"
            Case "н"
                xmlFileName = "report_n"
            Case "ри"
                xmlFileName = "report_ri"
            Case "рд"
                xmlFileName = "report_rd"
            Case "од"
                xmlFileName = "report_od"
            Case "ву"
                xmlFileName = "report_vu"
            Case "уд"
                xmlFileName = "report_ud"
            Case Else
                xmlFileName = "report_unk"
        End Select
        Return xmlFileName
    End Function

    ''' <summary>
    ''' Every export folder is created beneath this fixed folder in the roaming application-data
    ''' directory, and ExportAll opens it when done.
    ''' </summary>
    Private Shared Function GetCommonFolderPath() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA\ДанныеДляОтчетовАУ\")
    End Function

#End Region

End Class
End Namespace
