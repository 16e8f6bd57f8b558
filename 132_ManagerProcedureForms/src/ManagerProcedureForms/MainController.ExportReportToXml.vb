' Exports the current procedure's report as an XML file the user picks. The procedure type picks
' one of two report models, which is loaded asynchronously, converted to a file document and
' serialized into memory. The XML is checked against an XSD scheme and then copied to the chosen
' file. Any validation errors are shown afterwards in a new progress window. The shared progress
' window and the xTimer field frame both the loading and the saving stages.
Option Compare Text

Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports GARTARO.FnsReportPreviewPersonal
Imports GARTARO.FnsReportPreviewPersonal.Report
Imports Interop.Datamart
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.DataExchange.Exceptions
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Partial Public Class MainController
    Inherits AMABaseController

    Implements Interop.Datamart.IDatamartSender

    Private Async Sub ExportReportToXml()
        DoSendStatisticToDatamart(DMStatisticSections.MainMenuManagerReportXML, Nothing)
        Progress.Start(AMAState.MainForm, "Экспорт по процедуре в XML", "Выделяем место на дисковом пространстве", False, False)
        Progress.ShowMessage("Загружаем информацию")
        xTimer = New System.Windows.Forms.Timer()
        xTimer.Interval = 1000
        xTimer.Start()
        ' This flag decides which report variable gets filled. Only that one is non-Nothing, and
        ' the same flag picks the converter overload further down.
        Dim isPhysical As Boolean = DBCommon.ProcedureForPhysical(AMAState.ProcedureID)
        Dim fileName As String = ""
        Dim physicalReport As GARTARO.ReportPreviewPersonal.Report.Информация_для_отчета_АУ = Nothing
        Dim managerReport As GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ = Nothing
        If isPhysical Then
            physicalReport = Await PrepareReportInfoAsync(AMAState.ManProcId)
            fileName = FnsReportConverter.formatFileName(physicalReport, True)
        Else
            managerReport = Await PrepareProcedureReportAsync(AMAState.ManProcId)
            fileName = FnsReportConverter.formatFileName(managerReport, True)
        End If
        ' The timer is paused while the save dialog waits for the user and restarted only once a
        ' file stream is open.
        xTimer.Stop()

        Dim saveDialog As New SaveFileDialog()
        saveDialog.FileName = fileName
        saveDialog.Filter = "Отчет в формате N (*.xml)|*.xml|Все файлы (*.*)|*.*"
        saveDialog.FilterIndex = 1
        saveDialog.RestoreDirectory = True
        Dim validationResult As XmlValidationResultException = Nothing
        ' If the dialog is cancelled or no stream opens, the progress window closes.
        ' validationResult stays Nothing, so no error list is shown.
        If saveDialog.ShowDialog() = DialogResult.OK Then
            Dim outputStream As Stream = saveDialog.OpenFile()
            If outputStream IsNot Nothing Then
                xTimer.Start()
                Try
                    Dim settings As New XmlWriterSettings()
                    settings.Indent = True
                    settings.NewLineChars = Environment.NewLine
                    settings.OmitXmlDeclaration = False
                    ' Output is written in code page 1251 rather than the writer's default UTF-8.
                    settings.Encoding = Encoding.GetEncoding(1251)
                    Progress.ShowMessage("Конвертируем отчет")
                    Dim document As Файл
                    If isPhysical Then
                        document = FnsReportConverter.buildFnsFileDocument(physicalReport)
                    Else
                        document = FnsReportConverter.buildFnsFileDocument(managerReport)
                    End If
                    ' The serializer is built from the document's runtime type.
                    Dim serializer As New XmlSerializer(document.GetType())
                    ' Serializing into memory first lets the same bytes be validated and then
                    ' saved without writing the file twice.
                    Dim memoryStream As New MemoryStream()
                    Using writer As XmlWriter = XmlWriter.Create(memoryStream, settings)
                        serializer.Serialize(writer, document)
                    End Using
                    ' Validation reads the stream from its current position, so it is rewound
                    ' after writing, and again before copying.
                    memoryStream.Position = 0
                    ' A validation failure does not stop the save. The errors are only kept and
                    ' reported after the file is written.
                    validationResult = CType(FnsReportConverter.validateByXsdScheme(memoryStream), XmlValidationResultException)
                    memoryStream.Position = 0
                    If Await SaveReportToStreamAsync(outputStream, memoryStream) Then
                        Progress.ShowMessage("Сохранено. Спасибо, что воспользовались Помощником")
                        ' On success the folder containing the saved file is opened.
                        Process.Start(Path.GetDirectoryName(saveDialog.FileName))
                        Progress.CloseP()
                    Else
                        Progress.ShowMessage("Возникла ошибка при сохранение отчета")
                        ' On failure the progress window stays open but becomes cancellable, so
                        ' the user can dismiss it.
                        Progress.SetCancellable(True)
                    End If
                Catch ex As Exception
                    Alert.Error("Ошибка при сохранении данных для превью и отчета АУ", ex, Nothing)
                    Progress.SetCancellable(True)
                End Try
                ' The output stream is closed after a successful save, a failed save, or a caught
                ' exception.
                outputStream.Close()
                xTimer.Stop()
                xTimer.Dispose()
            Else
                Progress.CloseP()
            End If
        Else
            Progress.CloseP()
        End If

        If validationResult IsNot Nothing Then
            Dim errors As List(Of XmlValidateException) = CType(validationResult.Errors, List(Of XmlValidateException))
            ' A fresh progress window lists each validation error as its own message, with the
            ' total count as the subtitle.
            Progress.Start(AMAState.MainForm, "В процессе проверки файла отчета обнаружены ошибки:", "Всего " & errors.Count.ToString(), True, False)
            For Each validateError As XmlValidateException In errors
                Progress.ShowMessage(validateError.Message)
            Next
        End If
    End Sub

End Class
End Namespace
