' Defines the fixed string identifiers for the claim and creditor registry commands as constants,
' plus one shared array of five further names. The code only declares these values and has no
' behavior of its own; callers compare them as plain strings.
Namespace ManagerProcedureForms
Public NotInheritable Class ClaimMenuCommands


#Region " Constants "

    Public Const CreditorProps As String = "CreditorProps"
    Public Const CreditorCard As String = "CreditorCard"
    Public Const DelCreditor As String = "DelCreditor"
    Public Const PrintRegistryCurrent As String = "PrintRegistryCurrent"
    Public Const DistributeMoney As String = "DistrributeMoney"

    Public Const ClaimProps As String = "ClaimProps"
    Public Const DelClaim As String = "DelClaim"

    ''' <summary>
    ''' The queue commands are one menu identifier followed by five per-queue identifiers, and the
    ''' new-claim commands below follow the same one-plus-five layout.
    ''' </summary>
    Public Const MoveClaimToOtherQueueMenu As String = "MoveClaimToOtherQueueMenu"
    Public Const MoveClaimToFirstQueue As String = "MoveClaimToFirstQueue"
    Public Const MoveClaimToSecondQueue As String = "MoveClaimToSecondQueue"
    Public Const MoveClaimToThirdQueue As String = "MoveClaimToThirdQueue"
    Public Const MoveClaimToFourthQueue As String = "MoveClaimToFourthQueue"
    Public Const MoveClaimToFifthQueue As String = "MoveClaimToFifthQueue"

    Public Const NewClaimMenu As String = "NewClaimMenu"
    Public Const NewClaim1 As String = "NewClaim1"
    Public Const NewClaim2 As String = "NewClaim2"
    Public Const NewClaim3 As String = "NewClaim3"
    Public Const NewClaim4 As String = "NewClaim4"
    Public Const NewClaim5 As String = "NewClaim5"

    Public Const MassRepaymentClaims As String = "MassRepaymentClaims"
    Public Const ExportExcelHistoryList As String = "ExportExcelHistoryList"


#End Region

#Region "Public Shared fields"
    ''' <summary>
    ''' This is a Public Shared array, so any code can replace it or overwrite its elements at run
    ''' time; its indexes run from 0 to 4.
    ''' </summary>
    Public Shared DistributeClaimNames As String() = New String() _
       {
           "DistibuteClaim11",
           "DistibuteClaim12", "DistibuteClaim13", "DistibuteClaim14", "DistibuteClaim15"
       }

#End Region

End Class
End Namespace
