Imports Xceed.Grid

Public Class UpdateUserSettings32900
Inherits BaseUpdateUserSettings

    Public Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings32900))
        m_version = New Version(3, 29, 0, 0)
    End Sub

    ''' <summary>
    ''' A grid name that matches none of the cases leaves List empty, so MakeHashtable is still
    ''' called and receives zero entries; visibale plays no part in the result.
    ''' </summary>
    Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim List As New ArrayList

        Select Case GridName

            ' The 3.30 step later rewrites the field info_about_account_transaction to
            ' _additional_info, so the field name here must match what that step looks for.
            Case "RegistryClaimCur grid"
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(7, "info_about_account_transaction", "*", 30, True, True, Common.CS.UI.Grids.GridColumnTypes.String))
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(5, "_paid_percent", "Погашено, %", 60, True, False, Common.CS.UI.Grids.GridColumnTypes.Currency))

            ' MailIn and MailOut get the same two report check boxes, at first arguments 8–9 and
            ' 13–14.
            Case "MailIn grid"
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(8, "include_report", "В мерах", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(9, "include_report_other_data", "В иных сведениях", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

            Case "MailOut grid"
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(13, "include_report", "В мерах", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(14, "include_report_other_data", "В иных сведениях", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

        End Select

        Return MakeHashtable(List)
    End Function

    ''' <summary>
    ''' No grid is listed for updates in this step: every name yields the table built from an empty
    ''' list, and GetDeleteColumn likewise returns a fresh empty collection.
    ''' </summary>
    Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable

        Dim List As New ArrayList

        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
        Return New Specialized.StringCollection
    End Function

End Class
