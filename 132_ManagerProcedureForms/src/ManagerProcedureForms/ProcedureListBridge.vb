' Adapts the procedure list's bridge interface to application-wide state, keeping no state of its
' own. Each call reads or writes a global value: a setting flag, the current user, the edition
' flag, or the region address dictionary.
Imports OBVEVO.Data
Imports GARTARO.MonitoringProcedures.ProcedureList

Namespace ManagerProcedureForms
Public Class ProcedureListBridge
  Implements IProcedureListBridge
  Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureListBridge))

  Sub FixSettingsIfClosedProcedure() Implements IProcedureListBridge.FixSettingsIfClosedProcedure
    OBVEVO.Common.Settings.Instance.AManagerProcedureShowClosed = True
  End Sub

  Function GetRegions() As Dictionary(Of Integer, String) Implements IProcedureListBridge.GetRegions
    ' Region codes become Int32 keys, so a non-numeric code fails the conversion and two regions
    ' with the same code make ToDictionary throw.
    Return RegionAddressDictionary.AllAddressRegion.ToDictionary(Function(region) Convert.ToInt32(region.Code), Function(region) region.Name)
  End Function

  Function GetCurrentUserId() As Guid Implements IProcedureListBridge.GetCurrentUserId
    Return WorkspaceState.CurrentUser.Id
  End Function

  Function IsEnterprise() As Boolean Implements IProcedureListBridge.IsEnterprise
    Return OBVEVO.Common.Common.g_IsProPlus
  End Function
End Class
End Namespace
