' Supplies the procedure list with host data through IProcedureListBridge: a settings override, a
' map from region code to name, the current user's id and an edition check.
Imports GARTARO.MonitoringProcedures.ProcedureList

Namespace CreditorClaims
    Public Class RegionProcedureBridge
        Implements IProcedureListBridge

        Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RegionProcedureBridge))

        Public Sub FixSettingsIfClosedProcedure() Implements IProcedureListBridge.FixSettingsIfClosedProcedure
            ' Sets the show-closed flag to True whatever its current value; nothing here resets
            ' it.
            OBVEVO.Common.Settings.Instance.AManagerProcedureShowClosed = True
        End Sub

        Public Function GetRegions() As Dictionary(Of Integer, String) Implements IProcedureListBridge.GetRegions
            ' Convert.ToInt32 throws on a non-numeric code, and ToDictionary throws if two
            ' regions' codes convert to the same number.
            Return OBVEVO.Data.RegionAddressDictionary.AllAddressRegion.ToDictionary(Function(region) Convert.ToInt32(region.Code), Function(region) region.Name)
        End Function

        Public Function GetCurrentUserId() As Guid Implements IProcedureListBridge.GetCurrentUserId
            Return WorkspaceState.CurrentUser.Id
        End Function

        Public Function IsEnterprise() As Boolean Implements IProcedureListBridge.IsEnterprise
            ' Compares the edition string exactly, so a differently cased value returns False
            ' under the default Option Compare Binary.
            Return WorkspaceState.ProductEdition = "Enterprise"
        End Function
    End Class
End Namespace
