Namespace CreditorClaims

''' <summary>
''' The expense kinds a procedure team member's costs can be booked under (the team form's
''' category list, in its order).
''' </summary>
Public Enum ManProcTeamCategoryName
    Courtexpenses
    Pfr
    Fsr
    Fss
    Vats
    Fms
    Minprirod
    Mchs
    Publication
    Assistant
    Other
End Enum

Public Module ManProcTeamCategoryNames

    ''' <summary>
    ''' The expense kind's name, as the category list shows it and AccountCategory stores it.
    ''' </summary>
    Public Function CategoryManProcTeamName(ByVal category As ManProcTeamCategoryName) As String
        Select Case category
            Case ManProcTeamCategoryName.Courtexpenses
                Return "Судебные расходы"
            Case ManProcTeamCategoryName.Pfr
                Return "ПФР"
            Case ManProcTeamCategoryName.Fsr
                Return "ФСР"
            Case ManProcTeamCategoryName.Fss
                Return "ФСС"
            Case ManProcTeamCategoryName.Vats
                Return "НДС"
            Case ManProcTeamCategoryName.Fms
                Return "ФМС"
            Case ManProcTeamCategoryName.Minprirod
                Return "Минприроды"
            Case ManProcTeamCategoryName.Mchs
                Return "МЧС"
            Case ManProcTeamCategoryName.Publication
                Return "Публикации"
            Case ManProcTeamCategoryName.Assistant
                Return "Помощник"
            Case Else
                Return "Прочие"
        End Select
    End Function

End Module

End Namespace
