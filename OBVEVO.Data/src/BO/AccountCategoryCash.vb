Namespace BO

    ''' <summary>A pair of an id and its name, as the combo boxes bind them (DisplayMember Value, ValueMember Key).</summary>
    Public Class KeyValue
        Public Property Key As Guid
        Public Property Value As String

        Public Sub New(ByVal key As Guid, ByVal value As String)
            Me.Key = key
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    ''' <summary>The categories of AccountCategory read once for a form: the kinds of identity documents (type "P").</summary>
    Public Class AccountCategoryCash

        Private _passportCategories As ArrayList

        ''' <summary>The kinds of identity documents, by name.</summary>
        Public ReadOnly Property PassportCategories As ArrayList
            Get
                If _passportCategories Is Nothing Then
                    _passportCategories = New ArrayList(AccountCategoryBO.GetByType("P").AccountCategory.
                        Select(Function(row) New KeyValue(row.category_id, If(row.Iscategory_nameNull(), String.Empty, row.category_name))).
                        OrderBy(Function(item) item.Value).ToList())
                End If
                Return _passportCategories
            End Get
        End Property

    End Class

    ''' <summary>A long work the user may stop: it asks between its steps whether to stop.</summary>
    Public Interface ICancelable
        ReadOnly Property CancellationPending As Boolean
    End Interface

End Namespace
