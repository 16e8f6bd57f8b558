Imports GARTARO.NameDeclension.Core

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

End Module
