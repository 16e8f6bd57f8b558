' Sums the PaymentSum of a list of Account items, split into income and outcome, with variants
' that drop some transfer entries. GetMergeIdDictionary counts how many entries share each
' MergeId. The "without transfers" totals use that count to leave out type 3 entries whose MergeId
' occurs exactly twice in the list.
Imports OBVEVO.Reports
Imports GARTARO.Domain
Namespace Global.A
    Friend Class AccountList

        Public Sub New()
            AccountingList = New List(Of Account)
        End Sub

        Public Property AccountingList As List(Of Account)

        Public ReadOnly Property IncomeTotal As Decimal
            Get
                Return (From income In AccountingList Where income.IsIncome Select income.PaymentSum).Sum
            End Get
        End Property

        Public ReadOnly Property IncomeWithoutTransfersTotal As Decimal
            Get
                Dim mergeIdDictionary As Dictionary(Of Guid, Integer) = Me.GetMergeIdDictionary
                ' A type 3 entry needs a MergeId, because .Value is read for it. Example: two type
                ' 3 entries share MergeId G, so the count is 2 and both are left out. A lone G
                ' entry has count 1 and is kept. The dictionary is rebuilt on every read of this
                ' property.
                Return (From income In AccountingList Where income.IsIncome AndAlso (income.TransactionType <> 3 OrElse mergeIdDictionary(income.MergeId.Value) <> 2) Select income.PaymentSum).Sum()
            End Get
        End Property

        Public ReadOnly Property OutcomeTotal As Decimal
            Get
                Return (From outcome In AccountingList Where Not outcome.IsIncome Select outcome.PaymentSum).Sum
            End Get
        End Property

        Public ReadOnly Property OutcomeWithoutTransfersTotal As Decimal
            Get
                Dim mergeIdDictionary As Dictionary(Of Guid, Integer) = Me.GetMergeIdDictionary
                Return (From outcome In AccountingList Where Not outcome.IsIncome AndAlso (outcome.TransactionType <> 3 OrElse mergeIdDictionary(outcome.MergeId.Value) <> 2) Select outcome.PaymentSum).Sum()
            End Get
        End Property

        ''' <summary>
        ''' Entries without a MergeId are not counted. An empty list gives an empty dictionary.
        ''' </summary>
        Public Function GetMergeIdDictionary() As Dictionary(Of Guid, Integer)
            Dim mergeIdDictionary As New Dictionary(Of Guid, Integer)

            For Each item As Account In AccountingList
                If item.MergeId.HasValue Then
                    If mergeIdDictionary.ContainsKey(item.MergeId.Value) Then
                        mergeIdDictionary(item.MergeId.Value) += 1
                    Else
                        mergeIdDictionary.Add(item.MergeId.Value, 1)
                    End If
                End If
            Next

            Return mergeIdDictionary
        End Function
    End Class
End Namespace
