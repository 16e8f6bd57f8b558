' Writes a folder of input files for the manager report preview, the printed form and the XML,
' either for one procedure or for all of them. Each export creates a timestamped subfolder under a
' fixed folder in the user's application data. It then writes an XSD scheme, the report data as
' XML and as indented JSON, the generation options and the render settings. ExportReport and
' ExportPersonalReport follow the same steps but use different report models, preparation calls
' and schemes. ExportAllReports picks one of the two for each procedure, depending on whether the
' procedure is for a physical person.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.DataExchange.Report.Xml
Imports GARTARO.Data.CS.ManagerProcedure.Report
Imports GARTARO.Data.CS.ManagerProcedure.Report.Helpers
Imports ManagerProcedureForms

Namespace Hashing
   Public Class ManagerReportExporter
      ''' <summary>
      ''' Exports each procedure without opening its folder, then opens the common base folder once
      ''' at the end.
      ''' </summary>
      Public Shared Sub ExportAllReports()
         Dim ManagerProcedureList As ManagerProcedureDS = ManagerProcedureBO.GetAll(CType(Nothing, IDbConnection))

         For Each row As ManagerProcedureDS.ManagerProcedureRow In ManagerProcedureList.ManagerProcedure
            If DBCommon.ProcedureForPhysical(row.procedure_id) Then
               ExportPersonalReport(row, False)
            Else
               ExportReport(row, False)
            End If
         Next
         Process.Start(getBaseFolder())
      End Sub

      Public Shared Sub ExportReport(row As ManagerProcedureDS.ManagerProcedureRow, Optional openFolder As Boolean = True)
         Dim baseFolder As String = getBaseFolder()
         ' If the base folder still doesn't exist after the attempt to create it, the user is told
         ' and nothing is written.
         If Not Directory.Exists(baseFolder) Then Directory.CreateDirectory(baseFolder)
         If Not Directory.Exists(baseFolder) Then
            Alert.Info(Nothing, String.Format("Ошибка при создании общей папки для данных для формирования превью отчета АУ, печатной формы и XML для витрины: {0}", baseFolder))
            Return
         End If

         ' Assumes the procedure has a debtor row. With none, indexing Deptor(0) throws outside
         ' the Try block and the exception reaches the caller.
         Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetByManprocId(row.manproc_id, Nothing).Deptor(0)
         Dim shortName As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(row.procedure_id, Nothing))

         ' The folder name includes the time down to the second. Two exports for the same debtor
         ' and procedure within the same second reuse one folder, and FileMode.Create then
         ' overwrites its files.
         Dim tFolder As String = getTmpFolder(deptor, shortName, baseFolder)

         Directory.CreateDirectory(tFolder)
         If Not Directory.Exists(tFolder) Then
            Alert.Info(Nothing, String.Format("Ошибка при создании папки для данных для формирования превью отчета АУ, печатной формы и XML для витрины, путь: {0}", tFolder))
            Return
         End If
         Try
            Call ReportInfoXmlBuilder.SaveXSDScheme(tFolder, "report-scheme.xsd")

            'Подготовка XML
            Dim reportData As GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ = GARTARO.Data.CS.ManagerProcedure.Report.ManagerReportData.Prepare(row.manproc_id, Date.Now)

            ' UTF8Encoding(False) writes no byte order mark, while OmitXmlDeclaration = False
            ' keeps the XML declaration.
            Dim writerSettings As New XmlWriterSettings With {
            .Indent = True,
            .NewLineChars = Environment.NewLine,
            .OmitXmlDeclaration = False,
            .Encoding = New UTF8Encoding(False)
            }
            Dim serializer As New XmlSerializer(reportData.GetType())
            ' The XML is first serialized into memory. The writer must be disposed at the end of
            ' the Using block so its buffered output is flushed before ms is copied to the file.
            Dim ms As New MemoryStream()

            Using xw As XmlWriter = XmlWriter.Create(ms, writerSettings)
               serializer.Serialize(xw, reportData)
            End Using

            ' The file name comes from getFileName, for example "report_kp.xml"; an existing file
            ' with that name is replaced.
            Dim outStream As New FileStream(Path.Combine(tFolder, getFileName(shortName) & ".xml"), FileMode.Create, FileAccess.Write)
            ms.WriteTo(outStream)
            outStream.Close()

            Call System.IO.File.WriteAllText(System.IO.Path.Combine(tFolder, "actual.report.json"), Newtonsoft.Json.JsonConvert.SerializeObject(reportData, Newtonsoft.Json.Formatting.Indented))

            Dim isPhysic As Boolean = BO.DeptorBO.IsPhysical(deptor)
            Dim debtorIsIP As Boolean = False

            ' A debtor counts as an individual entrepreneur only when the debtor is a physical
            ' person and has a non-empty ogrn. Otherwise debtorIsIP stays False.
            If isPhysic Then

               debtorIsIP = Not deptor.IsogrnNull() AndAlso Not String.IsNullOrEmpty(deptor.ogrn)

            End If

            Dim caseOptions = New GARTARO.Data.CS.ManagerProcedure.Report.Параметры_генерации_отчета_АУ With {
            .Тип_процедуры = BO.ProcedureBO.GetProcedureName(row.procedure_id, Nothing),
            .Расширенная_форма = Settings.Instance.AdvancedVU,
             .Должник_ИП = debtorIsIP,
             .Показать_раздел_иждивенцы = True,
             .Показать_раздел_выплаты_ПМ = True,
             .Дата_печати_отчета = XMLModelDateHelper.GetDateString(Date.Now)
            }
            Call File.WriteAllText(Path.Combine(tFolder, "case.options.json"), JsonConvert.SerializeObject(caseOptions, Newtonsoft.Json.Formatting.Indented))

            Dim reportSettings As ManagerReportSettings = ManagerReportSettingHelper.GetManagerReportSettings(row)
            Call File.WriteAllText(Path.Combine(tFolder, "render.config.json"), JsonConvert.SerializeObject(reportSettings, Newtonsoft.Json.Formatting.Indented))
         Catch ex As Exception
            ' Files written before the failure stay in the folder, and the folder is still opened
            ' afterwards when openFolder is True.
            Alert.Error("Ошибка при сохранении данных для превью и отчета АУ", ex, Nothing)
         End Try

         If openFolder Then
            Process.Start(tFolder)
         End If


      End Sub

      ''' <summary>
      ''' Mirrors ExportReport step by step but uses the personal scheme, the personal report model,
      ''' PreparePersonal and the personal helpers. The two methods write the same set of files, so
      ''' a change to that set has to be made in both.
      ''' </summary>
      Public Shared Sub ExportPersonalReport(row As ManagerProcedureDS.ManagerProcedureRow, Optional openFolder As Boolean = True)
         Dim baseFolder As String = getBaseFolder()
         If Not Directory.Exists(baseFolder) Then Directory.CreateDirectory(baseFolder)
         If Not Directory.Exists(baseFolder) Then
            Alert.Info(Nothing, String.Format("Ошибка при создании общей папки для данных для формирования превью отчета АУ, печатной формы и XML для витрины: {0}", baseFolder))
            Return
         End If

         Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetByManprocId(row.manproc_id, Nothing).Deptor(0)
         Dim shortName As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(row.procedure_id, Nothing))

         Dim tFolder As String = getTmpFolder(deptor, shortName, baseFolder)

         Directory.CreateDirectory(tFolder)
         If Not Directory.Exists(tFolder) Then
            Alert.Info(Nothing, String.Format("Ошибка при создании папки для данных для формирования превью отчета АУ, печатной формы и XML для витрины, путь: {0}", tFolder))
            Return
         End If
         Try
            Call ReportInfoXmlBuilder.SaveXSDScheme(tFolder, "report-personal-scheme.xsd")

            'Подготовка XML
            Dim reportData As GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ = GARTARO.ReportPreviewPersonal.Report.ManagerReportData.PreparePersonal(row.manproc_id, Date.Now)

            Dim writerSettings As New XmlWriterSettings With {
            .Indent = True,
            .NewLineChars = Environment.NewLine,
            .OmitXmlDeclaration = False,
            .Encoding = New UTF8Encoding(False)
            }
            Dim serializer As New XmlSerializer(reportData.GetType())
            Dim ms As New MemoryStream()

            Using xw As XmlWriter = XmlWriter.Create(ms, writerSettings)
               serializer.Serialize(xw, reportData)
            End Using

            Dim outStream As New FileStream(Path.Combine(tFolder, getFileName(shortName) & ".xml"), FileMode.Create, FileAccess.Write)
            ms.WriteTo(outStream)
            outStream.Close()

            Call System.IO.File.WriteAllText(System.IO.Path.Combine(tFolder, "actual.report.json"), Newtonsoft.Json.JsonConvert.SerializeObject(reportData, Newtonsoft.Json.Formatting.Indented))

            Dim isPhysic As Boolean = BO.DeptorBO.IsPhysical(deptor)
            Dim debtorIsIP As Boolean = False

            If isPhysic Then

               debtorIsIP = Not deptor.IsogrnNull() AndAlso Not String.IsNullOrEmpty(deptor.ogrn)

            End If

            Dim caseOptions = New GARTARO.ReportPreviewPersonal.Report.Параметры_генерации_отчета_АУ With {
            .Тип_процедуры = BO.ProcedureBO.GetProcedureName(row.procedure_id, Nothing),
            .Расширенная_форма = Settings.Instance.AdvancedVU,
             .Должник_ИП = debtorIsIP,
             .Показать_раздел_иждивенцы = True,
             .Показать_раздел_выплаты_ПМ = True,
             .Дата_печати_отчета = GARTARO.ReportPreviewPersonal.Report.Helpers.XMLModelDateHelper.GetDateString(Date.Now)
            }
            Call File.WriteAllText(Path.Combine(tFolder, "case.options.json"), JsonConvert.SerializeObject(caseOptions, Newtonsoft.Json.Formatting.Indented))

            Dim reportSettings As GARTARO.ReportPreviewPersonal.Report.ManagerReportSettings = GARTARO.ReportPreviewPersonal.Report.Helpers.ManagerReportSettingHelper.GetManagerReportSettings(row)
            Call File.WriteAllText(Path.Combine(tFolder, "render.config.json"), JsonConvert.SerializeObject(reportSettings, Newtonsoft.Json.Formatting.Indented))
         Catch ex As Exception
            Alert.Error("Ошибка при сохранении данных для превью и отчета АУ", ex, Nothing)
         End Try

         If openFolder Then
            Process.Start(tFolder)
         End If


      End Sub

      ''' <summary>
      ''' Builds the folder name from the date (dots removed, giving yyyyMMdd), the long time string
      ''' (colons and dots removed), the short procedure name and the debtor name. Dots, spaces and
      ''' colons in the appended names become underscores, and ReplaceInvalidChars is then given '_'
      ''' for the rest. For example, short name "КП" and debtor name "A.B C" end the name with
      ''' "_КП_A_B_C".
      ''' </summary>
      Private Shared Function getTmpFolder(deptor As DeptorDS.DeptorRow, shortName As String, baseFolder As String) As String
         Dim tNow As String = Date.Now.ToString("yyyy.MM.dd") & "_" & Date.Now.ToLongTimeString()
         tNow = tNow.Replace(":", "").Replace(".", "")
         tNow &= "_" & shortName & "_" & deptor.name
         tNow = tNow.Replace("."c, "_"c).Replace(" "c, "_"c).Replace(":"c, "_"c)
         tNow = Path.Combine(baseFolder, PathHelper2.ReplaceInvalidChars(tNow, "_"c))
         Return tNow
      End Function

      Private Shared Function getFileName(shortName As String) As String
         Dim FileName As String

         ' Matching is case-insensitive through ToLower, so "КП" gives "report_kp". Any name not
         ' listed gives "report_unk".
         Select Case shortName.ToLower()
            Case "кп" : FileName = "report_kp"
            Case "н" : FileName = "report_n"
            Case "ри" : FileName = "report_ri"
            Case "рд" : FileName = "report_rd"
            Case "од" : FileName = "report_od"
            Case "ву" : FileName = "report_vu"
            Case "уд" : FileName = "report_ud"
            Case Else : FileName = "report_unk"
         End Select
         Return FileName
      End Function

      ''' <summary>
      ''' The folder is per user, under ApplicationData. The same folder is shared by every export
      ''' and is the one ExportAllReports opens.
      ''' </summary>
      Private Shared Function getBaseFolder() As String
         Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                            "EvvoTo\AMA\ДанныеДляОтчетовАУ\")
      End Function
   End Class
End Namespace
