' Automates Word and Excel through COM to turn generated HTML or Word files into .doc, .docx,
' .xls, HTML or PDF, to merge, trim or print Word documents, and to open results for the user.
' Most methods follow one shape: create the application by ProgID, open the source, and save
' beside it or at a given path. Nested Finally blocks then close the document, quit the
' application and release both references, so a failure part-way still frees Word or Excel. Most
' errors are logged through the shared logger and shown through Alert rather than thrown, and
' callers learn of failure from a Nothing or empty return or a False result. PDF work is handed to
' the PDFGenerator classes, and progress text goes to Progress when the caller asks for it, or
' through the delegates declared at the end, which also let callers cancel batch conversion or
' printing.
Imports System.Diagnostics
Imports System.Web.Script.Serialization
Imports Microsoft.Office.Interop.Word
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports System.Text
Imports System.IO

Namespace BO
Public Class ComBO
    ''' <summary>
    ''' Shared log4net logger for every method; since all members are Shared, it is the only state
    ''' the class holds.
    ''' </summary>
    Private Shared _log As ILog = LogManager.GetLogger(GetType(ComBO))


    ''' <summary>
    ''' Opens a report for the user and returns the path that was opened, or an empty string on
    ''' failure. There are three paths: a trial PDF preview, a conversion to fileNamePdf shown by
    ''' the shell, and the normal case where a new Word instance opens file_name visibly. Word is
    ''' never quit here: the Finally blocks only release the .NET references, so the visible Word
    ''' window stays with the user.
    ''' </summary>
    Public Shared Function OpenWordDocument(ByVal file_name As String,
                                            Optional ByVal reportProgress As Boolean = False,
                                            Optional ByVal isReportAUOrFinAnalizDoc As Boolean = False,
                                            Optional ByVal isTrial As Boolean = False,
                                            Optional ByVal isTestAU As Boolean = False,
                                            Optional ByVal isOldReportAUInPDF As Boolean = False,
                                            Optional ByVal fileNamePdf As String = "") As String

        ' The trial preview runs only when isTrial, isReportAUOrFinAnalizDoc and isTestAU are all
        ' True; any other combination falls through to Word. The value returned is file_name, not
        ' the path OpenDocumentInPDF produces. That method reports its own failures and returns an
        ' empty string, so a failed preview still returns file_name here.
        If isTrial Then
            If isReportAUOrFinAnalizDoc Then
                If isTestAU Then
                    Try
                        OpenDocumentInPDF(file_name)

                        Return file_name
                    Catch ex As Exception
                        _log.Error("Ошибка при открытии PDF документа", ex)
                        Alert.Warning(Nothing, "Ошибка при формировании документа")
                    End Try
                End If
            End If
        End If


        If reportProgress Then Progress.ShowMessage("Создаём объект Word.Application..")


        ' An exception raised by CreateObject itself lies outside the Try and reaches the caller;
        ' only a Nothing result is turned into the warning below.
        Dim wordapp As Object = CreateObject("Word.Application")


        If reportProgress Then Progress.ShowMessage("..Создали объект Word.Application.")

        _log.Debug("Получили обьект Word")

        Try
            If wordapp Is Nothing Then Throw New Exception()

            Dim doc As Object = Nothing
            Try
                ' Marking the Normal template as saved and turning alerts off keeps Word from
                ' raising save or other prompts that would stall the automation.
                wordapp.NormalTemplate.Saved = True
                wordapp.DisplayAlerts = False
                _log.Debug("Открывается документ")

                If reportProgress Then Progress.ShowMessage($"Microsoft Word.Application открывает документ {vbCrLf}{file_name}")

                ' This branch never uses the Word instance just created. It converts to PDF, opens
                ' fileNamePdf with the shell handler and returns that path, or returns an empty
                ' string when the conversion failed. The Finally below still releases the instance.
                If isOldReportAUInPDF Then
                    If Not TryConvertDocToPdf(file_name, fileNamePdf) Then Return String.Empty
                    Process.Start(fileNamePdf)
                    Return fileNamePdf
                End If

                doc = wordapp.Documents.Open(file_name)

                _log.Debug("Документ открыт")

                ' The window is made visible and maximized before Activate, then AppActivate
                ' brings the window whose caption matches the document name to the foreground.
                ' AppActivate fails when no window title matches, which is why its error is
                ' swallowed.
                wordapp.Visible = True
                wordapp.WindowState = Word.WdWindowState.wdWindowStateMaximize
                wordapp.Activate()
                Try
                    AppActivate(doc.Name)
                Catch ex As Exception
                End Try

                ' Progress is closed only after Word is on screen, so the progress message covers
                ' the whole slow start.
                If reportProgress Then HideProgress()

                ' Returning from inside the Try still runs both Finally blocks, which release doc
                ' and wordapp without closing or quitting them.
                Return file_name
            Catch ex As Exception
                ' Failures after Word was created, including opening the file and showing the
                ' window, end here as an error box. The outer warning about installing Word is
                ' reached only through the Nothing check.
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                If doc IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(doc) Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                End If
                doc = Nothing
            End Try
        Catch ex As Exception
            _log.Error("Ошибка при открытии Word документа", ex)
            Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." & vbCrLf & vbCrLf & "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
        Finally
            If wordapp IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(wordapp) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(wordapp)
                wordapp = Nothing
            End If
        End Try

        ' This method signals failure with String.Empty, unlike the HTML converters below, which
        ' return Nothing.
        Return String.Empty
    End Function


    ''' <summary>
    ''' Builds a trial PDF from file_name with PDFTrialGenerator and returns GenerateReport's
    ''' result. Any exception is logged, shown, and mapped to an empty string, so callers never see
    ''' it thrown.
    ''' </summary>
    Public Shared Function OpenDocumentInPDF(ByVal file_name As String) As String
        Try
            Return (New OBVEVO.Reports.CS.ReportLib.PDFGenerator.PDFTrialGenerator(file_name)).GenerateReport(True)
        Catch ex As Exception
            _log.Error("Ошибка при открытии документа в PDF", ex)
            Alert.ShowErrorBox(ex, Nothing)
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Uses the same generator as OpenDocumentInPDF and differs only in passing False to
    ''' GenerateReport; the failure contract is the same, an empty string after logging and an error
    ''' box.
    ''' </summary>
    Public Shared Function GeneratePdfWithWatermark(ByVal file_name As String) As String
        Try
            Return (New OBVEVO.Reports.CS.ReportLib.PDFGenerator.PDFTrialGenerator(file_name)).
                GenerateReport(False)
        Catch ex As Exception
            _log.Error("Ошибка при генерации документа в PDF", ex)
            Alert.ShowErrorBox(ex, Nothing)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Converts one Word file to targetFileName through PDFGenerator and turns any exception into a
    ''' logged error, an alert and a False result. Callers branch on the Boolean instead of handling
    ''' exceptions; OpenWordDocument uses it to return an empty string.
    ''' </summary>
    Public Shared Function TryConvertDocToPdf(
        sourceFileName As String,
        targetFileName As String) As Boolean
        Try
            CS.ReportLib.PDFGenerator.PDFGenerator.ConvertDocToPdf(sourceFileName, targetFileName)
            Return True
        Catch ex As Exception
            _log.Error("Произошла ошибка при генерации PDF", ex)
            Alert.Error("Произошла ошибка при генерации PDF", ex, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as the two-argument overload, but passes an existing Word.Application to the converter,
    ''' so a caller converting several files can reuse one instance. Nothing in this method quits or
    ''' releases that instance.
    ''' </summary>
    Public Shared Function TryConvertDocToPdf(
        sourceFileName As String,
        targetFileName As String,
        application As Word.Application) As Boolean
        Try
            CS.ReportLib.PDFGenerator.PDFGenerator.ConvertDocToPdf(sourceFileName, targetFileName, application)
            Return True
        Catch ex As Exception
            _log.Error("Произошла ошибка при генерации PDF", ex)
            Alert.Error("Произошла ошибка при генерации PDF", ex, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts every source-to-target pair in pathDictionary in one PDFGenerator call and passes
    ''' the optional callbacks through unchanged. Any exception escaping the converter yields one
    ''' alert and False for the whole batch, with no record of which pair failed. These callback
    ''' types belong to PDFGenerator and are not the delegates declared at the end of this class.
    ''' </summary>
    Public Shared Function TryConvertManyDocToPdf(
        pathDictionary As IDictionary(Of String, String),
        Optional checkIsCancel As CS.ReportLib.PDFGenerator.PDFGenerator.CancelConvertProcessHandler = Nothing,
        Optional progressHandler As CS.ReportLib.PDFGenerator.PDFGenerator.ConvertProgressHandler = Nothing) As Boolean
        Try
            CS.ReportLib.PDFGenerator.PDFGenerator.ConvertManyDocToPdf(
                pathDictionary,
                checkIsCancel,
                progressHandler)
            Return True
        Catch ex As Exception
            _log.Error("Произошла ошибка при генерации PDF", ex)
            Alert.Error("Произошла ошибка при генерации PDF", ex, Nothing)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Unlike the Try wrappers above, nothing is caught here: an exception from the notification
    ''' generator propagates to the caller.
    ''' </summary>
    Public Shared Sub SaveNotificationAsPdfByWord(tempFile As String, fileName As String)
        With New CS.ReportLib.PDFGenerator.PDFNotificationMeetingGenerator(tempFile, fileName)
            .GenerateNotification()
        End With
    End Sub


    ''' <summary>
    ''' Prints an HTML file through Word: it opens the file hidden as a web page, saves a .doc copy
    ''' beside it, lets the user pick a printer, and prints. checkIsCancel is polled after Word
    ''' starts, after the file loads and before the printer dialog. A True result throws
    ''' OperationCanceledException, which is logged at debug level only, so cancelling shows no
    ''' error. Word is quit in the Finally, unlike OpenWordDocument.
    ''' </summary>
    Public Shared Sub PrintHtmlWordDocument(
        fileName As String,
        Optional owner As IWin32Window = Nothing,
        Optional reportProgress As Boolean = False,
        Optional checkIsCancel As ComBO.CancelPrintHandler = Nothing)

        Try
            If reportProgress Then Progress.ShowMessage("Создаём объект Word.Application..")


            Dim wordapp As Object = CreateObject("Word.Application")


            If reportProgress Then Progress.ShowMessage("..Создали объект Word.Application.")

            ' CreateObject sits inside the outer Try here, so both a COM failure and a Nothing
            ' result end in the installation warning.
            If wordapp Is Nothing Then Throw New Exception()

            Try
                ' A cancel at this point skips the document block entirely and is caught by the
                ' handler attached to this Try, not the inner one.
                If (checkIsCancel IsNot Nothing) AndAlso checkIsCancel.Invoke Then Throw New OperationCanceledException()
                Dim doc As Object = Nothing
                Try
                    _log.Debug("Открываем html документ")
                    If reportProgress Then Progress.ShowMessage("Microsoft Word.Application загружает документ..")
                    Try
                        ' The named arguments open the file read-only and hidden, without
                        ' conversion or encoding dialogs, and force the web page format. If Word
                        ' rejects this call, the plain Open below retries with Word's defaults, so
                        ' any later failure comes from that second attempt.
                        doc = wordapp.Documents.Open(FileName:=fileName, ConfirmConversions:=False, ReadOnly:=True,
                                                     AddToRecentFiles:=False,
                                                     Revert:=True, Visible:=False, OpenAndRepair:=False, NoEncodingdialog:=True,
                                                     DocumentDirection:=WdDocumentViewDirection.wdDocumentViewLtr,
                                                     Format:=WdOpenFormat.wdOpenFormatWebPages)
                    Catch exTransitive As Exception
                        doc = wordapp.Documents.Open(fileName)
                    End Try
                    _log.Debug("Документ открыт")
                    If reportProgress Then Progress.ShowMessage("..Microsoft Word.Application загрузил документ.")
                    If (checkIsCancel IsNot Nothing) AndAlso checkIsCancel.Invoke Then Throw New OperationCanceledException()
                    ' The .doc path keeps the source's folder and base name, so C:\out\act.htm
                    ' becomes C:\out\act.doc.
                    Dim docFileName As String = IO.Path.Combine(
                        IO.Path.GetDirectoryName(fileName),
                        IO.Path.GetFileNameWithoutExtension(fileName) + ".doc")

                    _log.Debug("Сохраняется в формате .doc")
                    ' This message is shown whether or not reportProgress is set, unlike the
                    ' others in this method.
                    Progress.ShowMessage($"В файл{vbCrLf}""{docFileName}""")
                    If reportProgress Then Progress.ShowMessage("Сохраняем в формате .doc ..")

                    ' The copy is saved with format code 0, the same code the .doc conversions
                    ' below use; the document stays open for printing afterwards.
                    doc.SaveAs(docFileName, 0)

                    If reportProgress Then Progress.ShowMessage("..Сохранили в формате .doc .")
                    _log.Debug("Печать документа")
                    If reportProgress Then Progress.ShowMessage("Запрашиваем выбор принтера.")
                    If (checkIsCancel IsNot Nothing) AndAlso checkIsCancel.Invoke Then Throw New OperationCanceledException()
                    ' The progress window is hidden before the modal print dialog so it does not
                    ' stay up while the user chooses a printer.
                    If reportProgress Then Progress.HideP()
                    With New PrintDialog()
                        If .ShowDialog(owner:=owner) = DialogResult.OK Then
                            ' FilePrintSetup switches Word's printer to the one picked in the
                            ' dialog, and DoNotSetAsSysDefault:=1 asks Word to leave the Windows
                            ' default printer unchanged. If the dialog is cancelled, nothing is
                            ' printed and the cleanup still runs.
                            wordapp.WordBasic.FilePrintSetup(Printer:=.PrinterSettings.PrinterName,
                                                             DoNotSetAsSysDefault:=1)
                            doc.Activate()
                            _log.Debug("Печать документа начата")
                            doc.PrintOut()
                        End If
                    End With
                Catch ex As OperationCanceledException
                    _log.Debug("Операция печати документа отменена")
                Catch ex As Exception
                    Alert.ShowErrorBox(ex, Nothing)
                Finally
                    Try
                        ' Close is wrapped because doc is Nothing when opening failed, and a
                        ' late-bound call on Nothing throws. The Nothing check below guards the
                        ' release in the same way.
                        doc.Close()
                    Catch ex As Exception

                    End Try

                    If doc IsNot Nothing Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                    End If
                    doc = Nothing
                End Try
            Catch ex As OperationCanceledException
                _log.Debug("Операция печати документа отменена")
            Finally
                Try
                    wordapp.Quit()
                Catch ex As Exception
                End Try

                If wordapp IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(wordapp)
                End If
                wordapp = Nothing
            End Try
        Catch ex As Exception
            _log.Error("Ошибка при работе с Word.Application", ex)
            Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." & vbCrLf & vbCrLf &
                "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
        End Try

    End Sub


    ''' <summary>
    ''' Closes the progress window. OpenWordDocument calls it once Word shows the document, while
    ''' PrintHtmlWordDocument uses Progress.HideP instead.
    ''' </summary>
    Private Shared Sub HideProgress()
        Progress.CloseP()
    End Sub

    ''' <summary>
    ''' Opens a workbook in a new visible Excel instance for the user. Excel is not quit: the
    ''' Finally blocks only release the references, leaving the workbook open on screen. Open
    ''' failures show an error box; only a failed Excel start reaches the installation warning.
    ''' </summary>
    Public Shared Sub OpenExcelDocument(ByVal file_name As String)
        Dim excelapp As Object = CreateObject("Excel.Application")

        Try
            If excelapp Is Nothing Then Throw New Exception()

            Dim doc As Object = Nothing
            Try
                doc = excelapp.Workbooks.Open(file_name)
                excelapp.Visible = True
                doc.Activate()
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                If doc IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(doc) Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                End If
                doc = Nothing
            End Try
        Catch e As Exception
            _log.Error("Ошибка при открытии Excel документа", e)
            Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Excel.Application." & vbCrLf & vbCrLf & "Проверьте, что Microsoft Excel корректно установлен на этом компьютере.")
        Finally
            If System.Runtime.InteropServices.Marshal.IsComObject(excelapp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excelapp)
            excelapp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Converts a batch of files with a single Word instance. Each key is a source path opened in
    ''' Word, and its value is the path the result is saved to with format code 0. Missing callbacks
    ''' get defaults that never cancel and that forward messages to Progress only when
    ''' reportProgress is True, so the rest of the method can invoke them without null checks.
    ''' </summary>
    Public Shared Sub HtmlToWordAsMany(htmlToDocPaths As IDictionary(Of String, String),
                                       Optional ByVal reportProgress As Boolean = False,
                                       Optional ByVal checkIsCancel As CancelConvertProcessHandler = Nothing,
                                       Optional ByVal progressHandler As ConvertProgressHandler = Nothing)
        Try
            If checkIsCancel Is Nothing Then
                checkIsCancel = Function() False
            End If
            If progressHandler Is Nothing Then
                ' The lambda captures reportProgress, so the flag still controls output even
                ' though every message goes through the delegate.
                progressHandler = Sub(message As String)
                                      If (reportProgress) Then
                                          Progress.ShowMessage(message)
                                      End If
                                  End Sub
            End If


            progressHandler.Invoke("Создаём объект Word.Application..")

            Dim wordapp As Object = CreateObject("Word.Application")

            progressHandler.Invoke("..Создали объект Word.Application.")
            progressHandler.Invoke("Microsoft Word.Application загружает документ..")

            If wordapp Is Nothing Then Throw New Exception()
            ' ConfirmConversions is switched off once on the application rather than on each Open
            ' call, so no file in the batch raises a conversion prompt.
            wordapp.Options.ConfirmConversions = False

            Try
                Dim doc As Object = Nothing

                Try
                    ' Dictionary order decides processing order. An exception on any file shows
                    ' one error box and stops the rest of the batch.
                    For Each htmlToDocPath In htmlToDocPaths
                        Dim file_name As String = htmlToDocPath.Key

                        doc = wordapp.Documents.Open(file_name)

                        progressHandler.Invoke("..Microsoft Word.Application загрузил документ.")

                        ' Path.Combine with a single argument returns it unchanged, so this is
                        ' only the target's base name plus .doc, used in progress messages. The
                        ' file is saved to htmlToDocPath.Value exactly as given.
                        Dim docFileName As String = IO.Path.Combine(IO.Path.GetFileNameWithoutExtension(
                                                                        htmlToDocPath.Value) + ".doc")
                        progressHandler.Invoke("Сохраняем " & docFileName & " ..")
                        doc.SaveAs(htmlToDocPath.Value, 0)
                        ' Cancellation is checked after the save, so the current file is always
                        ' written before the loop ends; the remaining pairs are skipped.
                        If (checkIsCancel.Invoke()) Then
                            Exit For
                        End If
                        progressHandler.Invoke("..Сохранили " & docFileName)
                    Next
                Catch ex As Exception
                    Alert.ShowErrorBox(ex, Nothing)
                Finally
                    ' The cleanup messages also go through progressHandler, so a custom handler
                    ' sees the whole lifecycle, including release of Word.
                    progressHandler.Invoke("Освобождаем объект документа ..")
                    Try
                        doc.Close()
                    Catch
                    End Try

                    If doc IsNot Nothing Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                    End If
                    doc = Nothing
                    progressHandler.Invoke("..Освободили объект документа")
                End Try
            Finally
                progressHandler.Invoke("Освобождаем объект Word.Application..")
                Try
                    wordapp.Quit()
                Catch
                End Try

                If wordapp IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(wordapp)
                End If
                wordapp = Nothing
                progressHandler.Invoke("..Освободили объект Word.Application..")
            End Try
        Catch ex As Exception
            _log.Error("Ошибка при работе с Word.Application", ex)
            Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." & vbCrLf & vbCrLf &
                "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
        End Try
    End Sub

    ''' <summary>
    ''' Converts an HTML file, or any file Word can read, to .doc beside it and returns the new
    ''' path, or Nothing on failure. When the AGenerateDocsInHtml setting is on, Word is skipped and
    ''' the input path comes back unchanged. Each call starts and quits its own Word instance.
    ''' </summary>
    Public Shared Function HtmlToWord(ByVal file_name As String,
                                      Optional ByVal reportProgress As Boolean = False,
                                      Optional ByVal disableAllowAutoFitInAllTables As Boolean = False) As String
        Try
            If (OBVEVO.Common.Settings.Instance.AGenerateDocsInHtml) Then
                Return file_name
            End If
            If reportProgress Then Progress.ShowMessage("Создаём объект Word.Application..")

            Dim wordapp As Object = CreateObject("Word.Application")

            If reportProgress Then Progress.ShowMessage("..Создали объект Word.Application.")
            If reportProgress Then Progress.ShowMessage("Microsoft Word.Application загружает документ..")

            If wordapp Is Nothing Then Throw New Exception()

            Try
                Dim doc As Object = Nothing

                Try
                    doc = wordapp.Documents.Open(file_name, ConfirmConversions:=False)
                    If reportProgress Then Progress.ShowMessage("..Microsoft Word.Application загрузил документ.")

                    ' Turning AllowAutoFit off on every table keeps Word from resizing the cells
                    ' to fit their contents in the saved document.
                    If disableAllowAutoFitInAllTables Then
                        With CType(doc, Word.Document)
                            For Each tbl As Word.Table In .Tables
                                tbl.AllowAutoFit = False
                            Next
                        End With
                    End If

                    ' For example, C:\rep\list.htm gives C:\rep\list.doc, and an input already
                    ' named list.doc maps to its own path.
                    Dim docFileName As String = IO.Path.Combine(
                            IO.Path.GetDirectoryName(file_name),
                            IO.Path.GetFileNameWithoutExtension(file_name) + ".doc")
                    If reportProgress Then Progress.ShowMessage("Сохраняем в формате .doc ..")
                    doc.SaveAs(docFileName, 0)
                    If reportProgress Then Progress.ShowMessage("..Сохранили в формате .doc.")
                    ' Returning inside the Try still runs both Finally blocks, so the document is
                    ' closed and Word is quit before the caller gets the path.
                    Return docFileName
                Catch ex As Exception
                    Alert.ShowErrorBox(ex, Nothing)
                Finally
                    If reportProgress Then Progress.ShowMessage("Освобождаем объект документа ..")
                    Try
                        doc.Close()
                    Catch
                    End Try

                    If doc IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(doc) Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                    End If
                    doc = Nothing
                    If reportProgress Then Progress.ShowMessage("..Освободили объект документа")
                End Try
            Finally
                If reportProgress Then Progress.ShowMessage("Освобождаем объект Word.Application..")
                Try
                    wordapp.Quit()
                Catch
                End Try

                If wordapp IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(wordapp) Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(wordapp)
                End If
                wordapp = Nothing
                If reportProgress Then Progress.ShowMessage("..Освободили объект Word.Application..")
            End Try
        Catch ex As Exception
            _log.Error("Ошибка при работе с Word.Application", ex)
            Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." & vbCrLf & vbCrLf &
                "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
        End Try
        ' Reached only after an exception has been shown; success always returns inside the Try.
        Return Nothing
    End Function

    ''' <summary>
    ''' Performs the same conversion as HtmlToWord, but a caller may pass its own Word instance in
    ''' wordObj. If(...) evaluates CreateObject only when wordObj is Nothing.
    ''' </summary>
    Public Shared Function HtmlToWord2(ByVal file_name As String,
                                      Optional ByVal reportProgress As Boolean = False,
                                      Optional ByVal disableAllowAutoFitInAllTables As Boolean = False,
                                      Optional ByVal wordObj As Object = Nothing) As String
        Try
            If (OBVEVO.Common.Settings.Instance.AGenerateDocsInHtml) Then
                Return file_name
            End If
            If reportProgress Then Progress.ShowMessage("Создаём объект Word.Application..")

            Dim wordapp As Object = If(wordObj, CreateObject("Word.Application"))
            If reportProgress Then Progress.ShowMessage("..Создали объект Word.Application.")
            If reportProgress Then Progress.ShowMessage("Microsoft Word.Application загружает документ..")

            If wordapp Is Nothing Then Throw New Exception()

            Try
                Dim doc As Object = Nothing

                Try
                    doc = wordapp.Documents.Open(file_name, ConfirmConversions:=False)
                    If reportProgress Then Progress.ShowMessage("..Microsoft Word.Application загрузил документ.")

                    If disableAllowAutoFitInAllTables Then
                        With CType(doc, Word.Document)
                            For Each tbl As Word.Table In .Tables
                                tbl.AllowAutoFit = False
                            Next
                        End With
                    End If

                    Dim docFileName As String = IO.Path.Combine(
                            IO.Path.GetDirectoryName(file_name),
                            IO.Path.GetFileNameWithoutExtension(file_name) + ".doc")
                    If reportProgress Then Progress.ShowMessage("Сохраняем в формате .doc ..")
                    doc.SaveAs(docFileName, 0)
                    If reportProgress Then Progress.ShowMessage("..Сохранили в формате .doc.")
                    Return docFileName
                Catch ex As Exception
                    Alert.ShowErrorBox(ex, Nothing)
                Finally
                    If reportProgress Then Progress.ShowMessage("Освобождаем объект документа ..")
                    Try
                        doc.Close()
                    Catch
                    End Try

                    If doc IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(doc) Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                    End If
                    doc = Nothing
                    If reportProgress Then Progress.ShowMessage("..Освободили объект документа")
                End Try
            Finally
                ' The test is on wordObj, not wordapp: a passed-in instance stays open and remains
                ' the caller's to quit, while one created here is quit and released.
                If wordObj Is Nothing Then
                    If reportProgress Then Progress.ShowMessage("Освобождаем объект Word.Application..")
                    Try
                        wordapp.Quit()
                    Catch
                    End Try

                    If wordapp IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(wordapp) Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(wordapp)
                    End If
                    wordapp = Nothing
                    If reportProgress Then Progress.ShowMessage("..Освободили объект Word.Application..")
                End If
            End Try
        Catch ex As Exception
            _log.Error("Ошибка при работе с Word.Application", ex)
            Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." & vbCrLf & vbCrLf &
                "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Converts using a Word instance the caller owns. It neither creates nor quits aWord and only
    ''' closes and releases the document it opened, even though the creation progress messages still
    ''' appear. Conversion failures show an error box. A Nothing aWord reaches only the log, with no
    ''' alert, and the method returns Nothing.
    ''' </summary>
    Public Shared Function HtmlToWordTransitive(ByVal file_name As String, aWord As Object, Optional ByVal reportProgress As Boolean = False, Optional ByVal disableAllowAutoFitInAllTables As Boolean = False) As String
        Try
            If (OBVEVO.Common.Settings.Instance.AGenerateDocsInHtml) Then
                Return file_name
            End If
            If reportProgress Then Progress.ShowMessage("Создаём объект Word.Application..")


            If reportProgress Then Progress.ShowMessage("..Создали объект Word.Application.")
            If reportProgress Then Progress.ShowMessage("Microsoft Word.Application загружает документ..")

            If aWord Is Nothing Then Throw New Exception()

            Dim doc As Object = Nothing
            Try
                ' Unlike the other converters, this opens without ConfirmConversions:=False, so
                ' whether a conversion prompt can appear depends on how the caller configured
                ' aWord.
                doc = aWord.Documents.Open(file_name)
                If reportProgress Then Progress.ShowMessage("..Microsoft Word.Application загрузил документ.")
                If disableAllowAutoFitInAllTables Then
                    With CType(doc, Word.Document)
                        For Each tbl As Word.Table In .Tables
                            tbl.AllowAutoFit = False
                        Next
                    End With
                End If

                Dim docFileName As String = IO.Path.Combine(
                        IO.Path.GetDirectoryName(file_name),
                        IO.Path.GetFileNameWithoutExtension(file_name) + ".doc")
                If reportProgress Then Progress.ShowMessage("Сохраняем в формате .doc ..")
                doc.SaveAs(docFileName, 0)
                If reportProgress Then Progress.ShowMessage("..Сохранили в формате .doc.")
                Return docFileName
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                If reportProgress Then Progress.ShowMessage("Освобождаем объект документа ..")
                Try
                    doc.Close()
                Catch
                End Try

                If doc IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(doc) Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                End If
                doc = Nothing
                If reportProgress Then Progress.ShowMessage("..Освободили объект документа")
            End Try

        Catch ex As Exception
            _log.Error("Ошибка при работе с Word.Application", ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Saves an HTML file as .docx beside it using early-bound interop and a hidden Word instance,
    ''' returning the new path or Nothing after an error box. Close and Quit in the Finally are not
    ''' wrapped, so an exception from them leaves the method instead of being shown.
    ''' </summary>
    Public Shared Function HtmlToDocx(htmlPath As String) As String
        Dim wordApplication As Microsoft.Office.Interop.Word.Application = Nothing
        Dim wordDocument As Microsoft.Office.Interop.Word.Document = Nothing

        Dim docxPath As String

        Try
            wordApplication = New Microsoft.Office.Interop.Word.Application()
            wordApplication.Visible = False

            wordDocument = wordApplication.Documents.Open(htmlPath)
            ' ChangeExtension replaces only the last extension, so C:\a\report.htm becomes
            ' C:\a\report.docx.
            docxPath = IO.Path.ChangeExtension(htmlPath, ".docx")
            wordDocument.SaveAs2(docxPath, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatXMLDocument)

            Return docxPath
        Catch exc As Exception
            Alert.ShowErrorBox(exc, Nothing)
        Finally
            If wordDocument IsNot Nothing Then
                wordDocument.Close()

                Runtime.InteropServices.Marshal.ReleaseComObject(wordDocument)
            End If
            If wordApplication IsNot Nothing Then
                wordApplication.Quit()

                Runtime.InteropServices.Marshal.ReleaseComObject(wordApplication)
            End If
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Opens file_name in a new Word instance, saves it to toFile with save format code 10, and
    ''' returns toFile, or Nothing after an error. Word is quit in the Finally whether or not the
    ''' save succeeded.
    ''' </summary>
    Public Shared Function WordToHtml(ByVal file_name As String, toFile As String) As String
        Try
            Dim wordapp As Object = CreateObject("Word.Application")

            If wordapp Is Nothing Then Throw New Exception()

            Try
                Dim doc As Object = Nothing
                Try
                    doc = wordapp.Documents.Open(file_name)
                    doc.SaveAs(toFile, 10)
                    Return toFile
                Catch ex As Exception
                    Alert.ShowErrorBox(ex, Nothing)
                Finally
                    Try
                        doc.Close()
                    Catch

                    End Try

                    If doc IsNot Nothing Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                    End If
                    doc = Nothing
                End Try
            Finally
                Try
                    wordapp.Quit()
                Catch
                End Try

                If wordapp IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(wordapp)
                End If
                wordapp = Nothing
            End Try
        Catch ex As Exception
            _log.Error("Ошибка при работе с Word.Application", ex)
            Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." & vbCrLf & vbCrLf &
                "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Merges Word files into one .doc saved beside file_name and returns its path. The first file
    ''' is passed to Documents.Add as the template of a new document, so its content starts the
    ''' result. Each later file is appended after a page break at the end of the story, so files a,
    ''' b, c give a, break, b, break, c. An empty list yields a blank document that is still saved.
    ''' </summary>
    Public Shared Function MoreWordInSingle(ByVal file_name As String, files As ArrayList) As String

        Try
            Dim wordapp As Object = CreateObject("Word.Application")

            If wordapp Is Nothing Then Throw New Exception()

            Try
                Dim doc As Object = Nothing
                Try
                    If files.Count > 0 Then
                        doc = wordapp.Documents.Add(files.Item(0))
                    Else
                        doc = wordapp.Documents.Add
                    End If
                    Dim i As Integer
                    For i = 1 To files.Count - 1
                        ' These steps work through wordapp.Selection, so they depend on the newly
                        ' added document being the active one in this Word instance.
                        wordapp.Selection.EndOf(WdUnits.wdStory)
                        wordapp.Selection.InsertBreak(WdBreakType.wdPageBreak)
                        wordapp.Selection.InsertFile(files.Item(i))
                    Next
                    ' file_name contributes only its folder and base name, so C:\r\all.htm is
                    ' saved as C:\r\all.doc.
                    Dim docFileName As String = IO.Path.Combine(
                        IO.Path.GetDirectoryName(file_name),
                        IO.Path.GetFileNameWithoutExtension(file_name) + ".doc")

                    doc.SaveAs(docFileName, 0)

                    Return docFileName

                Catch ex As Exception
                    Alert.ShowErrorBox(ex, Nothing)
                Finally
                    Try
                        doc.Close()
                    Catch

                    End Try

                    If doc IsNot Nothing Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                    End If
                    doc = Nothing
                End Try
            Finally
                Try
                    wordapp.Quit()
                Catch
                End Try

                If wordapp IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(wordapp)
                End If
                wordapp = Nothing
            End Try
        Catch ex As Exception
            _log.Error("Ошибка при работе с Word.Application", ex)
            Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." & vbCrLf & vbCrLf &
                "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Opens fileName in a new Excel instance and saves it as .xls beside it, returning the new
    ''' path or Nothing after an error box. With format 0, SaveAs gets no format argument and Excel
    ''' chooses its own; any other value is passed through as the file format code.
    ''' </summary>
    Public Shared Function HtmlToExcel(fileName As String, Optional format As Integer = 0) As String

        Try
            Dim excelapp As Object = CreateObject("Excel.Application")

            If excelapp Is Nothing Then Throw New Exception()

            Try
                Dim doc As Object = Nothing
                Try
                    doc = excelapp.Workbooks.Open(fileName)
                    Dim docFileName As String = IO.Path.Combine(
                        IO.Path.GetDirectoryName(fileName),
                        IO.Path.GetFileNameWithoutExtension(fileName) + ".xls")
                    If format = 0 Then
                        doc.SaveAs(docFileName)
                    Else
                        doc.SaveAs(docFileName, format)
                    End If
                    Return docFileName
                Catch ex As Exception
                    Alert.ShowErrorBox(ex, Nothing)
                Finally
                    Try
                        doc.Close()
                    Catch ex As Exception

                    End Try
                    If doc IsNot Nothing Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                    End If
                    doc = Nothing
                End Try
            Finally
                Try
                    excelapp.Quit()
                Catch ex As Exception

                End Try
                ' excelapp cannot be Nothing here, because the check above throws before this Try
                ' is entered.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(excelapp)
                excelapp = Nothing
            End Try
        Catch ex As Exception
            _log.Error("Ошибка при работе с Excel.Application", ex)
            Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Excel.Application." & vbCrLf & vbCrLf &
                "Проверьте, что Microsoft Excel корректно установлен на этом компьютере.")
        End Try
        Return Nothing
    End Function

    Public Shared Sub OpenWordDocumentForN(ByVal resultHtmlFileName As String)

    End Sub

    ''' <summary>
    ''' Converts the HTML file resultHtmlFileName to a PDF at docFileName through Word. A target
    ''' longer than 255 characters has its base name shortened. If shortening cannot make it fit,
    ''' PathTooLongException is logged and reported through Progress without being rethrown; any
    ''' other error is logged, reported and rethrown.
    ''' </summary>
    Public Shared Sub SaveAsPdfByWord(ByVal docFileName As String, resultHtmlFileName As String)
        Try
            Dim wordapp As Object = CreateObject("Word.Application")

            If wordapp Is Nothing Then Throw New Exception()

            Dim doc As Object = Nothing

            ' Uses the same open options as the first attempt in PrintHtmlWordDocument (read-only,
            ' hidden, web page format), but with no fallback Open if Word rejects them.
            doc = wordapp.Documents.Open(FileName:=resultHtmlFileName, ConfirmConversions:=False, ReadOnly:=True, AddToRecentFiles:=False, Revert:=True, Visible:=False, OpenAndRepair:=False, NoEncodingdialog:=True, DocumentDirection:=WdDocumentViewDirection.wdDocumentViewLtr, Format:=WdOpenFormat.wdOpenFormatWebPages)

            If docFileName.Length > 255 Then 'ограничиваем в 255 симв

                Dim fileName As String = System.IO.Path.GetFileName(docFileName)
                Dim path As String = Left(docFileName, docFileName.Length - fileName.Length)
                ' path keeps its trailing separator, and the amount over 249 characters is what
                ' must be cut from the name. For example, a 240-character folder and a
                ' 20-character name give 20+240-249 = 11.
                Dim intLenForFileName As Integer = fileName.Length + path.Length - 249 '6 от PDF

                ' Continuing the example, 11 <= 20, so the stem is cut to 20-11 = 9 characters and
                ' .pdf is appended, giving a 13-character name and a 253-character path. With a
                ' 290-character folder and a 10-character name, the excess is 51, larger than the
                ' name, so PathTooLongException is thrown. When the excess equals the name length,
                ' the name becomes just .pdf.
                If intLenForFileName <= fileName.Length Then
                    fileName = Left(System.IO.Path.GetFileNameWithoutExtension(fileName), fileName.Length - intLenForFileName)
                    ' Only this branch forces the .pdf extension; a short docFileName is used
                    ' exactly as given.
                    fileName = fileName + ".pdf"
                    docFileName = IO.Path.Combine(path, fileName)
                    doc.SaveAs(docFileName, WdSaveFormat.wdFormatPDF)
                Else
                    Throw New PathTooLongException()
                End If
            Else
                doc.SaveAs(docFileName, WdSaveFormat.wdFormatPDF)
            End If
        Catch ex As PathTooLongException

            _log.Error(String.Format("Не удалось создать PDF файл {0}", System.IO.Path.GetFileNameWithoutExtension(resultHtmlFileName) + ".pdf"), ex)
            Progress.ShowMessage(String.Format("Не удалось создать PDF файл {0}", System.IO.Path.GetFileNameWithoutExtension(resultHtmlFileName) + ".pdf"))
        Catch e As Exception
            _log.Error(String.Format("Не удалось создать PDF файл {0}", System.IO.Path.GetFileNameWithoutExtension(resultHtmlFileName) + ".pdf"), e)
            Progress.ShowMessage(String.Format("Не удалось создать PDF файл {0}", System.IO.Path.GetFileNameWithoutExtension(resultHtmlFileName) + ".pdf"))
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens file_name in Word and, for documents under 1200 pages, deletes text in two passes,
    ''' then saves in place. The first pass runs from the range Word's GoTo returns for the last
    ''' table to the end of the story; the second runs from the last line to the end. Documents of
    ''' 1200 pages or more are saved unchanged. Editing errors show an error box, while errors
    ''' creating Word or opening the file only reach the log.
    ''' </summary>
    Public Shared Sub DeleteFooterFromRegistryBuilding(ByVal file_name As String)
        Try
            Dim wordapp As Object = CreateObject("Word.Application")

            If wordapp Is Nothing Then Throw New Exception()

            Dim doc As Object


            doc = wordapp.Documents.Open(file_name)
            Try
                ' The late-bound call returns Object, so the page count goes through
                ' Convert.ToInt32 before the comparison with 1200.
                Dim pageCount As Object = doc.ComputeStatistics(WdStatistic.wdStatisticPages)
                If Convert.ToInt32(pageCount) < 1200 Then
                    Dim rng As Word.Range = doc.Range.GoTo(WdGoToItem.wdGoToTable,
                                                  WdGoToDirection.wdGoToLast)
                    ' EndOf with wdExtend keeps the range's start and moves its end to the end of
                    ' the main story, so the following Delete removes everything from that point
                    ' onward.
                    rng.EndOf(Unit:=WdUnits.wdStory, Extend:=WdMovementType.wdExtend)
                    ' Count is read from the range after it was extended, so the delete covers
                    ' exactly the characters the range now spans.
                    rng.Delete(Unit:=WdUnits.wdCharacter, Count:=rng.Characters.Count)
                    rng = Nothing

                    ' The second deletion works on the text left after the first. It takes the
                    ' range Word returns for the last line and again extends it to the end.
                    rng = doc.Range.GoTo(WdGoToItem.wdGoToLine,
                                                  WdGoToDirection.wdGoToLast)
                    rng.EndOf(Unit:=WdUnits.wdStory, Extend:=WdMovementType.wdExtend)
                    rng.Delete(Unit:=WdUnits.wdCharacter, Count:=rng.Characters.Count)
                    rng = Nothing
                End If
                ' Save writes over file_name in its current format and runs on both sides of the
                ' page-count test.
                doc.Save()
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                Try
                    doc.Close()
                Catch

                End Try

                If doc IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                End If
                doc = Nothing

                Try
                    wordapp.Quit()
                Catch
                End Try

                If wordapp IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(wordapp)
                End If
                wordapp = Nothing
            End Try
        Catch ex As Exception
            _log.Error("Ошибка при удалении подписи с последней страницы реестра застройщика", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the part of str before its first null character: "AB" &amp; ChrW(0) &amp; "C" gives
    ''' "AB", a string without nulls comes back whole, and an empty string gives an empty string. A
    ''' Nothing str fails at str.Length.
    ''' </summary>
    Private Shared Function GetStringWithoutNullValue(ByVal str As String) As String
        Dim sb As New StringBuilder

        For i As Integer = 0 To str.Length - 1 Step 1
            Dim s As String = str.Chars(i)
            If Asc(s) <> 0 Then
                sb.Append(s)
            Else
                Exit For
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Polled by HtmlToWordAsMany after each saved file; returning True ends the batch and leaves
    ''' the remaining pairs unconverted.
    ''' </summary>
    Public Delegate Function CancelConvertProcessHandler() As Boolean
    ''' <summary>
    ''' Polled by PrintHtmlWordDocument after Word starts, after the file loads and before the
    ''' printer dialog; True aborts quietly through OperationCanceledException.
    ''' </summary>
    Public Delegate Function CancelPrintHandler() As Boolean
    ''' <summary>
    ''' Receives each status line from HtmlToWordAsMany, including the cleanup messages; when none
    ''' is given, the method supplies one that writes to Progress.
    ''' </summary>
    Public Delegate Sub ConvertProgressHandler(message As String)

End Class
End Namespace
