' Validates the creditor claim dialog, reloads its history and collateral (pawn) data, and drives
' sorting of the history and pawn grids. ReloadAll loads pawns only for the first-stage queues and
' always reloads history. ReloadHistory refreshes the history table and, for grouped claims, sets
' AllClaimsRegistry, which LoadCoOwners later reads. Both reload paths call IsRefreshData, which
' compares the form's date and sum with the stored claim. When they differ, the stored rest sums
' and pawn percentages are cleared and the restart panels are shown. Sort menus are built from
' visible grid columns, and the current DataView sort is reflected back as a checked menu item.
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor
Imports OBVEVO.CreditorRegistry.Models.Enums
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon

Namespace CreditorClaims
Partial Public Class CreditorClaimForm
    Inherits System.Windows.Forms.Form
    Implements IExternalCreditor

    ''' <summary>
    ''' Uses two validation contexts. px covers fields and dates, and py covers only the sum. The
    ''' result is true only when both pass, and py's state also sets IsSumSplitEnabled.
    ''' </summary>
    Private Function ValidateInputs() As Boolean
        Dim px As New OBVEVO.Common.Validation.ValidationContext(tipValidation)

        If _isSaved Then
            pvCreditor.ControlValidate(px.ValidateRequired(linkCreditor.txtText, -1, False))
        End If

        ' For the queues ending in _3, a selected item whose ClaimID and ClaimGroupId are both
        ' empty means no interest claim was picked. That case is an error even though the combo
        ' has a selection.
        If cmbCreditorPercent.Visible Then
            Dim percentRequiredOk As Boolean = px.ValidateRequired(cmbCreditorPercent, -1, False)
            pvCreditor.ControlValidate(percentRequiredOk)
            Dim percentClaimMissing As Boolean = False
            'если выставлен тип "Основное+проценты", но требования процентов нет
            If CurrentQueue = ProcessingQueue.Queue3_3 OrElse CurrentQueue = ProcessingQueue.Queue10_3 OrElse
            CurrentQueue = ProcessingQueue.Queue43_3 OrElse CurrentQueue = ProcessingQueue.Queue44_3 OrElse CurrentQueue = ProcessingQueue.Queue50_3 Then
                If cmbCreditorPercent.SelectedItem IsNot Nothing AndAlso
                CType(cmbCreditorPercent.SelectedItem, OBVEVO.DataUtils.CreditorClaimComboItem).ClaimID = Guid.Empty AndAlso
                CType(cmbCreditorPercent.SelectedItem, OBVEVO.DataUtils.CreditorClaimComboItem).ClaimGroupId = Guid.Empty Then
                    px.MarkError(cmbCreditorPercent, "Выберите требование")
                    pvCreditor.ControlValidate(False)
                    percentClaimMissing = True
                End If
            End If
            ' The combo is marked valid only when it passed the required check and no
            ' missing-claim error was raised. Otherwise the error set above is kept.
            If Not percentClaimMissing AndAlso percentRequiredOk Then
                px.MarkValid(cmbCreditorPercent)
            End If
        End If

        ' The fields below are required only when the claim is included in the registry. When it
        ' is not included, their earlier error marks are cleared instead.
        If cbInclude.Checked Then
            px.ValidateRequired(txtClaimNo, -1, False)
            px.ValidateRequired(mtbDateIn)
            ' In FormMode 2 the reason and reason date are not validated at all.
            If FormMode <> 2 Then
                px.ValidateRequired(cbReason, -1, False)
                px.ValidateDate(mtbDateIncludeReason, False)
            End If

            px.ValidateDateRangeGT(mtbClaimDate, mtbDateIn, _
                "Дата возникновения требования не может быть больше даты внесения в реестр.", _
                "Дата внесения в реестр не может быть меньше, чем дата возникновения требования.")

            ' The entry date may not be later than the final claim's entry date, unless this claim
            ' is excluded.
            If _hasFinalClaim AndAlso Not _isExcluded Then
                px.ValidateDateMax(mtbDateIn, _finalClaimDate, String.Format("Дата внесения в реестр не может быть больше даты внесения в реестр итогового требования ({0}).", _finalClaimDate.ToShortDateString()))
            End If

            If IsCoOwnerEdit Then
                px.ValidateRequired(txtPercRate, -1, False)
            Else
                px.MarkValid(txtPercRate)
            End If

        Else
            px.MarkValid(txtClaimNo)
            px.MarkValid(mtbClaimDate)
            px.MarkValid(mtbDateIn)
            px.MarkValid(txtPercRate)
            px.MarkValid(cbReason)
            px.MarkValid(mtbDateIncludeReason)
        End If

        ' These format checks run whether or not the claim is included, each with required set to
        ' False.
        px.ValidateInteger(txtClaimNo, Integer.MinValue, Integer.MaxValue)
        px.ValidateDate(mtbClaimDate, False)
        px.ValidateDate(mtbDateIn, False)
        px.ValidateDate(mtbClaimDocumentDate, False)
        px.ValidateDate(mtbReceiptDate, False)

        Dim py As New OBVEVO.Common.Validation.ValidationContext(tipValidation)
        py.ValidateRequired(txtClaimSumRub, -1, False)
        ' Accepts digit groups separated by whitespace, with an optional dot or comma followed by
        ' 1–2 decimals. For example, "1 234,56" matches.
        py.ValidateRegEx(txtClaimSumRub, "^(\d{1,2}\s)?(\d{1,3}\s){0,3}\d{1,3}([\.\,]\d{1,2})?$", "Введённое значение не является суммой")
        ' Captured before the kopeck checks, so it reflects only the ruble field's validity.
        IsSumSplitEnabled = py.Validated

        py.ValidateRequired(txtClaimSumKop, -1, False)
        'добавил проверку на числовое поле, дабы не выскакивало стандартное сообщение при вводе чего-то кроме числа 
        py.ValidateInteger(txtClaimSumKop, Integer.MinValue, Integer.MaxValue)
        ' Reached only when py has passed, which includes the integer check on kopecks. That check
        ' comes before CInt on the kopeck text below.
        If py.Validated Then
            Dim decResult As Decimal
            Dim resTryConvert As Boolean = False

            ' Parsed with the invariant culture and Float style, so only a dot is a decimal
            ' separator. If GetValue returns text with a comma, parsing fails and resTryConvert
            ' stays False.
            If Decimal.TryParse(txtClaimSumRub.GetValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, decResult) Then
                resTryConvert = decResult.Equals(Decimal.Zero)
            End If

            ' A zero sum is rejected only when rubles are empty or parse as zero and kopecks are
            ' also empty or 0. For example, rubles "0" with kopecks "50" passes.
            If txtClaimSumRub.Text = String.Empty OrElse resTryConvert Then
                If txtClaimSumKop.Text = String.Empty OrElse CInt(txtClaimSumKop.Text) = 0 Then
                    py.MarkError(txtClaimSumRub, "Сумма должна быть больше нуля")
                End If
            End If
        End If
        If IsCoOwnerEdit Then
            px.ValidatePercent(txtPercRate)
            px.ValidateInteger(txtPercPeriod, Integer.MinValue, Integer.MaxValue)
        End If
        If _changeMark.ЯвляетсяАрхивной Then
            px.ValidateInteger(txtNumberLineNext, Integer.MinValue, Integer.MaxValue)
        End If
        Return px.Validated AndAlso py.Validated
    End Function

    Private Sub ReloadAll()

        ' Pawns are reloaded only in the queues ending in _1.
        If CurrentQueue = ProcessingQueue.Queue3_1 OrElse CurrentQueue = ProcessingQueue.Queue10_1 OrElse
         CurrentQueue = ProcessingQueue.Queue43_1 OrElse
         CurrentQueue = ProcessingQueue.Queue44_1 OrElse
         CurrentQueue = ProcessingQueue.Queue50_1 Then
            ReloadPawns()
        End If
        ReloadHistory()
    End Sub

