' Holds the string command ids shared by the registry actions and the controllers' dispatch code.
' A value here must equal the literal a controller matches in its Select Case, or the action will
' reach no handler.
Namespace CreditorClaims
    Public NotInheritable Class RegistryCommandNames
        Public Const NewBuildingCommand As String = "NewRegistryBuilding"
        Public Const ShowBuildingPropsCommand As String = "ShowRegistryBuildingProps"
        Public Const DeleteBuildingCommand As String = "DeleteRegistryBuilding"
        ''' <summary>
        ''' The controllers also write these ids as literals, so changing one here alone would split
        ''' the action from its handler.
        ''' </summary>
        Public Const PrintBuildingsCommand As String = "PrintRegistryBuildings"
        Public Const ShowArchiveCommand As String = "ShowArch"
        Public Const HideArchiveCommand As String = "HideArch"
        Public Const ImportClipboardCommand As String = "ImportFromClipboard"
        Public Const OpenImportTemplateCommand As String = "OpenImportTemplate"

        'Требования
        Public Const ClaimPropsCommand As String = "ClaimProps"
        Public Const DeleteClaimCommand As String = "DelClaim"
        Public Const CloneClaimCommand As String = "CloneClaim"
        Public Const NewClaimCommand As String = "NewClaim"
        Public Const MoveClaimCommand As String = "MoveClaim"
        Public Const SetClaimGroupCommand As String = "SetClaimGroup"

        Public Const CreditorPropsCommand As String = "CreditorProps"
        ''' <summary>
        ''' "DelCreditor" is the exact string the creditor controller matches for deletion.
        ''' </summary>
        Public Const DeleteCreditorCommand As String = "DelCreditor"
        Public Const CreditorCardCommand As String = "CreditorCard"

        '10867
        Public Const MassRepaymentCommand As String = "MassRepaymentClaims"
        Public Const RepaymentSelectedCommand As String = "RepaymentSelectedClaims"
        Public Const RepaymentByBuildingCommand As String = "RepaymentClaimsByBuilding"
    End Class
End Namespace
