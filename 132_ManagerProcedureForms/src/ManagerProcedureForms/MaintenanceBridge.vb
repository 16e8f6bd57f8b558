' Implements the maintenance bridge by delegating to shared application state: the global database
' connection, the background data-exchange singleton and the task scheduler. CloseAllConnections
' stops data transfer, then waits for scheduled tasks, and only then closes the connection.
' OpenDbConnection and StartBackgroundThreads reverse that shutdown. ExportProcedure writes one
' procedure and its debtor to an XML fragment file, reporting progress through the callback and
' returning False instead of throwing.
Imports log4net

Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.Interop.Controllers
Imports OBVEVO.Interop
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports GARTARO.Data.CS.Maintenance

Namespace ManagerProcedureForms
Public Class MaintenanceBridge
    Implements IMaintenanceBridge

    Private log As ILog = LogManager.GetLogger(GetType(MaintenanceBridge))

#Region "IMaintenanceBridge Members"

    Public ReadOnly Property Connection() As IDbConnection Implements IMaintenanceBridge.Connection
        Get
            Return DB.g_Connection
        End Get
    End Property

    Public Sub CloseAllConnections() Implements IMaintenanceBridge.CloseAllConnections
        StopDataTransfer()
        StopBackgroundThreads()
        CloseDbConnection()
    End Sub

    Public Sub StopDataTransfer() Implements IMaintenanceBridge.StopDataTransfer

        ' Automatic exchange is disabled before cancelling, so no new exchange should begin during
        ' the wait below.
        BackgroundDataExchange.Instance.DisableAutomaticExchange()
        BackgroundDataExchange.Instance.CancelDataTransfer()

        ' On an STA thread the wait calls Application.DoEvents so the window keeps handling
        ' messages; other threads poll every 100 ms. Neither loop has a timeout, so the call
        ' blocks until processing ends.
        If Thread.CurrentThread.GetApartmentState = ApartmentState.STA Then
            While BackgroundDataExchange.Instance.IsDataExchangeProcessing
                Application.DoEvents()
            End While
        Else
            While BackgroundDataExchange.Instance.IsDataExchangeProcessing
                Thread.Sleep(100)
            End While
        End If
    End Sub

    Public Sub StopBackgroundThreads() Implements IMaintenanceBridge.StopBackgroundThreads
        CreditorClaims.TaskScheduler.Instance.CancelAll()
        CreditorClaims.TaskScheduler.Instance.WaitUntilIdle()
    End Sub

    Public Sub StartBackgroundThreads() Implements IMaintenanceBridge.StartBackgroundThreads
        CreditorClaims.TaskScheduler.Instance.ActivateAll()
    End Sub

    Public Sub CloseDbConnection() Implements IMaintenanceBridge.CloseDbConnection
        DB.CloseDatabaseConnection(DB.g_Connection)
    End Sub

    Public Sub OpenDbConnection() Implements IMaintenanceBridge.OpenDbConnection
        ' The connection is replaced only when it is missing or not Open. The new connection is
        ' assigned to the global only after Open succeeds, so a failed Open leaves g_Connection
        ' holding the disposed old object, or Nothing.
        If DB.g_Connection Is Nothing OrElse DB.g_Connection.State <> ConnectionState.Open Then
            If DB.g_Connection IsNot Nothing Then DB.g_Connection.Dispose()
            Dim conn = DB.GetConnectionByConfig
            conn.Open()
            DB.g_Connection = conn
        End If
    End Sub

    Public Function GetActiveConnectionsCount() As Integer Implements IMaintenanceBridge.GetActiveConnectionsCount
        Return LegacyBO.GetActiveUserCount()
    End Function

    Public Function ExportProcedure(ByVal id As Guid,
                                     ByVal fname As String, ByVal onUpdate As Action(Of String, Integer)) As Boolean Implements IMaintenanceBridge.ExportProcedure
        Dim isSuccess As Boolean

        Dim OptionsDataExchange = ExportImportProcedureController.GetExportProcedureSetting(True, True, True, True, True, True, True)
        Dim dtDeptor As DeptorDS = Nothing
        ' These are declared outside the Try so the Catch can log them; procType stays Guid.Empty
        ' if the failure happens before the procedure row is read.
        Dim procType As Guid = Guid.Empty
        Try
            Dim dt = ManagerProcedureBO.GetByManProcId(id)
            ' A missing procedure or debtor is thrown so it reaches the same logging and False
            ' result as any other failure.
            If (Not dt.ManagerProcedure.Any) Then
                Throw New Exception(String.Format("Нет найдена процедура {0}.", id))
            End If

            Dim deptorId As Guid = dt.ManagerProcedure(0).deptor_id
            procType = dt.ManagerProcedure(0).procedure_id
            dtDeptor = DeptorBO.GetById(deptorId)

            If (Not dtDeptor.Deptor.Any) Then
                Throw New Exception(String.Format("Нет найден должник {0}.", deptorId))
            End If

            Dim isBuilder As Boolean = DeptorBO.IsBuilder(dtDeptor.Deptor(0))
            Dim amversion = SystemBO.GetSystemTableValue("VERSION", Connection)

            Dim writeSettings = New XmlWriterSettings
            writeSettings.Indent = True
            ' Fragment conformance lets the controller write several top-level elements without a
            ' single root.
            writeSettings.ConformanceLevel = ConformanceLevel.Fragment

            Dim fStream = File.Create(fname)

            Dim xmlW = XmlWriter.Create(fStream, writeSettings)
            ' The nested Using disposes the XML writer before the stream, so buffered XML is
            ' flushed before the file closes.
            Using fStream
                Using xmlW

                    ExportProcedureController.SetDataInFile(xmlW,
                                                            OptionsDataExchange,
                                                            id, deptorId, procType, isBuilder,
                                                            amversion, onUpdate)
                    ' Set only after SetDataInFile returns; an exception during writing returns
                    ' False and can leave a partial file on disk.
                    isSuccess = True
                End Using
            End Using

        Catch ex As Exception
            Dim debtorName As String = If((dtDeptor IsNot Nothing) AndAlso (dtDeptor.Deptor.Any), dtDeptor.Deptor(0).name, String.Empty)
            log.Error($"Произошла ошибка при экспорте процедуры в ходе оптимизации БД (должник: {debtorName}, ИД процедуры: {id}, Тип процедуры: {procType}).", ex)
            isSuccess = False

        End Try
        Return isSuccess
    End Function


    Public Function GetProcedureFM(ByVal id As Guid) As String Implements IMaintenanceBridge.GetProcedureFM
        Return FileStorageBO.GetProcedureFolderPath(id)
    End Function

    Public Function IsLicenseOneDebtor() As Boolean Implements IMaintenanceBridge.IsLicenseOneDebtor

        ' False when no license is loaded; True only for a license allowing exactly one debtor.
        Return LicenseManager2.CurrentLicense IsNot Nothing AndAlso LicenseManager2.CurrentLicense.debtors_count = 1

    End Function

#End Region

End Class
End Namespace
