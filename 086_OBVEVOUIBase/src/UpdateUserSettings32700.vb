''' <summary>
''' Supplies the grid-settings changes for version 3.27.0.0. For each grid name it lists columns to
''' add and columns to update as ColumnInfo entries packed by MakeHashtable, and it asks for no
''' deletions. The constructor sets the logger and version fields held by the base class. A grid
''' name that matches no Case sends an empty list to MakeHashtable.
''' </summary>
Public Class UpdateUserSettings32700
Inherits BaseUpdateUserSettings

    Public Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings32700))
        m_version = New Version(3, 27, 0, 0)
    End Sub

    Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim List As New ArrayList

        Select Case GridName
            Case "MassaAllByList grid", "MassaAllByGroup grid"
                List.Add(New Common.CS.UI.Grids.ColumnInfo(14, "comment", "Примечание", 250, True, False, Common.CS.UI.Grids.GridColumnTypes.String))
        End Select


        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable

        Dim List As New ArrayList

        Select Case GridName

            Case "MassaAllByList grid", "MassaAllByGroup grid"

                ' The Massa grids get two updated columns and every other grid below gets one. The
                ' has_pinned_file entries differ only in their first ColumnInfo argument, so a
                ' grid added here needs its own value for it.
                List.Add(New Common.CS.UI.Grids.ColumnInfo(13, "has_pinned_file", "Файл", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
                List.Add(New Common.CS.UI.Grids.ColumnInfo(7, "price_estimation", "Рыночная стоимость", 120, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))


            Case "DebtorsProperty grid"

                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(4, "PropPriceEstimation", "Рыночная стоимость", 120, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))


            Case "MailIn grid"

                List.Add(New Common.CS.UI.Grids.ColumnInfo(6, "has_pinned_file", "Файл", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

            Case "MailOut grid"

                List.Add(New Common.CS.UI.Grids.ColumnInfo(9, "has_pinned_file", "Файл", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

            Case "MailAgreement grid"

                List.Add(New Common.CS.UI.Grids.ColumnInfo(5, "has_pinned_file", "Файл", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

            Case "MailOrder grid", "MailOther grid"

                List.Add(New Common.CS.UI.Grids.ColumnInfo(4, "has_pinned_file", "Файл", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

            Case "AccountingAll grid"

                List.Add(New Common.CS.UI.Grids.ColumnInfo(10, "has_pinned_file", "Файл", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

            Case "AccountingIncome grid"

                List.Add(New Common.CS.UI.Grids.ColumnInfo(5, "has_pinned_file", "Файл", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
            ' AccountingIncome and AccountingOutcome have identical entries in separate Cases;
            ' listing both in one Case would give the same result.
            Case "AccountingOutcome grid"

                List.Add(New Common.CS.UI.Grids.ColumnInfo(5, "has_pinned_file", "Файл", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

            Case "AccountingSummary grid"

                List.Add(New Common.CS.UI.Grids.ColumnInfo(9, "has_pinned_file", "Файл", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

        End Select

        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As System.Collections.Specialized.StringCollection
        ' Returns a new empty collection rather than Nothing, so callers can enumerate it without
        ' a null check.
        Return New Specialized.StringCollection
    End Function
End Class
