' Holds the form's nested enums: combinable save-option bit flags and byte-sized codes for the
' claim field to sort by.
Imports AppAdd = System.Windows.Forms.Application
Imports GARTARO.Common

Namespace CreditorClaims
Partial Public Class ClaimEditForm
    Inherits Form

#Region " Private Types "
    <Flags()>
    Public Enum SaveFlags

        None = 0

        ''' <summary>
        ''' Bit value 1, so it can be combined with other flags using Or, while None (0) means no
        ''' flag is set.
        ''' </summary>
        DontSaveInDB = 1 << 0

    End Enum

    Private Enum ClaimSortField As Byte
        All = 0
        ClaimDate = 1
        ClaimSum = 2
        ClaimCommitment = 3
    End Enum

#End Region

#Region " Fields & Properties "

#End Region

#Region " Methods "

#End Region

End Class

End Namespace
