' Defines three grid states, for buildings, building-linked claims and building-linked registry
' entries. Each one supplies the grid with a data table for the current ManProcId, the key column
' that identifies rows, and its filter type. Every read of DataSource queries again and returns
' fresh data.
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class BuildingContentState
    Inherits GridViewState

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Public ReadOnly Overrides Property DataSource() As System.Data.DataTable
        Get
            ' Loads the buildings of the current procedure; rows are identified by building_id.
            Return BO.BuildingBO.GetByManProc(AMAState.ManProcId).Building
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "building_id"
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As BO.AMAFilterTypes
        Get
            Return BO.AMAFilterTypes.BuildingFilter
        End Get
    End Property
End Class

Public Class ClaimContentState

    Inherits GridViewState

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
        Get
            Dim lds As New CreditorRegistryDS
            ' Fills a fresh dataset. Whether archived claims are included follows the
            ' ARegistryBShowArch setting at the moment of the read.
            BO.CreditorClaimBO.GetListBuildings( _
                AMAState.ManProcId, _
                lds, Nothing, _
                Settings.Instance.ARegistryBShowArch _
            )
            Return lds.CreditorClaim
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "claim_id"
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As BO.AMAFilterTypes
        Get
            Return BO.AMAFilterTypes.BuildingFilter1
        End Get
    End Property
End Class

Public Class RegistryContentState
    Inherits GridViewState

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
        Get
            Dim lds As New CreditorRegistryDS
            ' This is the registry counterpart of the claim query. It uses the same archive
            ' setting, and the other two flags are always True.
            BO.CreditorRegistryBO.GetListBuildings( _
                AMAState.ManProcId, _
                lds, Nothing, _
                True, Settings.Instance.ARegistryBShowArch, True _
            )
            Return lds.CreditorRegistry
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "registry_id"
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As BO.AMAFilterTypes
        Get
            Return BO.AMAFilterTypes.CreditorBuildingFilter
        End Get
    End Property
End Class
End Namespace
