' What the creditor meetings (OBVEVO.Model.Assembly) read from the typed rows beside their declared
' columns: values a select brings under these names (the table takes such columns as it fills),
' and the agenda item of the meeting documents.

Namespace BO

    Partial Public Class AssemblyBO

        Partial Public Class AgendaItem
            Public Id As Guid
            Public Message As String
            ''' <summary>Whether the votes are counted as a share of those present.</summary>
            Public IsPresentCalcPercent As Boolean = True
        End Class

    End Class

    Friend Module MeetingRowValues

        ''' <summary>The value of a column a select may have brought, Nothing when it did not or when it is null.</summary>
        Friend Function Value(ByVal row As DataRow, ByVal column As String) As Object
            If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return Nothing
            Return row(column)
        End Function

    End Module

End Namespace

Partial Public Class CreditorRegistryDS

    Partial Public Class CreditorClaimRow
        ''' <summary>1 when the claim votes (the select's _voted, from canvote), else 0.</summary>
        Public ReadOnly Property _voted As Integer
            Get
                Return CInt(If(BO.MeetingRowValues.Value(Me, "_voted"), 0))
            End Get
        End Property

        ''' <summary>The claim has no change (has_update) waiting for the building meeting.</summary>
        Public Function Ishas_updateNull() As Boolean
            Return BO.MeetingRowValues.Value(Me, "has_update") Is Nothing
        End Function
    End Class

    Partial Public Class CreditorRegistryRow
        ''' <summary>The registry takes part in the count of the meeting's votes when to_calculation is null.</summary>
        Public Function IsToCalculationNull() As Boolean
            Return BO.MeetingRowValues.Value(Me, "to_calculation") Is Nothing
        End Function
    End Class

End Class

Partial Public Class DocumentGroupValuesDS

    Partial Public Class DocumentGroupValuesRow
        ''' <summary>The document's name, as the adapter's select joins it.</summary>
        Public ReadOnly Property documentname As String
            Get
                Return CStr(BO.MeetingRowValues.Value(Me, "documentname"))
            End Get
        End Property
    End Class

End Class

Partial Public Class AssemblyDS

    Partial Public Class AssemblyRow
        ''' <summary>The manager's town, where the select joins it.</summary>
        Public ReadOnly Property ManagerCityAbbr As String
            Get
                Return CStr(BO.MeetingRowValues.Value(Me, "ManagerCityAbbr"))
            End Get
        End Property

        ''' <summary>The manager's short name, where the select joins it.</summary>
        Public ReadOnly Property ManagerShortName As String
            Get
                Return CStr(BO.MeetingRowValues.Value(Me, "ManagerShortName"))
            End Get
        End Property

        ''' <summary>The meeting's town (the debtor's), where the select joins it.</summary>
        Public ReadOnly Property city As String
            Get
                Return CStr(BO.MeetingRowValues.Value(Me, "city"))
            End Get
        End Property

        ''' <summary>The meeting's address (the debtor's), where the select joins it.</summary>
        Public ReadOnly Property d_address As String
            Get
                Return CStr(BO.MeetingRowValues.Value(Me, "d_address"))
            End Get
        End Property
    End Class

End Class
