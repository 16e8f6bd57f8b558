' Starts the WinForms application: it sets up visual styles, log4net logging and Russian culture,
' and registers handlers that show any unhandled exception in a message box. It then either
' returns after the integration print path or shows a print preview with sample data. Returns 0
' normally and 255 if startup throws.
Imports System.Windows.Forms
Imports System.Threading

Module Common

    <STAThread()> _
    Public Function Main(ByVal CmdArgs() As String) As Integer

        ' Поддержка стилей на Windows XP
        ' http://msdn.microsoft.com/en-us/library/ms229495.aspx
        If Environment.Version.Major > 1 Then
            Application.EnableVisualStyles()
        End If

        ' Настраивает систему журналирования по файлу App.Config
        log4net.Config.XmlConfigurator.Configure()

        Try

            ' Устанавливаем культуру на Россию, чтобы дата и время отображались по-русски
            Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("ru-RU")
            Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture

            ' Устанавливаем обработчики ошибок, чтобы они отображались пользователю
            AddHandler Application.ThreadException, AddressOf OnThreadException
            ' Both handlers are registered before any UI work, so failures in either print path
            ' reach AlertError.
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException

            ' Проверяем, запущена ли программа через интеграцию с ПК ПЭП 
            If GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.IsUseIntegration() AndAlso GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.IsPrintByPEP(True) Then
                ' The preview is skipped only when both checks return true.
                Return 0
            Else
                ' Программа запущена автономно, печатем тестовый конверт
                GALRIRIX.PrintEnvelope.UI.ShowPrintPreviewWithSampleData()
            End If

            Return 0

        Catch ex As Exception
            AlertError(ex)
            ' 255 separates a startup failure from the 0 that both normal paths return.
            Return 255
        End Try

    End Function

    Public Sub OnThreadException(ByVal sender As Object, ByVal t As ThreadExceptionEventArgs)
        Try
            AlertError(t.Exception)
        Catch ex As Exception
            ' If reporting fails, the new exception is reported once more, and the Finally exits
            ' the application whether or not that second report succeeds.
            Try
                AlertError(ex)
            Finally
                Application.Exit()
            End Try
        End Try
    End Sub

    Public Sub OnUnhandledException(ByVal sender As Object, ByVal t As UnhandledExceptionEventArgs)
        Try
            ' The CType throws if ExceptionObject is not an Exception, which sends control to the
            ' Catch below.
            AlertError(CType(t.ExceptionObject, Exception))
        Catch ex As Exception
            Try
                AlertError(ex)
            Finally
                Application.Exit()
            End Try
        End Try
    End Sub

    Public Sub AlertError(ByVal ex As System.Exception)
        ' The type, message and stack trace each go on their own line, with the product name as
        ' the caption.
        MessageBox.Show(Nothing, ex.GetType.FullName + vbCrLf + ex.Message + vbCrLf + ex.StackTrace, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Module
