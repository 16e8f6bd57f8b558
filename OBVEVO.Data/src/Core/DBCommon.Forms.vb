Imports GARTARO.NameDeclension.Core
Imports OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization

''' <summary>The reference values and texts of the program's forms.</summary>
Partial Module DBCommon

    ''' <summary>The list text of a security level (SecurityLevelNames); the first for an unknown level.</summary>
    Public Function SecurityLevel(ByVal level As Integer) As String
        Return If(level >= 0 AndAlso level < SecurityLevelTexts.Length, SecurityLevelTexts(level), SecurityLevelTexts(0))
    End Function

    ''' <summary>The word in the form that agrees with the count ("1 уведомление", "3 уведомления", "5 уведомлений"), the count left out.</summary>
    Public Function GetWordMorpherByCount(ByVal count As Integer, ByVal word As String) As String
        Return DeclensionUtils.Morpher.Согласовать(CUInt(Math.Abs(count)), word)
    End Function

    ''' <summary>
    ''' The code of a kind of ownership as the citizen's property keeps it (PersonalItemOwnershipType:
    ''' 0 individual, 1 shared, 2 joint, -1 none) for its text in a bankruptcy petition.
    ''' </summary>
    Public Function OwnershipTypeEnumCode(ByVal ownershipType As String) As Integer
        Dim text As String = If(ownershipType, String.Empty).ToLowerInvariant()
        If text.Contains("долев") Then Return PersonalItemOwnershipType.SHARE
        If text.Contains("совместн") Then Return PersonalItemOwnershipType.JOINT
        If text.Contains("индивидуал") Then Return PersonalItemOwnershipType.INDIVIDUAL
        Return PersonalItemOwnershipType.EMPTY
    End Function

End Module
