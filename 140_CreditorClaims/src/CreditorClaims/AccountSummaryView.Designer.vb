Namespace CreditorClaims
Partial Class AccountSummaryView
    Inherits BaseRegistryContentView

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            RemoveHandler pnlChangeBalanceDate.CurrentDateChanged, AddressOf pnlChangeBalanceDate_CurrentDateChanged
            RemoveHandler pnlChangeBalanceDate.ToFirstDayClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
            RemoveHandler pnlChangeBalanceDate.ToLastDayClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
            RemoveHandler pnlChangeBalanceDate.PreviousMonthClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
            RemoveHandler pnlChangeBalanceDate.NextMonthClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
            RemoveHandler pnlChangeBalanceDate.PreviousDayClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
            RemoveHandler pnlChangeBalanceDate.NextDayClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
            RemoveHandler pnlChangeBalanceDate.ToDateClick, AddressOf pnlChangeBalanceDate_ToDateClick
            RemoveHandler BalanceViewGrid.Grid.DataSourceChanged, AddressOf BalanceViewGrid_DataSourceChanged
            If BalanceViewGrid.Grid.FixedHeaderRows.Count > 0 Then
                Dim colManagerRow = CType(BalanceViewGrid.Grid.FixedHeaderRows(0), Xceed.Grid.ColumnManagerRow)
                For Each headerCell As Xceed.Grid.Cell In colManagerRow.Cells
                    RemoveHandler headerCell.MouseEnter, AddressOf BalanceViewGrid_MouseEnterHeader
                    RemoveHandler headerCell.MouseLeave, AddressOf BalanceViewGrid_MouseLeaveHeader
                    RemoveHandler headerCell.Click, AddressOf BalanceViewGrid_AllAccountsFilterChanged
                Next
            End If
            AccountSummaryGrid.Filter = Nothing
            If AccountSummaryGrid.Grid.Columns("transaction_date") IsNot Nothing Then
                RemoveHandler AccountSummaryGrid.Grid.Columns("transaction_date").SortDirectionChanged, AddressOf ColumnTransactionDateSortChanged
            End If
            RemoveHandler lnkAccountSummaryFilters.LinkClicked, AddressOf lnkAccountSummaryFilters_LinkClicked
            RemoveHandler Resize, AddressOf AccountSummary_Resize
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        SuspendLayout()
        AutoScaleMode = AutoScaleMode.Dpi
        AutoScaleDimensions = New SizeF(96.0!, 96.0!)

        Panel2.Controls.Remove(ContentViewGrid)

        ' ContentViewGrid
        AccountSummaryGrid = New OBVEVO.UIBase.FilterableXceedListControl()
        ContentViewGrid = AccountSummaryGrid

        ' PanelBalance
        PanelBalance = New System.Windows.Forms.Panel()

        ' BalanceViewGrid
        BalanceViewGrid = New OBVEVO.UIBase.BaseXceedListControl()

        ' PanelAccountsAllDescriptionLink
        PanelAccountsAllDescriptionLink = New System.Windows.Forms.Panel()
        lnkAccountSummaryFilters = New System.Windows.Forms.LinkLabel()
        BalanceBorder = New System.Windows.Forms.Panel()
        tblBottomHint = New System.Windows.Forms.TableLayoutPanel()
        lblStar = New System.Windows.Forms.Label()
        lblTblMarkers = New System.Windows.Forms.Label()
        pnlChangeBalanceDate = New BalanceDatePicker()

        ' BalanceBorder
        BalanceBorder.Visible = True
        BalanceBorder.Size = New System.Drawing.Size(0, 1)
        BalanceBorder.Margin = New System.Windows.Forms.Padding(0)
        BalanceBorder.Dock = System.Windows.Forms.DockStyle.Bottom
        BalanceBorder.BackColor = System.Drawing.Color.Black

        ' pnlChangeBalanceDate
        pnlChangeBalanceDate.CurrentDate = Date.Now.Date
        pnlChangeBalanceDate.DateFirst = Date.MinValue.Date
        pnlChangeBalanceDate.DateLast = Date.MaxValue.Date
        pnlChangeBalanceDate.Font = New System.Drawing.Font("Segoe UI", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        pnlChangeBalanceDate.Margin = New System.Windows.Forms.Padding(0)
        pnlChangeBalanceDate.Name = "pnlChangeBalanceDate"
        pnlChangeBalanceDate.Location = New System.Drawing.Point(3, 1)
        pnlChangeBalanceDate.ToFirstTooltipText = "переход на начало процедуры"
        pnlChangeBalanceDate.ToLastTooltipText = "переход к дате последней операции"
        AddHandler pnlChangeBalanceDate.ToFirstDayClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
        AddHandler pnlChangeBalanceDate.ToLastDayClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
        AddHandler pnlChangeBalanceDate.PreviousMonthClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
        AddHandler pnlChangeBalanceDate.NextMonthClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
        AddHandler pnlChangeBalanceDate.PreviousDayClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
        AddHandler pnlChangeBalanceDate.NextDayClick, AddressOf pnlChangeBalanceDate_ToFirstDayClick
        AddHandler pnlChangeBalanceDate.ToDateClick, AddressOf pnlChangeBalanceDate_ToDateClick

        ' 
        ' BalanceViewGrid
        ' 
        BalanceViewGrid.BackColor = System.Drawing.Color.White
        BalanceViewGrid.ForeColor = System.Drawing.SystemColors.Control
        BalanceViewGrid.Dock = System.Windows.Forms.DockStyle.Top
        BalanceViewGrid.Name = "BalanceViewGrid"
        BalanceViewGrid.Padding = New System.Windows.Forms.Padding(10, 8, 0, 5)
        BalanceViewGrid.TabIndex = 0
        BalanceViewGrid.Margin = New System.Windows.Forms.Padding(0)

        ' BalanceViewGrid
        BalanceViewGrid.Font = New System.Drawing.Font("Segoe UI", 10F)
        BalanceViewGrid.AutoScaleMode = Me.AutoScaleMode
        BalanceViewGrid.AutoScaleDimensions = Me.AutoScaleDimensions
        BalanceViewGrid.ClientSize = New System.Drawing.Size(0, 80)
        BalanceViewGrid.Grid.Font = BalanceViewGrid.Font
        BalanceViewGrid.Grid.Padding = New System.Windows.Forms.Padding(0)
        BalanceViewGrid.Grid.Margin = New System.Windows.Forms.Padding(0)

        BalanceViewGrid.Grid.GridLineColor = System.Drawing.Color.FromArgb(225, 225, 225)
        BalanceViewGrid.Grid.GridLineStyle = System.Drawing.Drawing2D.DashStyle.Solid
        BalanceViewGrid.Grid.ScrollBars = Xceed.Grid.GridScrollBars.Horizontal
        BalanceViewGrid.Grid.SelectionBackColor = System.Drawing.Color.FromArgb(225, 225, 225)
        BalanceViewGrid.Grid.DataRowTemplate.CanBeCurrent = False
        BalanceViewGrid.Grid.DataRowTemplate.CanBeSelected = False
        BalanceViewGrid.Grid.Controls.Add(pnlChangeBalanceDate)

        If BalanceViewGrid.Grid.FixedHeaderRows.Count > 0 Then
            Dim colManagerRow = CType(BalanceViewGrid.Grid.FixedHeaderRows(0), Xceed.Grid.ColumnManagerRow)
            colManagerRow.Font = New System.Drawing.Font("Segoe UI", 8F, FontStyle.Underline)
            colManagerRow.ForeColor = Color.Blue
            colManagerRow.AutoHeightMode = Xceed.Grid.AutoHeightMode.Minimum
        End If

        BalanceViewGrid.Grid.DataRowTemplate.Height = GetGridHeightWithAdditionalOffset(BalanceViewGrid.Grid)
        AddHandler BalanceViewGrid.Grid.DataSourceChanged, AddressOf BalanceViewGrid_DataSourceChanged
        ' PanelBalance
        PanelBalance.Dock = System.Windows.Forms.DockStyle.Top
        PanelBalance.BackColor = System.Drawing.Color.White
        PanelBalance.Name = "PanelBalance"
        PanelBalance.Controls.Add(BalanceViewGrid)
        PanelBalance.Controls.Add(BalanceBorder)

        ' lnkAccountSummaryFilters
        pnlChangeBalanceDate.BringToFront()
        lnkAccountSummaryFilters.Text = String.Empty
        lnkAccountSummaryFilters.Dock = System.Windows.Forms.DockStyle.Fill
        lnkAccountSummaryFilters.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        AddHandler lnkAccountSummaryFilters.LinkClicked, AddressOf lnkAccountSummaryFilters_LinkClicked

        ' PanelAccountsAllDescriptionLink
        PanelAccountsAllDescriptionLink.Name = "PanelAccountsAllDescriptionLink"
        PanelAccountsAllDescriptionLink.Dock = System.Windows.Forms.DockStyle.Bottom
        PanelAccountsAllDescriptionLink.BackColor = System.Drawing.Color.White
        PanelAccountsAllDescriptionLink.Size = New System.Drawing.Size(0, 30)
        PanelAccountsAllDescriptionLink.Controls.Add(lnkAccountSummaryFilters)

        ' pnlTop
        pnlTop.Controls.Add(PanelBalance)
        pnlTop.Controls.Add(PanelAccountsAllDescriptionLink)

        ' 
        ' tblBottomHint
        ' 
        tblBottomHint.ColumnCount = 3
        tblBottomHint.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F))
        tblBottomHint.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        tblBottomHint.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        tblBottomHint.Controls.Add(lblStar, 0, 0)
        tblBottomHint.Controls.Add(lblTblMarkers, 1, 0)
        tblBottomHint.Dock = System.Windows.Forms.DockStyle.Fill
        tblBottomHint.Location = New System.Drawing.Point(0, 0)
        tblBottomHint.Margin = New System.Windows.Forms.Padding(0)
        tblBottomHint.Name = "tblBottomHint"
        tblBottomHint.RowCount = 1
        tblBottomHint.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        tblBottomHint.Size = New System.Drawing.Size(1305, 40)
        tblBottomHint.TabIndex = 0

        ' 
        ' lblStar
        ' 
        lblStar.AutoSize = True
        lblStar.Font = New System.Drawing.Font("Segoe UI", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        lblStar.Location = New System.Drawing.Point(10, 5)
        lblStar.Margin = New System.Windows.Forms.Padding(10, 7, 0, 0)
        lblStar.Name = "lblStar"
        lblStar.Size = New System.Drawing.Size(20, 25)
        lblStar.TabIndex = 0
        lblStar.Text = "*"

        ' 
        ' lblTblMarkers
        ' 
        lblTblMarkers.AutoSize = True
        lblTblMarkers.Font = New System.Drawing.Font("Segoe UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        lblTblMarkers.Location = New System.Drawing.Point(33, 5)
        lblTblMarkers.Margin = New System.Windows.Forms.Padding(3, 10, 0, 0)
        lblTblMarkers.Name = "lblTblMarkers"
        lblTblMarkers.Size = New System.Drawing.Size(460, 16)
        lblTblMarkers.TabIndex = 1
        lblTblMarkers.Text = ""

        ' pnlBodyBottom
        pnlBodyBottom.Size = New System.Drawing.Size(100, 40)
        pnlBodyBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        pnlBodyBottom.Controls.Add(tblBottomHint)


        ContentViewGrid.Grid.Padding = New System.Windows.Forms.Padding(0)
        ContentViewGrid.Grid.Margin = New System.Windows.Forms.Padding(0)
        ContentViewGrid.Grid.Font = New System.Drawing.Font("Segoe UI", 10F)
        ContentViewGrid.Grid.DataRowTemplate.Font = New System.Drawing.Font("Segoe UI", 10F)
        ContentViewGrid.Grid.DataRowTemplate.Height = GetGridHeightWithAdditionalOffset(ContentViewGrid.Grid)
        ContentViewGrid.BackColor = System.Drawing.SystemColors.Control
        ContentViewGrid.Dock = System.Windows.Forms.DockStyle.Fill
        ContentViewGrid.Location = New System.Drawing.Point(0, 0)
        ContentViewGrid.Name = "ContentViewGrid"
        ContentViewGrid.Size = New System.Drawing.Size(664, 406)
        ContentViewGrid.TabIndex = 4
        Panel2.Controls.Add(AccountSummaryGrid)
        ContentRightToolbar.Margin = New System.Windows.Forms.Padding(0, 0, 10, 0)
        AddHandler Resize, AddressOf AccountSummary_Resize
        ResumeLayout()
    End Sub

    Private AccountSummaryGrid As OBVEVO.UIBase.FilterableXceedListControl
    Protected WithEvents PanelBalance As System.Windows.Forms.Panel
    Protected WithEvents BalanceViewGrid As OBVEVO.UIBase.BaseXceedListControl
    Protected WithEvents PanelAccountsAllDescriptionLink As System.Windows.Forms.Panel
    Protected WithEvents lnkAccountSummaryFilters As System.Windows.Forms.LinkLabel
    Protected WithEvents BalanceBorder As System.Windows.Forms.Panel
    Private WithEvents tblBottomHint As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblStar As System.Windows.Forms.Label
    Private WithEvents lblTblMarkers As System.Windows.Forms.Label
    Private WithEvents pnlChangeBalanceDate As BalanceDatePicker
End Class
End Namespace