#Region "Dialog form"

    Private Sub ReloadHistory()
        Dim lastHistId As Guid
        Dim firstClaim As CreditorRegistryDS.CreditorClaimRow
        ' FormMode 0 skips the reload entirely.
        If FormMode <> 0 Then
            ' Remembers the selected history row so it can be reselected after the table is
            ' refilled.
            lastHistId = If(SelectedHistRow Is Nothing, Guid.Empty, SelectedHistRow.hist_id)

            GetRegistryDS.CreditorClaimHistory.Clear()
            firstClaim = GetRegistryDS.CreditorClaim(0)
            ' An ungrouped claim loads its own history. A grouped claim loads the history of every
            ' claim in the group and stores the group in AllClaimsRegistry.
            If firstClaim.Isclaim_group_idNull Then
                BO.CreditorClaimHistoryBO.GetListByClaimID(ClaimId, Date.MaxValue, GetRegistryDS, Nothing)
            Else
                AllClaimsRegistry = BO.CreditorClaimBO.GetByClaimGroupId(firstClaim.claim_group_id, Nothing)
                For Each claim In AllClaimsRegistry.CreditorClaim
                    BO.CreditorClaimHistoryBO.GetListByClaimID(claim.claim_id, Date.MaxValue, GetRegistryDS, Nothing)
                Next
            End If

            RecalculateClaimTotals()
            UpdateToolbarState()
            UpdateLinkedExpenseLabels()
            ' Runs after the totals and toolbar are refreshed, so reselection happens against the
            ' refilled grid.
            SelectHistRow(lastHistId)
        End If
    End Sub

    Private Function SelectHistRow(ByVal historyId As Guid) As Boolean
        ' Guid.Empty means nothing was selected. Returning early also means a row with an empty
        ' hist_id cell can never be matched.
        If historyId = Guid.Empty Then Return False

        For Each row As DataGridViewRow In dgvHist.Rows
            Dim o = row.Cells("hist_id").Value
            Dim current = If(o Is Nothing, New Guid(), CType(o, Guid))
            If (current = historyId) Then
                row.Selected = True
                Return True
            End If
        Next

        Return False
    End Function


