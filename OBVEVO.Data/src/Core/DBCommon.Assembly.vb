''' <summary>Enums of the creditors' meeting code (032 AssemblyAdapter).</summary>
Partial Module DBCommon

    ''' <summary>
    ''' The two arguments AssemblyAdapter hands CreditorClaimBO.GetList to read the claims the meeting's
    ''' votes are weighed on (3 and 4).
    ''' </summary>
    Public Enum RegistryStatusType
        Включен = 3
        Исключен = 4
    End Enum

End Module
