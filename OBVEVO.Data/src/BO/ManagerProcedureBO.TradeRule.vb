Namespace BO

    Partial Public NotInheritable Class ManagerProcedureBO

        ''' <summary>
        ''' The fixed rules for submitting bids that go with a trade message; their text stands only
        ''' in the hidden string table of the data-exchange console (110).
        ''' </summary>
        Public Shared Function GetTradeRuleMessage() As String
            Throw New NotSupportedException("The string data of the trade rules is not part of the sources.")
        End Function

    End Class

End Namespace
