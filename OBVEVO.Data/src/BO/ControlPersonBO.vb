Namespace BO

    ''' <summary>
    ''' The procedure's control persons (КДЛ) as the packet-request pages receive them.
    ''' </summary>
    Public NotInheritable Class ControlPersonBO

        ''' <summary>
        ''' Every control person of the procedure with its contact (names, INN, addresses), read
        ''' through the subsidiary-liability data layer; an empty list when the procedure has none.
        ''' </summary>
        Public Shared Function GetControlPersonInfo(ByVal manProcId As Guid) As ArrayList
            Return New ArrayList(New GARTARO.Subsidiary.Data.BO.ControlPersonBO(DB.g_Connection, manProcId).GetAll().ToList())
        End Function

        Private Sub New()
        End Sub
    End Class

End Namespace
