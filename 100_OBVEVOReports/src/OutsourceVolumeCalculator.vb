''' <summary>
''' Totals the outsourced team costs of a manager procedure up to a given date, for a chosen set of
''' categories. The constructor fixes the procedure's start and ending dates and loads its team rows
''' once. Both total methods scan that cached table, so rows changed in storage afterwards are not
''' seen. One-off rows (regularity 0) add their full amount. Recurring rows are prorated through
''' CalcValue as an amount per 30 days, ending at the row's stored expiration date or at the date
''' FormAskContractExpirationDate.Show returns.
''' </summary>
Public Class OutsourceVolumeCalculator
    Protected _proc As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
    ''' <summary>
    ''' Procedure start. One-off amounts dated before it are ignored, and recurring rows are counted
    ''' from no earlier than this date.
    ''' </summary>
    Protected _starting As Date
    ''' <summary>
    ''' Ending date taken from ManagerProcedureBO.GetEndingDate, used as the cut-off when no planned
    ''' ending is passed.
    ''' </summary>
    Protected _ending As Date
    Protected _ds As Data.ManagerProcedureTeamDS
    Protected Shared _log As log4net.ILog = log4net.LogManager.GetLogger("OutsourceVolumeCalculator")

    Public Sub New(ByVal proc As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow)
        Me._proc = proc
        Me._starting = proc.procedure_start
        Me._ending = Data.BO.ManagerProcedureBO.GetEndingDate(Me._proc)
        Me._ds = Data.BO.ManagerProcedureTeamBO.GetAll(proc.manproc_id, Nothing)
    End Sub

    Public ReadOnly Property GetAll() As Data.ManagerProcedureTeamDS.ManagerProcedureTeamDataTable
        Get
            Return Me._ds.ManagerProcedureTeam
        End Get
    End Property

    ''' <summary>
    ''' Categories is deduplicated into a hashtable. An empty array matches no row and returns 0,
    ''' and Nothing makes the For Each throw. The #1/1/1900# default of procEndingPlanned marks it
    ''' as not given.
    ''' </summary>
    Public Function CalcTotalAtDate(ByVal toDate As Date, ByVal Categories() As Guid, Optional ByVal procEndingPlanned As Date = #1/1/1900#, Optional ByVal isTest As Boolean = False) As Decimal
        CalcTotalAtDate = 0

        Dim catsHash As New Hashtable

        For Each catId As Guid In Categories
            If (Not catsHash.ContainsKey(catId)) Then
                catsHash.Add(catId, catId)
            End If
        Next

        ' Only the exact 1/1/1900 value falls back to _ending. Any other date, even an earlier
        ' one, becomes the cut-off.
        Dim procFinish As Date = IIf(procEndingPlanned.Equals(#1/1/1900#), Me._ending, procEndingPlanned)

        For Each row As OBVEVO.Data.ManagerProcedureTeamDS.ManagerProcedureTeamRow In Me._ds.ManagerProcedureTeam
            ' Rows with no category, or with a category outside the set, are skipped.
            If ((Not row.Iscategory_idNull) AndAlso catsHash.ContainsKey(row.category_id)) Then
                Dim toDateMin As Date = Data.BO.PlannedManagerFeeCalculator.AMIN1(toDate, procFinish)
                ' Rows without a starting date, or starting after the cut-off that AMIN1 picks
                ' from toDate and procFinish, contribute nothing.
                If ((Not row.Isstarting_dateNull) AndAlso (row.starting_date <= toDateMin)) Then
                    If (row.regularity = 0) Then
                        ' A one-off amount counts only if it is dated on or after the procedure
                        ' start, and then its whole amount is added at once.
                        If (row.starting_date >= Me._starting) Then
                            CalcTotalAtDate += row.amount
                        End If
                    Else
                        Dim starting As Date = Data.BO.PlannedManagerFeeCalculator.AMAX1(row.starting_date, Me._starting)
                        ' If the cut-off is not after the procedure start, recurring rows add
                        ' nothing.
                        If (toDateMin > Me._starting) Then
                            ' expiration_type 0 with a stored date uses that date. Any other type,
                            ' or a missing date, takes the dialog path below.
                            If (row.expiration_type = 0 AndAlso (Not row.Isexpiration_dateNull)) Then
                                CalcTotalAtDate = CalcTotalAtDate + Me.CalcValue(starting, toDateMin, row.expiration_date, row.amount)
                            Else
                                ' In test mode the suggested date is the procedure's own
                                ' procedure_finish instead of procFinish.
                                Dim expertion_date As Date = CType(IIf(isTest, Me._proc.procedure_finish, procFinish), Date)
                                expertion_date = UIBase.FormAskContractExpirationDate.Show(Nothing, expertion_date, row, isTest)
                                ' A Date.MinValue result skips the row, so nothing is added for
                                ' it.
                                If (expertion_date > Date.MinValue) Then
                                    CalcTotalAtDate += Me.CalcValue(starting, toDateMin, expertion_date, row.amount)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Applies the same rules as CalcTotalAtDate with a one-key category set. A change to the
    ''' filters or the proration must be made in both methods to keep their totals consistent.
    ''' </summary>
    Public Function CalcTotalAtDateForCategory(ByVal toDate As Date, ByVal categoryId As Guid, Optional ByVal procEndingPlanned As Date = #1/1/1900#, Optional ByVal isTest As Boolean = False) As Decimal
        CalcTotalAtDateForCategory = 0
        Dim catsHash As New Hashtable

        If (Not catsHash.ContainsKey(categoryId)) Then
            catsHash.Add(categoryId, categoryId)
        End If

        Dim procFinish As Date = IIf(procEndingPlanned.Equals(#1/1/1900#), Me._ending, procEndingPlanned)

        For Each row As OBVEVO.Data.ManagerProcedureTeamDS.ManagerProcedureTeamRow In Me._ds.ManagerProcedureTeam
            If ((Not row.Iscategory_idNull) AndAlso catsHash.ContainsKey(row.category_id)) Then
                Dim toDateMin As Date = Data.BO.PlannedManagerFeeCalculator.AMIN1(toDate, procFinish)
                If ((Not row.Isstarting_dateNull) AndAlso (row.starting_date <= toDateMin)) Then
                    If (row.regularity = 0) Then
                        If (row.starting_date >= Me._starting) Then
                            CalcTotalAtDateForCategory += row.amount
                        End If
                    Else
                        Dim starting As Date = Data.BO.PlannedManagerFeeCalculator.AMAX1(row.starting_date, Me._starting)
                        If (toDateMin > Me._starting) Then
                            If (row.expiration_type = 0 AndAlso (Not row.Isexpiration_dateNull)) Then
                                CalcTotalAtDateForCategory = CalcTotalAtDateForCategory + Me.CalcValue(starting, toDateMin, row.expiration_date, row.amount)
                            Else
                                Dim expertion_date As Date = CType(IIf(isTest, Me._proc.procedure_finish, procFinish), Date)
                                expertion_date = UIBase.FormAskContractExpirationDate.Show(Nothing, expertion_date, row, isTest)
                                If (expertion_date > Date.MinValue) Then
                                    CalcTotalAtDateForCategory += Me.CalcValue(starting, toDateMin, expertion_date, row.amount)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Prorates one recurring row. The period runs from starting to the date that
    ''' AMAX1(AMIN1(expiration, toDate), starting) gives, and amount is treated as a 30-day rate.
    ''' Example: 45 days at amount 100 gives 45 * 100 / 30 = 150.00, and 10 days gives 33.33.
    ''' </summary>
    Private Function CalcValue(ByVal starting As Date, ByVal toDate As Date, ByVal expiration As Date, ByVal amount As Decimal) As Decimal
        ' Contracts that expire before the procedure start contribute 0.
        If (expiration >= Me._starting) Then
            Dim interval As TimeSpan = Data.BO.PlannedManagerFeeCalculator.AMAX1(Data.BO.PlannedManagerFeeCalculator.AMIN1(expiration, toDate), starting).Subtract(starting)
            ' The Decimal amount is converted to Double, so the result goes through floating point
            ' before Math.Round rounds it to two places with banker's rounding.
            Return Math.Round((interval.TotalDays * Convert.ToDouble(amount)) / 30.0, 2)
        Else
            Return 0
        End If
    End Function

End Class
