''' <summary>The budget's own kinds of lines (BudgetItemType rows that are not custom).</summary>
Partial Module DBCommon

    ''' <summary>
    ''' The budget line kinds looked up by name: 30 is the return of debtors' money, under three
    ''' names.
    ''' </summary>
    Public Enum BudgetItemType
        Возврат_от_дебитора = 30
        _30_Debitorka = Возврат_от_дебитора
        InvestorPayments = Возврат_от_дебитора
    End Enum

    ''' <summary>The BudgetItemType.name of a kind: its first name, with spaces for the underscores.</summary>
    Public Function ItemTypeName(ByVal type As BudgetItemType) As String
        Select Case type
            Case BudgetItemType.Возврат_от_дебитора
                Return NameOf(BudgetItemType.Возврат_от_дебитора).Replace("_"c, " "c)
        End Select
        Return String.Empty
    End Function
End Module
