''' <summary>The term and payment lists of an engaged person's contract (ManagerProcedureTeam rows).</summary>
Partial Module DBCommon

    ''' <summary>What ends a contract; expiration_type stores the value, the form's combo the same index.</summary>
    Public Enum FuzzyEventEnum
        ''' <summary>A fixed end date (expiration_date).</summary>
        Strict = 0
        ''' <summary>An event (expiration_desc), such as the end of the procedure.</summary>
        oEnd = 1
        ManagerProcedure = 1
    End Enum

    Private ReadOnly FuzzyEventTexts As String() = {"до даты", "до события"}

    Public Function FuzzyEventEnumName(ByVal kind As FuzzyEventEnum) As String
        Return FuzzyEventTexts(CInt(kind))
    End Function

    Public Function FuzzyEventEnumNames() As String()
        Return CType(FuzzyEventTexts.Clone(), String())
    End Function

    ''' <summary>The kind a list text stands for; Strict for any other text.</summary>
    Public Function FuzzyEventEnumByName(ByVal name As Object) As FuzzyEventEnum
        Return CType(Math.Max(0, Array.IndexOf(FuzzyEventTexts, TryCast(name, String))), FuzzyEventEnum)
    End Function

    ''' <summary>The regularity a list text stands for; OneTime for any other text.</summary>
    Public Function ContractRegularityByName(ByVal name As Object) As ContractRegularity
        Return CType(Math.Max(0, Array.IndexOf(ContractRegularityTexts, TryCast(name, String))), ContractRegularity)
    End Function

    ''' <summary>The texts of the form's holiday-payment list, in the order payment_on_day_off stores.</summary>
    Private ReadOnly PaymentOnDayOffTexts As String() = {"", "до выходного/праздника", "после выходного/праздника", "день в день"}

    ''' <summary>payment_on_day_off for a list text: 1 pays before a day off, 2 after it; 0 for any other text.</summary>
    Public Function PaymentOnDayOf(ByVal text As String) As Integer
        Return Math.Max(0, Array.IndexOf(PaymentOnDayOffTexts, text))
    End Function
End Module
