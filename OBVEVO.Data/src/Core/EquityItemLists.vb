''' <summary>
''' The kinds of a cash item of the estate (ItemList.type6): cash in hand, money on the accounts
''' (as the estate export names them).
''' </summary>
Public Enum EquityItemLists As Short
    Cash = 0
    Account = 1
End Enum
