' Exposes the application's shared database connection, background data exchanger and task
' scheduler through IMaintenanceBridge so maintenance code can shut them down and restart them.
' CloseAllConnections works in a fixed order: it stops data exchange, then cancels and waits for
' scheduled tasks, then closes the shared connection DB.g_Connection. OpenDbConnection and
' StartBackgroundThreads bring the connection and tasks back. ExportProcedure writes one managed
' procedure, with its debtor, to an XML fragment file. It reports progress through the callback
' and logs any failure, returning False instead of throwing.
Imports System.Threading
Imports OBVEVO.Data
Imports OBVEVO.Interop
Imports GARTARO.Data.CS.Maintenance
Imports log4net

Namespace CreditorClaims
Public Class MaintenanceBridge
    Implements IMaintenanceBridge

    Private _logger As ILog = LogManager.GetLogger(GetType(MaintenanceBridge))

    Public ReadOnly Property Connection() As IDbConnection Implements IMaintenanceBridge.Connection
        Get
            ' Returns the shared global connection itself, so replacing it in OpenDbConnection
            ' changes what later reads of this property see.
            Return DB.g_Connection
        End Get
    End Property

    Public Sub CloseAllConnections() Implements IMaintenanceBridge.CloseAllConnections
        ' Order matters: transfers and tasks are stopped and waited on before the connection they
        ' may be using is closed.
        StopDataTransfer()

        StopBackgroundThreads()

        CloseDbConnection()
    End Sub

    Public Sub StopDataTransfer() Implements IMaintenanceBridge.StopDataTransfer
        ' Automatic exchange is disabled first so no new exchange starts while the current one is
        ' cancelled and awaited.
        BackgroundDataExchanger.Instance.DisableAutomaticExchange()
        BackgroundDataExchanger.Instance.CancelDataTransfer()
        If Thread.CurrentThread.GetApartmentState = ApartmentState.STA Then
            ' В STA потоках, иначе поток замирает.
            While BackgroundDataExchanger.Instance.IsDataExchangeProcessing
                System.Windows.Forms.Application.DoEvents()
            End While
        Else
            ' Работаем с МТА.
            While BackgroundDataExchanger.Instance.IsDataExchangeProcessing
                ' Polls every 100 ms with no timeout; it returns only once the processing flag
                ' clears.
                Thread.Sleep(100)
            End While
        End If
    End Sub

    Public Sub StopBackgroundThreads() Implements IMaintenanceBridge.StopBackgroundThreads
        ' Остановить все фоновые потоки.
        TaskScheduler.Instance.CancelAll()
        ' Blocks after cancelling so the caller continues only when the scheduler has gone idle.
        TaskScheduler.Instance.WaitUntilIdle()
    End Sub

    Public Sub StartBackgroundThreads() Implements IMaintenanceBridge.StartBackgroundThreads
        TaskScheduler.Instance.ActivateAll()
    End Sub

    Public Sub CloseDbConnection() Implements IMaintenanceBridge.CloseDbConnection
        DB.CloseDatabaseConnection(DB.g_Connection)
    End Sub

    Public Sub OpenDbConnection() Implements IMaintenanceBridge.OpenDbConnection
        ' An already open connection is left untouched, so calling this repeatedly is harmless.
        If DB.g_Connection Is Nothing OrElse DB.g_Connection.State <> ConnectionState.Open Then
            If DB.g_Connection IsNot Nothing Then
                DB.g_Connection.Dispose()
            End If
            Dim connect As IDbConnection = DB.GetConnectionByConfig()
            ' The global is assigned only after Open succeeds; an exception from Open propagates
            ' to the caller.
            connect.Open()
            DB.g_Connection = connect
        End If
    End Sub

    Public Function GetActiveConnectionsCount() As Integer Implements IMaintenanceBridge.GetActiveConnectionsCount
        Return BO.LegacyBO.GetActiveUserCount()
    End Function

#Region "Экспорт-импорт процедуры"

    Public Function ExportProcedure(ByVal ManProcId As Guid, ByVal fileName As String, ByVal progress As Action(Of String, Integer)) As Boolean Implements IMaintenanceBridge.ExportProcedure
        ' Passes True for every export option, so the full set of procedure data is requested.
        Dim ExportSetting As ExportProcedureSetting = Controllers.ExportImportProcedureController.GetExportProcedureSetting(True, True, True, True, True, True, True)

        Dim DeptorDT As DeptorDS = Nothing
        Dim ProcType As Guid = Guid.Empty
        Try
            Dim ProcDt As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(ManProcId)
            ' This exception, like the one for a missing debtor, is caught below, logged, and
            ' turned into a False result.
            If Not ProcDt.ManagerProcedure.Any() Then
                Throw New Exception(String.Format("Нет найдена процедура {0}.", ManProcId))
            End If
            Dim DeptorId As Guid = ProcDt.ManagerProcedure(0).deptor_id
            ProcType = ProcDt.ManagerProcedure(0).procedure_id
            DeptorDT = BO.DeptorBO.GetById(DeptorId)
            If Not DeptorDT.Deptor.Any Then
                Throw New Exception(String.Format("Нет найден должник {0}.", DeptorId))
            End If
            Dim IsBuildDeptor As Boolean = BO.DeptorBO.IsBuilder(DeptorDT.Deptor(0))

            ' Reads the database version from the system table through the shared connection; the
            ' version is passed to the export writer.
            Dim DbVersion As String = BO.SystemBO.GetSystemTableValue("VERSION", Connection)

            Dim xmlSettings As New System.Xml.XmlWriterSettings
            xmlSettings.Indent = True
            ' Fragment conformance lets the writer emit content without requiring a single root
            ' element.
            xmlSettings.ConformanceLevel = System.Xml.ConformanceLevel.Fragment

            ' File.Create overwrites any existing file. The writer is disposed before the stream,
            ' which flushes the XML into the file.
            Using fileStream As System.IO.FileStream = System.IO.File.Create(fileName), _
            xmlWriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(fileStream, xmlSettings)
                Controllers.ExportProcedureController.SetDataInFile(xmlWriter, ExportSetting, ManProcId, DeptorId, ProcType, IsBuildDeptor, DbVersion, progress)

                ' Disposal still runs before the return completes; an error during flushing is
                ' caught and yields False.
                Return True
            End Using
        Catch ex As Exception
            ' The debtor name is logged only if the debtor was loaded. ProcType is still
            ' Guid.Empty when the failure happened before it was read.
            _logger.Error(String.Format("Произошла ошибка при экспорте процедуры в ходе оптимизации БД (должник: {0}, ИД процедуры: {1}, Тип процедуры: {2}).", If(DeptorDT IsNot Nothing AndAlso DeptorDT.Deptor.Any, DeptorDT.Deptor(0).name, String.Empty), ManProcId, ProcType), ex)

            Return False
        End Try
    End Function

#End Region ' //Экспорт-импорт процедуры

    Public Function GetProcedureFM(ByVal ManProcId As Guid) As String Implements IMaintenanceBridge.GetProcedureFM
        Return BO.FileStorageBO.GetProcedureFolderPath(ManProcId)
    End Function

    Public Function IsLicenseOneDebtor() As Boolean Implements IMaintenanceBridge.IsLicenseOneDebtor
        ' False when no license is loaded; True only when the license allows exactly one debtor.
        Return LicenseManager2.CurrentLicense IsNot Nothing AndAlso LicenseManager2.CurrentLicense.debtors_count = 1
    End Function
End Class
End Namespace