#End Region

    Private Sub LoadCoOwners()
        Dim registry As CreditorRegistryDS
        Dim ownClaim As CreditorRegistryDS.CreditorClaimRow

        ' Starts the label with the main creditor's name and a separator.
        lblMainCreditorName.Text = _creditorRegistryData.CreditorClaim(0)._name & " - "
        lstCoOwners.Items.Clear()

        CoOwnerIds.Clear()

        If ClaimId <> Guid.Empty Then
            registry = New CreditorRegistryDS
            BO.CreditorClaimBO.GetById(ClaimId, registry, Nothing)
            ownClaim = registry.CreditorClaim(0)
            ' AllClaimsRegistry must already hold the group's claims, which ReloadHistory sets.
            ' The claim's own row is skipped, so only co-owners are listed.
            If Not ownClaim.Isclaim_group_idNull Then
                For Each cr As CreditorRegistryDS.CreditorClaimRow In AllClaimsRegistry.CreditorClaim
                    If cr.claim_id = ownClaim.claim_id Then Continue For
                    lstCoOwners.Items.Add(cr._name)
                    CoOwnerIds.Add(cr._contact_id)
                Next
                If lstCoOwners.Items.Count > 0 Then
                    lstCoOwners.SelectedIndex = 0
                End If
            End If
        End If

        ' The co-owner contact ids are appended to ExcludedContactIds.
        ExcludedContactIds.AddRange(CoOwnerIds)
    End Sub

    Private Sub RefreshDataGrid()
        DataGridView1.Refresh()
    End Sub

    Private Sub RecalculateClaimTotals()
        Dim histories = New List(Of CreditorRegistryDS.CreditorClaimHistoryRow)
        Dim runSum As Decimal

        For Each history As CreditorRegistryDS.CreditorClaimHistoryRow In _creditorRegistryData.CreditorClaimHistory
            histories.Add(history)
        Next

        ' Builds a running remainder over root history rows (root_id = hist_id) in reg_date order.
        ' For example, claim_sum 1000 with payments 200 then 300 gives sum_rest 800 and then 500.
        runSum = _creditorRegistryData.CreditorClaim(0).claim_sum

        For Each history As CreditorRegistryDS.CreditorClaimHistoryRow In _creditorRegistryData.CreditorClaimHistory.OrderBy(Function(h) h.reg_date)
            If history.root_id = history.hist_id Then
                runSum -= history.sum_paid
                history.sum_rest = runSum
            End If
        Next

        Dim restartMode = IsRefreshData

        pnlHistInfoRestart.Visible = restartMode
        pnlPawnInfoRestart.Visible = restartMode

        ' When the form's date or sum differs from the stored claim, the computed remainders are
        ' cleared, because they were based on the stored claim_sum.
        If restartMode Then
            For Each history As CreditorRegistryDS.CreditorClaimHistoryRow In _creditorRegistryData.CreditorClaimHistory
                If history.root_id = history.hist_id Then
                    history.Setsum_restNull()
                End If
            Next
        End If

        ' The summary labels use the sum typed on the form, not the stored one. If the ruble text
        ' is not numeric, the claimed sum shows as 0.
        Dim curSum As Decimal = 0
        If IsNumeric(txtClaimSumRub.GetValue) Then
            curSum = ParseSum(txtClaimSumRub.GetValue, txtClaimSumKop.Text)
        End If

        ' Only root rows count as payments, matching the running-sum loop above.
        Dim paidSum As Double = histories.Where(Function(h) h.root_id = h.hist_id).Sum(Function(h) h.sum_paid)

        lblClaimSum.Text = OBVEVO.Common.Util.FormatCurrency(curSum)
        lblPaidSum.Text = OBVEVO.Common.Util.FormatCurrency(paidSum)
        lblRestSum.Text = OBVEVO.Common.Util.FormatCurrency(curSum - paidSum)
    End Sub

    Private Sub ReloadPawns()
        _creditorRegistryData.CreditorClaimPawn.Clear()

        Dim claim As CreditorRegistryDS.CreditorClaimRow = _creditorRegistryData.CreditorClaim(0)
        ' An ungrouped claim loads its own pawns with per-claim percentages. A grouped claim loads
        ' pawns for the whole group and computes percentages across the co-creditors.
        If claim.Isclaim_group_idNull Then
            BO.CreditorClaimPawnBO.GetListByClaimID(ClaimId, _creditorRegistryData, Nothing)
            For Each pawn As CreditorRegistryDS.CreditorClaimPawnRow In _creditorRegistryData.CreditorClaimPawn
                RegistryTotalsCalculator.CalcPawnPercent(pawn, pawn.claim_id, Claims)
            Next
        Else
            BO.CreditorClaimPawnBO.GetListPawnForGroupClaimsByGroupId(claim.claim_group_id, _creditorRegistryData, Nothing)
            For Each pawn As CreditorRegistryDS.CreditorClaimPawnRow In _creditorRegistryData.CreditorClaimPawn
                RegistryTotalsCalculator.CalcPawnPercentForCoCreditors(pawn, claim.claim_group_id, Claims)
            Next
        End If
        claim = Nothing

        Dim restartMode = IsRefreshData

        pnlHistInfoRestart.Visible = restartMode
        pnlPawnInfoRestart.Visible = restartMode

        ' As with history remainders, percentages are cleared when the form differs from the
        ' stored claim.
        If restartMode Then
            For Each pawn As CreditorRegistryDS.CreditorClaimPawnRow In _creditorRegistryData.CreditorClaimPawn
                pawn.Set_percentNull()
            Next
        End If
        ctlPawnGrid.DataSource = _creditorRegistryData.CreditorClaimPawn
        dataGridInfoAboutCollateralObject.DataSource = ItemList
        UpdateToolbarState()
    End Sub

    Private ReadOnly Property IsRefreshData As Boolean
        Get
            ' Compares the date and sum on the form with the stored claim row.
            Dim curClaim As CreditorRegistryDS.CreditorClaimRow = _creditorRegistryData.CreditorClaim(0)
            Dim dateCurDate As Date = DateTime.MinValue 'Дата во вкладки 
            Dim dateBdDate As Date = DateTime.MinValue 'Дата в базе 
            ' An invalid or empty form date and a null stored date both become MinValue, so two
            ' empty dates compare as equal.
            If OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbDateIn, False) Then dateCurDate = mtbDateIn.Text
            If Not curClaim.Isdate_inNull Then dateBdDate = curClaim.date_in

            'Перезапись, если не совпадают даты и суммы на форме и в базе данных. 
            Return (dateCurDate <> dateBdDate OrElse OBVEVO.Common.Util.FormatCurrency(ParseSum(txtClaimSumRub.GetValue, txtClaimSumKop.Text)) <> OBVEVO.Common.Util.FormatCurrency(curClaim.claim_sum))

        End Get
    End Property

    Private Sub BuildSortMenu(ByVal grid As DataGrid, ByVal cm As ContextMenu, ByVal clickHandler As EventHandler)
        Dim dt As DataGridTableStyle = grid.TableStyles(0)
        If Not dt Is Nothing Then
            cm.MenuItems.Clear()

            For Each ts As DataGridColumnStyle In dt.GridColumnStyles
                ' Columns with zero width, such as the hidden id column, get no menu item.
                If ts.Width > 0 Then

                    Dim mi As New MenuItem(ts.HeaderText)
                    mi.RadioCheck = True
                    AddHandler mi.Click, clickHandler
                    cm.MenuItems.Add(mi)

                End If
            Next
        End If
    End Sub

    Private Sub OnSortPopupOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSortPopup.Popup
        Try
            For Each mi As MenuItem In mnuSortPopup.MenuItems
                ' Checks the history-menu item whose Tag matches the name of dgvHist's sorted
                ' column. If the grid has no sorted column, every item is unchecked.
                mi.Checked = If(dgvHist Is Nothing OrElse dgvHist.SortedColumn Is Nothing, False, dgvHist.SortedColumn.Name = mi.Tag)
            Next
        Catch ex As Exception
            ClassLogger.Error("Error", ex)
        End Try
    End Sub

    Private Sub OnPawnSortPopupOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSortPawnPopup.Popup
        Try
            MarkCurrentSortMenu(mnuSortPawnPopup, ctlPawnGrid)
        Catch ex As Exception
            ClassLogger.Error("Error", ex)
        End Try
    End Sub

    Private Sub OnSortMenuItemClick(ByVal sender As MenuItem, ByVal e As EventArgs)
        Try
            ' The history menu items identify their column by Tag.
            SortHistoryByColumn(CStr(sender.Tag))
        Catch ex As Exception
            ClassLogger.Error("Error", ex)
        End Try
    End Sub

    Private Sub OnPawnSortItemClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The pawn menu items identify their column by header text, which SortGridByHeader
            ' maps to the column's MappingName.
            SortGridByHeader(ctlPawnGrid, CType(sender, MenuItem).Text)
        Catch ex As Exception
            ClassLogger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Assumes the grid has at least one table style. If no header matches, the sort is left
    ''' unchanged.
    ''' </summary>
    Private Sub SortGridByHeader(ByVal grid As SingleClickDataGrid, ByVal columnHeader As String)
        Dim dt As DataGridTableStyle = grid.TableStyles(0)

        For Each ts As DataGridColumnStyle In dt.GridColumnStyles
            If ts.HeaderText = columnHeader Then
                ApplySort(grid.DataSource, ts.MappingName, True)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sorts the view the form's binding context uses for this table, so the bound grid follows the
    ''' new order.
    ''' </summary>
    Private Sub ApplySort(ByVal dt As DataTable, ByVal column As String, Optional ByVal toggleDescending As Boolean = True)

        Dim cm As CurrencyManager = Me.BindingContext(dt)
        Dim dv = CType(cm.List, DataView)

        ' Sorting by the same column twice switches to descending. Once descending, the Sort
        ' string no longer equals the plain column name, so the next call goes back to ascending.
        If dv.Sort = column Then
            If toggleDescending Then
                dv.Sort = $"[{column}] DESC"
                Return
            End If
        End If

        dv.Sort = column
    End Sub

    Private Sub MarkCurrentSortMenu(ByVal sortMenu As ContextMenu, ByVal grid As DataGrid)
        Dim currentSort As String = CType(CType(Me.BindingContext(grid.DataSource), CurrencyManager) _
                .List, DataView).Sort

        ' Strips the brackets added by ApplySort's descending form. For example, "[date_in] DESC"
        ' becomes "date_in". A plain ascending sort such as "date_in" is used as is.
        If currentSort.StartsWith("[") Then
            currentSort = currentSort.Substring(1, currentSort.IndexOf("]"c) - 1)
        End If

        Dim dt As DataGridTableStyle = grid.TableStyles(0)

        If Not dt Is Nothing Then
            For Each ts As DataGridColumnStyle In dt.GridColumnStyles
                ' Only the first column matching the current sort updates the menu. If nothing
                ' matches, the existing check marks stay as they were.
                If ts.MappingName = currentSort Then
                    Dim li As New MenuItem
                    For Each mi As MenuItem In sortMenu.MenuItems
                        mi.Checked = (mi.Text = ts.HeaderText)
                    Next
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub EnsurePawnGridStyles()
        ' _isClosing is set on the first call, so the pawn grid's styles are built only once.
        If Not _isClosing Then

            _isClosing = True

            ctlPawnGrid.TableStyles.Clear()

            Dim ts As DataGridTableStyle = GridHelper2.CreateTableStyle(ctlPawnGrid, _creditorRegistryData.CreditorClaimPawn.TableName)
            With _creditorRegistryData.CreditorClaimPawn
                With ts

                    ' Width 0 hides this column, which holds pawn_id. BuildSortMenu skips it for
                    ' the same reason.
                    GridHelper2.AddTextColumn(ts, "hist_id", "pawn_id", 0, DBTypeEnum.Guid)

                    ' The visible column widths are scaled by _charWidthScale, and every visible
                    ' column shades its cells through ShadePawnRow.
                    AddHandler GridHelper2.AddTextColumn(ts, "№", "number_line", CInt(40 * _charWidthScale), DBTypeEnum.Integer).SetCellFormat, AddressOf ShadePawnRow
                    AddHandler GridHelper2.AddTextColumn(ts, "Дата внесения", "date_in", CInt(100 * _charWidthScale), DBTypeEnum.Date).SetCellFormat, AddressOf ShadePawnRow
                    AddHandler GridHelper2.AddTextColumn(ts, "Реквизиты договора залога", "contract", CInt(285 * _charWidthScale), DBTypeEnum.String).SetCellFormat, AddressOf ShadePawnRow
                    AddHandler GridHelper2.AddTextColumn(ts, "Размер залога", "pawn_sum", CInt(120 * _charWidthScale), DBTypeEnum.Decimal).SetCellFormat, AddressOf ShadePawnRow
                    With GridHelper2.AddTextColumn(ts, "Отношение", "_percent", CInt(80 * _charWidthScale), DBTypeEnum.Decimal)
                        ' Shows the ratio as a percentage. For example, 0.25 displays as 25.00%.
                        .Format = "0.00%"
                        AddHandler .SetCellFormat, AddressOf ShadePawnRow
                    End With

                End With

            End With
        End If
    End Sub

End Class
End Namespace
