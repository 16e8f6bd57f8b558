' Builds the AssemblyAdapter for the assembly of the current procedure and section, and keeps the
' last one in a single cached field. Reading Adapter always rebuilds it from the database and
' overwrites the cache. AssemblySourceCache only returns what is stored there, which
' SetAssemblyAdapter may replace and ClearDataSource may drop, so it is Nothing until Adapter has
' been read or an adapter has been set.
Imports GARTARO.Data.CS.CreditorMeeting
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.Data.CS
Imports OBVEVO.Domain.CreditorMeetings
Imports GARTARO.Common.CS
Imports log4net
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
    Public Class AssemblySourceProvider
        Inherits DataSourceView
        Public Sub New(view As OBVEVO.UIBase.IView)
            MyBase.New(view)
            ' Each ClearDataSource clears the cache until a caller sets this to True, for example
            ' to keep a substituted adapter across a page refresh.
            NotClearCacheWhenRefresh = False
        End Sub

        Private _adapterCache As AssemblyAdapter = Nothing
        Private _notClearCache As Boolean

        <Obsolete("Использовать AssemblySourceCache")>
        Public Overrides ReadOnly Property Adapter As BaseAdapter
            Get
                ' Each read queries the procedure and assembly again and discards any adapter put
                ' in place by SetAssemblyAdapter.
                _adapterCache = GetAssembles()
                Return _adapterCache
            End Get
        End Property

        ''' <summary>
        ''' Провайдер таблицы собраний
        ''' </summary>
        ''' <returns>В отличие от Adapter при NotClearCacheWhenRefresh ссылается на другой объект
        ''' </returns>
        Public ReadOnly Property AssemblySourceCache As AssemblyAdapter
            Get
                Return _adapterCache
            End Get
        End Property

        ''' <summary>
        ''' при обновлении страницы например при открытии
        ''' не очищается кэш
        ''' </summary>
        Public Property NotClearCacheWhenRefresh As Boolean
            Get
                Return _notClearCache
            End Get
            Set
                _notClearCache = Value
            End Set
        End Property

        Public Overrides Sub ClearDataSource()
            ' With the flag on, the cached adapter survives, so AssemblySourceCache keeps
            ' returning it after the view is refreshed.
            If Not NotClearCacheWhenRefresh Then
                _adapterCache = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Использовать для оналичивания в интерфейсах расширения Собрания (АУ,Судьи)
        ''' </summary>
        ''' <param name="adapter">Адаптер для замены</param>
        ''' <remarks></remarks>
        Public Sub SetAssemblyAdapter(adapter As AssemblyAdapter)
            _adapterCache = adapter
        End Sub
        Private Function GetAssembles() As AssemblyAdapter

            ' Reads the procedure row for the current manager, procedure and debtor; an empty
            ' result leaves the id at Guid.Empty.
            Dim dsProcedure = ManagerProcedureBO.GetById(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID)
            Dim proc As ManagerProcedureDS.ManagerProcedureRow
            Dim assemblyID = Guid.Empty
            If dsProcedure.ManagerProcedure.Count > 0 Then
                proc = dsProcedure.ManagerProcedure(0)
                ' The section name picks which assembly id column to use; an unknown section or a
                ' null column also leaves Guid.Empty.
                Select Case AMAState.CurrentSection
                    Case "AssemblyCreditorSection"
                        If Not proc.Isassembly_idNull Then
                            assemblyID = proc.assembly_id
                        End If
                    Case "AssemblyCommitteeCreditorSection"
                        If Not proc.Iscomm_assembly_idNull Then
                            assemblyID = proc.comm_assembly_id
                        End If
                    Case "AssemblyWorkerSection"
                        If Not proc.Isworker_assembly_idNull Then
                            assemblyID = proc.worker_assembly_id
                        End If
                    Case "AssemblyDevelopers"
                        If Not proc.Isbuilder_assembly_idNull Then
                            assemblyID = proc.builder_assembly_id
                        End If
                End Select
            End If
            Dim l_adapter As AssemblyAdapter = Nothing
            Dim assemblyds = AssemblyBO.GetByID(assemblyID)
            ' A real id with a found assembly row gives an adapter built from the procedure id and
            ' that assembly's type. Otherwise the adapter is built from the id alone:
            ' AssemblyWorkerSection with a null worker_assembly_id yields New
            ' AssemblyAdapter(Guid.Empty).
            If Not assemblyID.Equals(Guid.Empty) AndAlso assemblyds.Assembly.Count > 0 Then l_adapter = New AssemblyAdapter(AMAState.ManProcId, CType(assemblyds.Assembly(0).type, AssemblyType)) Else l_adapter = New AssemblyAdapter(assemblyID)
            Return l_adapter
        End Function

    End Class
End Namespace
