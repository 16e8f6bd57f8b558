' Supplies the creditor-meeting assembly adapter for the view, choosing which assembly to load
' from the section currently open and keeping the last built adapter in a cache field. Reading
' Adapter builds a fresh adapter through _getAdapter and stores it, while AssemblySourceCache only
' returns what was stored there, either by Adapter or by SetAssemblySourceCache. ClearDataSource
' empties the cache unless NotClearCacheWhenRefresh is set, so callers can keep an adapter across
' a refresh.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase

Namespace CreditorClaims
    Public Class AssemblyAdapterProvider
        Inherits AdapterDataView

        ''' <summary>
        ''' Nothing until Adapter is read or SetAssemblySourceCache is called.
        ''' </summary>
        Private _assemblySourceCache As GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter = Nothing
        Private _notClearCacheWhenRefresh As Boolean

        Public Sub New(view As IView)
            MyBase.New(view)
            Me.NotClearCacheWhenRefresh = False
        End Sub

        <Obsolete("Использовать AssemblySourceCache")>
        Public Overrides ReadOnly Property Adapter As GARTARO.Data.CS.BaseAdapter
            Get
                ' Every read rebuilds the adapter from the database and overwrites the cache, so
                ' two reads give two different adapter objects.
                _assemblySourceCache = _getAdapter()
                Return _assemblySourceCache
            End Get
        End Property

        Public ReadOnly Property AssemblySourceCache As GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter
            Get
                Return _assemblySourceCache
            End Get
        End Property

        Public Property NotClearCacheWhenRefresh As Boolean
            Get
                Return _notClearCacheWhenRefresh
            End Get
            Set(value As Boolean)
                _notClearCacheWhenRefresh = value
            End Set
        End Property

        Public Overrides Sub ClearDataSource()
            If Not NotClearCacheWhenRefresh Then
                _assemblySourceCache = Nothing
            End If
        End Sub

        Public Sub SetAssemblySourceCache(adapter As GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter)
            _assemblySourceCache = adapter
        End Sub

        Private Function _getAdapter() As GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter
            Dim mpDs As ManagerProcedureDS = ManagerProcedureBO.GetById(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID)
            ' Nothing for a Guid is Guid.Empty, which stays the result when there is no procedure
            ' row, when the section name matches none of the four cases, or when the matching
            ' column is null.
            Dim assembly_id As Guid = Nothing
            If mpDs.ManagerProcedure.Count > 0 Then
                Dim mp = mpDs.ManagerProcedure(0)
                Select Case AMAState.CurrentSection
                    Case "AssemblyCreditorSection"
                        If Not mp.Isassembly_idNull Then
                            assembly_id = mp.assembly_id
                        End If
                    Case "AssemblyCommitteeCreditorSection"
                        If Not mp.Iscomm_assembly_idNull Then
                            assembly_id = mp.comm_assembly_id
                        End If
                    Case "AssemblyWorkerSection"
                        If Not mp.Isworker_assembly_idNull Then
                            assembly_id = mp.worker_assembly_id
                        End If
                    Case "AssemblyDevelopers"
                        If Not mp.Isbuilder_assembly_idNull Then
                            assembly_id = mp.builder_assembly_id
                        End If
                End Select
            End If
            Dim currentAssemblyAdapter As GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter = Nothing
            Dim currentAssemblyDs = AssemblyBO.GetByID(assembly_id)
            ' An assembly id that is set and found in the database yields an adapter built from
            ' the procedure id and the stored assembly type; otherwise the adapter is built from
            ' the id alone, which may be Guid.Empty.
            If Not assembly_id.Equals(Guid.Empty) AndAlso currentAssemblyDs.Assembly.Count <> 0 Then
                currentAssemblyAdapter = New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(AMAState.ManProcId, CType(currentAssemblyDs.Assembly(0).type, AssemblyType))
            Else
                currentAssemblyAdapter = New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(assembly_id)
            End If
            Return currentAssemblyAdapter
        End Function
    End Class
End Namespace
