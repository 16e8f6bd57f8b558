' Implements a lookup dialog that searches records by the selected filter and shows a formatted
' preview of the chosen row, optionally extending the search to an analytics source. Form events
' and the search box route work into LookupController through DoCommand names
' ("StartWorkLookupAPI", "SearchText", "Create", "BEnter", "Delete", "StopSearch",
' "StopWorkLookupAPI"), and the controller calls back into public methods such as ShowConnect,
' ShowDisconnect, ShowSearching, ShowNullResultSearch and ViewPreview. LookupState carries the
' settings, the filter list, the current filter and the analytics flag that the form reads on
' every update. The controller is created in the Load handler rather than the constructor, so
' controller-dependent members only work once the form has loaded. The NewCounterparty lookup type
' changes the help label, the OK button text and the visibility of the filter selector throughout.
Imports OBVEVO.UIBase.Lookup
Imports log4net
Imports OBVEVO.Common
Imports Xceed.SmartUI.Controls.ToolBar
Imports OBVEVO.Common.CS.UI.Grids

Namespace Lookup.StandartLookup
    Public Class FormLookup
        Inherits BaseLookupForm
        Implements IView
        ''' <summary>
        ''' Backing field for IsClosed; set to True once closing starts.
        ''' </summary>
        Private _closed As Boolean = False

        Public Property IsClosed As Boolean
            Get
                Return _closed
            End Get
            Set(value As Boolean)
                _closed = value
            End Set
        End Property

        ''' <summary>
        ''' Search box hosted in the content toolbar; created in the constructor and added to
        ''' ContentViewToolbar there.
        ''' </summary>
        Private _searchControl As SearchControl
        Private TITLE_SEARCH_WATERMARK As String = "Введите ИНН, ОГРН или название"
        ''' <summary>
        ''' Colour passed with the watermark text to the search box.
        ''' </summary>
        Private _colorSearchText As Color = Color.Gray

        Private logger As ILog = LogManager.GetLogger(GetType(FormLookup))
        ''' <summary>
        ''' Tooltip for the connection indicator; ShowToolTip picks its text from _connectState.
        ''' </summary>
        Private _toolTipAnalytic As New ToolTip()
        ''' <summary>
        ''' Small triangle drawn next to the filter link; built by CreateImagePointer and reused by
        ''' every ReSizeBackGround call, so it must exist before the first resize.
        ''' </summary>
        Private _imagePointer As Bitmap = Nothing
        ''' <summary>
        ''' Stays Nothing until StartLoad, so Controller, MyController and every DoCommand call
        ''' depend on the form having loaded.
        ''' </summary>
        Private _controller As LookupController
        Private _lookupState As LookupState

        Public Sub New(lsettings As LookupSettings)
            ' License keys for the Xceed grid and SmartUI libraries are set before any control is
            ' created in this constructor.
            Xceed.Grid.Licenser.LicenseKey = "<XCEED_GRID_LICENSE_KEY>"
            Xceed.SmartUI.Licenser.LicenseKey = "<XCEED_SMARTUI_LICENSE_KEY>"

            'Инициализируем компонет формы
            _searchControl = New SearchControl()
            InitializeComponent()
            ' The state is built from the settings after the designer controls exist; the filter
            ' defaults below are written into it.
            _lookupState = New LookupState(Me, lsettings)
            Me.ContentViewToolbar.Items.Add(_searchControl)

            ' In NewCounterparty mode the help label shows the default prompt, the OK button
            ' offers to create a new record, and the separate create link is hidden because the OK
            ' button takes over that role.
            If lsettings.TypeOfLookup = TypeLookup.NewCounterparty Then
                DefaultTexts.Apply(labelHelp)
                labelHelp.Visible = True
                ' btnOk_Click compares the button text with this exact literal (also in
                ' DefaultTexts), so all copies must change together.
                Me.btnOk.Text = "Создать новый"
                lnkCreate.Visible = False
            Else
                labelHelp.Visible = False
            End If

            ' The support panel is shown only when support is inactive globally and the lookup
            ' creates a new counterparty.
            If Not OBVEVO.UIBase.Lookup.LookupSettings.SupportIsActive AndAlso lsettings.TypeOfLookup = TypeLookup.NewCounterparty Then
                panelActivateSupport.Visible = True
            End If

            ' Filter selection is hidden entirely for NewCounterparty lookups.
            pnlLabelFilters.Visible = lsettings.TypeOfLookup <> TypeLookup.NewCounterparty
            labelTitleFilter.Visible = lsettings.TypeOfLookup <> TypeLookup.NewCounterparty
            ' Установка фильтров.
            If lsettings.FilterDefault IsNot Nothing Then
                MyState.FilterCurrent = lsettings.FilterDefault
            End If
            ' Tooltip appears after 500 ms of hover.
            _toolTipAnalytic.InitialDelay = 500
        End Sub

        ''' <summary>
        ''' Gives the initial analytics checkbox value: always True for NewCounterparty, otherwise
        ''' the saved user preference combined with whether the current filter supports analytics;
        ''' for example a saved True with a filter whose SearchInAnalytics is False gives False.
        ''' </summary>
        Public Function GetFirstStateAnalyticsSearch() As Boolean
            If MyState.TypeOfLookup = TypeLookup.NewCounterparty Then
                Return True
            Else
                Return Settings.Instance.ASearchInLookupOnAnalytics AndAlso MyState.FilterCurrent.Analytics.SearchInAnalytics

            End If
        End Function

        Private Sub InitLogicLookupForm()
            ' The expression reduces to menu width plus the icon's X position, so the previous
            ' width cancels out; with a 20 px menu and the icon at X = 400 the width becomes 420.
            _searchControl.SetWidth(_searchControl.Width + _searchControl.menu.Bounds.Width + (pictureBoxSearchIcon.Location.X - _searchControl.Width))
            ContentViewGrid.Grid.ScrollBars = Xceed.Grid.GridScrollBars.Vertical
            ContentViewGrid.Grid.FixedHeaderRows.Clear()
            listBoxPreview.AutoSize = True

            ' The create link needs create permission in the state and a current filter that is
            ' not the Creditors filter instance (compared by reference).
            lnkCreate.Visible = MyState.IsCreate AndAlso MyState.FilterCurrent IsNot LFilters.Creditors

            Me.Text = MyState.Settings.Title
            _searchControl.SetWatermarkText(TITLE_SEARCH_WATERMARK, _colorSearchText)
            _searchControl.menu.Visible = False
            pictureBoxSearchIcon.Image = IconList.GetImage("button_search_in_lookup_hover.png")
            pictureBoxSearchIcon.SizeMode = PictureBoxSizeMode.CenterImage
            listBoxPreview.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            ' Scaling is switched to DPI mode against a 96 DPI baseline.
            Me.AutoScaleDimensions = New SizeF(96.0F, 96.0F)
            Me.AutoScaleMode = AutoScaleMode.Dpi
            _searchControl.VirtualTextBox.BackColor = Color.White
            _searchControl.VirtualTextBox.ForeColor = Color.Black
            listBoxFilters.AutoSize = True
            pnlLabelFilters.AutoSize = True
        End Sub

        ''' <summary>
        ''' Rebuilds the filter list, applies the current filter to the controller and checkbox,
        ''' then refills the search box's column menu with only the visible columns of the current
        ''' filter.
        ''' </summary>
        Private Sub UpdateListBoxFilters()
            FillListBoxFilters()
            UpdateUISearchPrefix(MyState.FilterCurrent)
            _searchControl.ClearItems()
            If Not IsNothing(MyState.FilterCurrent) Then
                For Each column As ColumnInfo In MyState.FilterCurrent.Columns
                    If column.Visible Then
                        _searchControl.AddItem(column.Title, column.FieldName)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Pushes the filter into the controller and sets the analytics checkbox to one of three
        ''' states: unchecked and locked when the filter has no analytics support, checked and
        ''' locked for NewCounterparty, otherwise editable and reflecting the state's flag. Changing
        ''' Checked raises CheckedChanged, which runs linkLabelEnableAnalytics and forwards the
        ''' value to the controller.
        ''' </summary>
        Private Sub UpdateUISearchPrefix(ByVal filter As LookupFilter)
            ' Needs _controller to exist; this method is reached from StartLoad and from
            ' listBoxFilters' SelectedIndexChanged.
            _controller.SetFilter(filter)

            lnkCreate.Visible = MyState.IsCreate AndAlso MyState.FilterCurrent IsNot LFilters.Creditors

            If Not filter.Analytics.SearchInAnalytics Then
                checkBoxAnalyticsEnable.Checked = False
                checkBoxAnalyticsEnable.Enabled = False
            ElseIf MyState.TypeOfLookup = TypeLookup.NewCounterparty Then
                checkBoxAnalyticsEnable.Checked = True
                checkBoxAnalyticsEnable.Enabled = False
            Else
                checkBoxAnalyticsEnable.Enabled = True
                checkBoxAnalyticsEnable.Checked = MyState.SearchInAnalytics
            End If

            ' Under testing, analytics search is forced on for filters that support it, regardless
            ' of the checkbox.
            If MyState.Settings.IsUnderTesting AndAlso filter.Analytics.SearchInAnalytics Then
                MyState.SearchInAnalytics = True
            End If
        End Sub

        Public ReadOnly Property Search() As SearchControl
            Get
                Return _searchControl
            End Get
        End Property

        ''' <summary>
        ''' The setter casts to LookupController, so any other IController implementation raises an
        ''' InvalidCastException.
        ''' </summary>
        Public Property Controller() As IController Implements IView.Controller
            Get
                Return _controller
            End Get
            Set(value As IController)
                _controller = CType(value, LookupController)
            End Set
        End Property

        Public Property State() As IState Implements IView.State
            Get
                Return _lookupState
            End Get
            Set(value As IState)
                _lookupState = CType(value, LookupState)
            End Set
        End Property

        Public ReadOnly Property MyState() As LookupState
            Get
                Return _lookupState
            End Get
        End Property
        Public Overrides ReadOnly Property BaseState As ILookupState
            Get
                Return _lookupState
            End Get
        End Property
        Public ReadOnly Property MyController() As LookupController
            Get
                Return _controller
            End Get
        End Property

        ''' <summary>
        ''' The order matters: the controller must exist before UpdateListBoxFilters, because
        ''' setting the list's DataSource fires SelectedIndexChanged, which calls the controller.
        ''' The watermark is set in InitLogicLookupForm before the TextChanged handler is attached,
        ''' so it does not start a search.
        ''' </summary>
        Private Sub StartLoad(sender As Object, e As EventArgs) Handles MyBase.Load
            _controller = New LookupController(Me)

            Controller.DoCommand("StartWorkLookupAPI")
            'проставляем занчения в ListBox.
            UpdateListBoxFilters()
            Me.InitLogicLookupForm()
            'Задаём тип поиска по умолчанию
            checkBoxAnalyticsEnable.Checked = GetFirstStateAnalyticsSearch()
            ' SelectItemEvent is routed to the "Delete" command.
            AddHandler _searchControl.SelectItemEvent, AddressOf searchControl_SelectItemEvent ' Обработка удаления элемента поиска.
            AddHandler _searchControl.VirtualTextBox.TextChanged, AddressOf searchControl_TextChanged 'обработка введения текста в элемент поиска.
            AddHandler ContentViewGrid.Grid.SelectedRowsChanged, AddressOf ContentViewGrid_SelectedRowsChanged 'обработчик выделенных строчек.
            AddHandler splitContainer.Panel2.Click, AddressOf splitContainer_Panel2_Click
            ' Every control in the tree gets LinkClickList so that clicking anywhere closes the
            ' filter drop-down.
            AddLinkForClickList(Me.Controls)
            AddHandler ContentViewGrid.Grid.MouseClick, AddressOf LinkClickList
            ' The link and its panel toggle the drop-down themselves, so they must not also
            ' receive the closing handler, or the list would open and close on the same click.
            RemoveHandler linkLabelFilters.Click, AddressOf LinkClickList
            RemoveHandler pnlLabelFilters.Click, AddressOf LinkClickList
            ' The pointer bitmap must be built before the first background redraw and before
            ' Resize can trigger one.
            CreateImagePointer()
            AddHandler linkLabelFilters.Resize, AddressOf ReSizeBackGround
            ReSizeBackGround()
            ' Overrides the create-link visibility computed earlier during load; later filter
            ' changes recompute it in UpdateUISearchPrefix.
            lnkCreate.Visible = _lookupState.Settings.IsBtnCreateVisible
        End Sub

        ''' <summary>
        ''' Recursively attaches LinkClickList to each control and to all of its descendants.
        ''' </summary>
        Private Sub AddLinkForClickList(controls As Control.ControlCollection)
            For Each control As Control In controls
                AddHandler control.Click, AddressOf LinkClickList
                If control.Controls.Count > 0 Then
                    AddLinkForClickList(control.Controls)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Flattens the filters one level deep, with each parent followed by its Children. When the
        ''' state has no filter list, only the current filter and its children are used. The result
        ''' is bound to the list box, the current filter is selected and the link text is refreshed.
        ''' </summary>
        Private Sub FillListBoxFilters()
            Dim filters As New List(Of LookupFilter)
            If IsNothing(MyState.Filters) Then
                filters.Add(MyState.FilterCurrent)
                If (Not IsNothing(MyState.FilterCurrent.Children)) Then
                    filters.AddRange(MyState.FilterCurrent.Children)
                End If
            Else
                For Each itemOfFilter As LookupFilter In MyState.Filters
                    filters.Add(itemOfFilter)
                    If (Not IsNothing(itemOfFilter.Children)) Then
                        filters.AddRange(itemOfFilter.Children)
                    End If
                Next
            End If
            listBoxFilters.DataSource = SortingListFilters(filters)
            listBoxFilters.SelectedItem = MyState.FilterCurrent
            SetUnclickableTextInLink()
        End Sub

        ''' <summary>
        ''' Moves the first filter flagged IsFirstFilterInList to the front and leaves the order of
        ''' the others unchanged, so [A, B, C] with C flagged becomes [C, A, B]. The input list is
        ''' modified in place and returned.
        ''' </summary>
        Private Function SortingListFilters(filters As List(Of LookupFilter)) As List(Of LookupFilter)
            Dim filter As LookupFilter = filters.FirstOrDefault(Function(it) it.IsFirstFilterInList)
            If Not IsNothing(filter) Then
                filters.Remove(filter)
                filters.Insert(0, filter)
            End If

            Return filters
        End Function

        Private Sub listBoxFilters_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles listBoxFilters.SelectedIndexChanged
            UpdateUISearchPrefix(CType(listBoxFilters.SelectedItem, LookupFilter))
        End Sub

        Private Sub linkLabelFilters_Click(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkLabelFilters.LinkClicked
            listBoxFilters.Visible = Not listBoxFilters.Visible
        End Sub
        Private Sub PlaceholderList(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlLabelFilters.MouseClick
            listBoxFilters.Visible = Not listBoxFilters.Visible
        End Sub


        ''' <summary>
        ''' Copies the selected filter's text into the link and makes the whole text clickable; a
        ''' filter must be selected when this is called.
        ''' </summary>
        Private Sub SetUnclickableTextInLink()
            linkLabelFilters.Text = listBoxFilters.SelectedItem.ToString()
            linkLabelFilters.LinkArea = New LinkArea(0, linkLabelFilters.Text.Length)
        End Sub

        Private Sub listBoxFilters_Click(sender As System.Object, e As System.EventArgs) Handles listBoxFilters.Click
            SetUnclickableTextInLink()
            listBoxFilters.Visible = False
        End Sub


        Private Sub ContentViewGrid_SelectedRowsChanged(sender As Object, e As System.EventArgs)
            ViewPreview()
            SetLabelAddButton()
        End Sub

        ''' <summary>
        ''' Writes the text straight into the search box and marks it as searching; this raises
        ''' TextChanged like typed input.
        ''' </summary>
        Public Sub SetSearchText(ByVal searchText As String)
            _searchControl.VirtualTextBox.Text = searchText
            _searchControl.SetIsSearch(True)
        End Sub

        ''' <summary>
        ''' Once a row is selected in NewCounterparty mode, the OK button switches to creating from
        ''' the selection; DefaultTexts.Apply(btnOk) switches it back.
        ''' </summary>
        Private Sub SetLabelAddButton()
            If MyState.TypeOfLookup = TypeLookup.NewCounterparty Then
                btnOk.Text = "Создать на основе выбранного"
            End If
        End Sub
        Private Sub contentViewToolbar_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles ContentViewToolbar.Resize
            _searchControl.SetWidth(ContentViewToolbar.Width - 5)
        End Sub

        ''' <summary>
        ''' Rebuilds the preview list for the selection. Content appears only when exactly one row
        ''' is selected and the grid's first selected row is visible. The first branch matching the
        ''' row's type fills the list and returns, and a plain DataRow is handled last as an
        ''' analytics result read by column keys. Blank InfoPreviewItem entries act as spacers
        ''' between sections.
        ''' </summary>
        Public Sub ViewPreview()
            Me.listBoxPreview.Items.Clear()
            ' The height is reset to its minimum before refilling so the auto-sized list can
            ' shrink for shorter content.
            listBoxPreview.Size = New Size(listBoxPreview.Size.Width, listBoxPreview.MinimumSize.Height)
            listBoxPreview.AutoSize = True
            Dim rows As ArrayList = MyState.SelectRows(False)
            If Not IsNothing(rows) AndAlso rows.Count = 1 Then
                If Not IsNothing(ContentViewGrid.Grid.SelectedRows(0)) AndAlso ContentViewGrid.Grid.SelectedRows(0).Visible Then
                    Dim row As DataRow = CType(MyState.SelectRows(False)(0), DataRow)
                    ' Static locals in an instance method are created once per form instance and
                    ' reused across calls instead of allocating fonts on each selection.
                    Static nameFont As New Font("Tahoma", 16)
                    Static typeFontCaption As New Font("Tahoma", 11)
                    Static typeFontData As New Font("Tahoma", 11, FontStyle.Italic)
                    Static dataFontCaption As New Font("Tahoma", 11)
                    Static dataFontData As New Font("Tahoma", 11, FontStyle.Italic)
                    Static rowFontCaption As New Font("Tahoma", 11)
                    Static rowFontData As New Font("Tahoma", 11, FontStyle.Italic)
                    Static innogrnFont As New Font("Tahoma", 11)


                    If TypeOf row Is Data.ContactDS.ContactRow Then
                        Dim crow = CType(row, Data.ContactDS.ContactRow)
                        ' Person contacts show the full name built from three parts; other contact
                        ' types show only lastname.
                        If crow.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Person) Then
                            AddInfoPreview(New InfoPreviewItem(StringUtils.FullName(crow.firstname, crow.middlename, crow.lastname), Color.Black, nameFont))
                        Else
                            AddInfoPreview(New InfoPreviewItem(crow.lastname, Color.Black, nameFont))
                        End If

                        Dim strAddress As String = StringUtils.Address(crow.post_index, crow.region1, crow.city, crow.a_address, StringUtils.AddressForm.BasicAddress)
                        If (Not String.IsNullOrEmpty(strAddress)) Then
                            Me.listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem(strAddress, Color.Black, typeFontData))
                        End If

                        If (Not String.IsNullOrEmpty(crow.director)) Then
                            listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem("Руководитель", Color.Gray, dataFontCaption))
                            AddInfoPreview(New InfoPreviewItem(crow.director, Color.Black, dataFontData))
                        End If


                        AddInnOgrn(crow.inn, crow.ogrn, rowFontCaption, rowFontData)

                        Return
                    End If
                    If TypeOf row Is Data.DeptorDS.DeptorRow Then
                        Dim drow = CType(row, Data.DeptorDS.DeptorRow)
                        AddInfoPreview(New InfoPreviewItem(drow.name, Color.Black, nameFont))


                        If (Not String.IsNullOrEmpty(drow.a_address)) Then
                            Me.listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem(drow.a_address, Color.Black, typeFontData))
                        End If

                        ' Null parts become empty and the result is trimmed. With lastname "L",
                        ' firstname "F" and a null middle name the result is "L F"; if every part
                        ' is empty only spaces remain, which trim to an empty string, and the
                        ' manager section is skipped.
                        Dim fio As String = String.Concat(drow.manager_lastname, " ", drow.manager_firstname, " ", If(drow.Ismanager_middlenameNull, String.Empty, drow.manager_middlename)).Trim()

                        If (Not String.IsNullOrEmpty(fio)) Then
                            listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem("Руководитель", Color.Gray, typeFontData))
                            AddInfoPreview(New InfoPreviewItem(fio, Color.Black, typeFontCaption))
                        End If


                        AddInnOgrn(drow.inn, drow.ogrn, rowFontCaption, rowFontData)

                        Return
                    End If

                    If TypeOf row Is Data.ManagerDS.ManagerRow Then
                        Dim mrow = CType(row, Data.ManagerDS.ManagerRow)
                        AddInfoPreview(New InfoPreviewItem(mrow.lastname & " " & mrow.firstname & " " & mrow.middlename,
                            Color.Black, nameFont))
                        If (Not String.IsNullOrEmpty(mrow.a_address)) Then
                            Me.listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem(mrow.a_address, Color.Black, typeFontCaption))
                        End If
                        AddInnOgrn(mrow.inn, String.Empty, rowFontCaption, rowFontData)
                        Return
                    End If
                    If TypeOf row Is Data.DeptorsDebtDS.DeptorsDebtRow Then
                        Dim ddrow = CType(row, Data.DeptorsDebtDS.DeptorsDebtRow)
                        AddInfoPreview(New InfoPreviewItem(ddrow.DebitorName, Color.Black, nameFont))
                        If (Not String.IsNullOrEmpty(ddrow.DebitorAddress)) Then
                            Me.listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem(ddrow.DebitorAddress, Color.Black, typeFontCaption))
                        End If
                        AddInnOgrn(ddrow.inn, String.Empty, rowFontCaption, rowFontData)
                        Return
                    End If
                    If TypeOf row Is Data.AssemblyRepresentativeDS.AssemblyRepresentativeRow Then
                        Dim assemblyRepresentativeRow = CType(row, Data.AssemblyRepresentativeDS.AssemblyRepresentativeRow)
                        AddInfoPreview(New InfoPreviewItem(assemblyRepresentativeRow.name, Color.Black, nameFont))
                        If (Not String.IsNullOrEmpty(assemblyRepresentativeRow.address)) Then
                            Me.listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem(assemblyRepresentativeRow.address, Color.Black, typeFontCaption))
                        End If
                        Return
                    End If
                    If TypeOf row Is Data.BuildingDS.BuildingRow Then
                        Dim buildingRow = CType(row, Data.BuildingDS.BuildingRow)
                        AddInfoPreview(New InfoPreviewItem(buildingRow.name, Color.Black, nameFont))
                        If (Not String.IsNullOrEmpty(buildingRow.address)) Then
                            Me.listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem(buildingRow.address, Color.Black, typeFontCaption))
                        End If
                        Return
                    End If

                    If TypeOf row Is Data.AccountDS.AccountRow Then
                        Dim arow = CType(row, Data.AccountDS.AccountRow)
                        AddInfoPreview(New InfoPreviewItem(arow.account_name, Color.Black, nameFont))
                        Return
                    End If

                    If TypeOf row Is Data.DeptorAccountDS.DeptorAccountRow Then
                        Dim darow = CType(row, Data.DeptorAccountDS.DeptorAccountRow)
                        AddInfoPreview(New InfoPreviewItem(darow.account, Color.Black, nameFont))
                        Return
                    End If

                    If TypeOf row Is Data.AccountDS.AccountRow Then
                        Dim brow = CType(row, Data.AccountDS.AccountRow)
                        AddInfoPreview(New InfoPreviewItem(brow.account_name, Color.Black, nameFont))
                        Return
                    End If

                    If TypeOf row Is Data.AccountDS.AccountCategoryRow Then
                        Dim orow = CType(row, Data.AccountDS.AccountCategoryRow)
                        AddInfoPreview(New InfoPreviewItem(orow.category_name, Color.Black, nameFont))
                        Return
                    End If

                    If TypeOf row Is Data.CommitmentDS.CommitmentRow Then
                        Dim crow = CType(row, Data.CommitmentDS.CommitmentRow)

                        AddInfoPreview(New InfoPreviewItem(crow.commitment_name, Color.Black, nameFont))
                        Return
                    End If

                    ' Rows of any other DataRow type are read through the analytics column keys,
                    ' each cast to String.
                    If TypeOf row Is DataRow Then
                        AddInfoPreview(New InfoPreviewItem(CType(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.stitle), String), Color.Black, nameFont))
                        If (Not String.IsNullOrEmpty(CType(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.address), String))) Then
                            Me.listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem(CType(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.address), String), Color.Black, typeFontCaption))
                        End If

                        If (Not String.IsNullOrEmpty(CType(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.fio), String))) Then
                            listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem("Руководитель", Color.Gray, typeFontData))
                            AddInfoPreview(New InfoPreviewItem(CType(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.fio), String), Color.Black, dataFontData))
                        End If

                        If (Not String.IsNullOrEmpty(CType(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.date_reg), String))) Then
                            listBoxPreview.Items.Add(New InfoPreviewItem())
                            AddInfoPreview(New InfoPreviewItem("Дата регистрации", Color.Gray, dataFontCaption))
                            AddInfoPreview(New InfoPreviewItem(CType(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.date_reg), String), Color.Black, dataFontData))
                        End If

                        AddInnOgrn(CType(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn), String), CType(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.ogrn), String), rowFontCaption, rowFontData)

                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds one INN/OGRN section after a spacer: both values give a combined caption and the
        ''' line "123 / 456", a single value gets its own caption, and when both are empty nothing
        ''' is added.
        ''' </summary>
        Private Sub AddInnOgrn(ByVal inn As String, ByVal ogrn As String, ByVal captionFont As Font, ByVal dataFont As Font)
            If (Not String.IsNullOrEmpty(inn) AndAlso Not String.IsNullOrEmpty(ogrn)) Then
                listBoxPreview.Items.Add(New InfoPreviewItem())
                AddInfoPreview(New InfoPreviewItem("ИНН / ОГРН", Color.Gray, captionFont))
                AddInfoPreview(New InfoPreviewItem(String.Concat(inn, " / ", ogrn), Color.Black, dataFont))
            ElseIf (Not String.IsNullOrEmpty(inn)) Then
                listBoxPreview.Items.Add(New InfoPreviewItem())
                AddInfoPreview(New InfoPreviewItem("ИНН", Color.Gray, captionFont))
                AddInfoPreview(New InfoPreviewItem(inn, Color.Black, dataFont))
            ElseIf (Not String.IsNullOrEmpty(ogrn)) Then
                listBoxPreview.Items.Add(New InfoPreviewItem())
                AddInfoPreview(New InfoPreviewItem("ОГРН", Color.Gray, captionFont))
                AddInfoPreview(New InfoPreviewItem(ogrn, Color.Black, dataFont))
            End If
        End Sub
        Private Sub AddInfoPreview(infoPreviewItem As InfoPreviewItem)
            listBoxPreview.Items.Add(infoPreviewItem)
        End Sub


        ''' <summary>
        ''' Selects the search box on the first toolbar paint after it is shown. Clearing the flag
        ''' keeps later repaints from taking focus back from the grid.
        ''' </summary>
        Private Sub searchControl_FirstItemSelect(ByVal sender As Object, ByVal e As PaintEventArgs) Handles ContentViewToolbar.Paint
            If m_needSelectSmartItem AndAlso Not _searchControl.Selected Then
                _searchControl.Select()
                m_needSelectSmartItem = False
            End If
        End Sub

        Private Sub btnCreate_Click(ByVal sender As Object,
                                          ByVal e As EventArgs) Handles lnkCreate.Click
            Controller.DoCommand("Create")
        End Sub

        Private Sub searchControl_SelectItemEvent()
            Controller.DoCommand("Delete")
        End Sub

        Private _oldValueSearchControl As String = String.Empty
        ''' <summary>
        ''' A Boolean True sender marks a forced search (OK button or search icon) that always runs.
        ''' Typed changes run a search only when the text differs from the last searched text with
        ''' spaces ignored, so "ab c" after "abc" does nothing. A watermark change is skipped while
        ''' the grid has rows or in NewCounterparty mode.
        ''' </summary>
        Private Sub searchControl_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Clearing the search box in NewCounterparty mode resets the OK button to creating a
            ' new record.
            If MyState.TypeOfLookup = TypeLookup.NewCounterparty AndAlso String.IsNullOrEmpty(_searchControl.VirtualTextBox.Text) Then
                DefaultTexts.Apply(btnOk)
            End If
            If TypeOf (sender) Is Boolean AndAlso CBool(sender) Then

                Controller.DoCommand("SearchText")
                ViewPreview()
            Else
                If _oldValueSearchControl.Replace(" ", "") <> _searchControl.VirtualTextBox.Text.Replace(" ", "") Then
                    If _searchControl.IsWatermark AndAlso (ContentViewGrid.Grid.DataRows.Count <> 0 OrElse MyState.TypeOfLookup = TypeLookup.NewCounterparty) Then
                        Exit Sub
                    End If
                    ' The "not found" label is hidden while the grid still shows any visible row.
                    If Me.ContentViewGrid.Grid.DataRows.Cast(Of Xceed.Grid.Row)().Any(Function(row) row.Visible) Then
                        NotShowNullResultSearch()
                    End If

                    ' The text is recorded before the search so the next comparison is against
                    ' what was actually searched.
                    _oldValueSearchControl = _searchControl.VirtualTextBox.Text
                    Controller.DoCommand("SearchText")
                    ViewPreview()
                End If
            End If
        End Sub

        Private Sub searchControl_SearchItemEvent()
            Controller.DoCommand("SearchText")
        End Sub

        ''' <summary>
        ''' With focus in the search box, OK acts as a forced search, and an empty or watermark box
        ''' in NewCounterparty mode first shows the default help text. Otherwise the button text
        ''' decides between creating a new record and confirming the selection.
        ''' </summary>
        Private Sub btnOk_Click(ByVal sender As Object,
                                ByVal e As EventArgs) Handles btnOk.Click
            If (_searchControl.Focused) Then

                If String.IsNullOrEmpty(_searchControl.VirtualTextBox.Text) OrElse _searchControl.IsWatermark Then
                    If MyState.Settings.TypeOfLookup = TypeLookup.NewCounterparty Then
                        ShowNullResultSearch()
                    End If
                End If
                searchControl_TextChanged(True, Nothing)


            ElseIf Me.btnOk.Text = "Создать новый" Then
                Controller.DoCommand("Create")
            Else
                Controller.DoCommand("BEnter")
            End If
        End Sub

        Private Sub pictureBoxSearchIcon_MouseDown(ByVal sender As Object,
                                                    ByVal e As MouseEventArgs) Handles pictureBoxSearchIcon.MouseDown
            pictureBoxSearchIcon.Image = IconList.GetImage("button_search_in_lookup_on.png")
        End Sub

        ''' <summary>
        ''' Releasing the mouse over the search icon restores the hover image and runs a forced
        ''' search.
        ''' </summary>
        Private Sub pictureBoxSearchIcon_MouseUp(ByVal sender As Object,
                                                  ByVal e As MouseEventArgs) Handles pictureBoxSearchIcon.MouseUp
            pictureBoxSearchIcon.Image = IconList.GetImage("button_search_in_lookup_hover.png")
            searchControl_TextChanged(True, Nothing)
        End Sub

        ''' <summary>
        ''' Escape closes the form, a plain Insert creates a record, the arrow keys move focus to
        ''' the grid, and any other key sends focus to the search box with the caret moved past the
        ''' existing text.
        ''' </summary>
        Private Sub FormLookup_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
            Select Case e.KeyCode
                Case Keys.Escape
                    Me.Close()
                Case Keys.Insert
                    If Not e.Shift AndAlso Not e.Control Then
                        Controller.DoCommand("Create")
                        e.Handled = True
                    End If
                Case Keys.Down, Keys.Up
                    If Not ContentViewGrid.Focused Then
                        ContentViewGrid.Focus()
                    End If

                Case Else
                    If Not _searchControl.Focused Then
                        _searchControl.Select()
                        _searchControl.VirtualTextBox.SelectionStart = Int32.MaxValue
                    End If
            End Select
        End Sub

#Region "Preview"

#Region "Коннекшон"


        ''' <summary>
        ''' Invoke runs the update on the thread that owns the form's handle, so the controller can
        ''' call this from another thread. The handle check avoids Invoke before the handle exists,
        ''' and an ObjectDisposedException from a form disposed mid-call is ignored.
        ''' </summary>
        Public Sub ShowConnect()
            If MyState.Settings.IsUnderTesting Then
                Return
            End If

            If Me.IsHandleCreated Then
                Try
                    Me.Invoke(New MethodInvoker(Sub() ShowConnectIndicator()))
                Catch ex As ObjectDisposedException
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Shows a green disc only while analytics search is on and the form is not closed;
        ''' otherwise it falls through to the disconnected indicator. Redrawing is skipped if the
        ''' state is already connect.
        ''' </summary>
        Private Sub ShowConnectIndicator()
            If MyState.Settings.IsUnderTesting Then
                Return
            End If

            If MyState.SearchInAnalytics Then
                If _connectState <> ConnectState.connect AndAlso Not _isClosed AndAlso Not MyState.Settings.IsUnderTesting Then
                    Dim oldImage As Image = pictureBoxIndicator.Image
                    pictureBoxIndicator.Image = New Bitmap(pictureBoxIndicator.ClientSize.Width, pictureBoxIndicator.ClientSize.Height)
                    ' Only a bitmap drawn by the disconnect branch is disposed; an image from
                    ' IconList (the searching animation) or any earlier image is left alone.
                    If _connectState = ConnectState.disconnect AndAlso oldImage IsNot Nothing Then
                        oldImage.Dispose()
                    End If
                    Using g = Graphics.FromImage(pictureBoxIndicator.Image)
                        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                        Using fillBrush As New SolidBrush(Color.LimeGreen)
                            g.FillEllipse(fillBrush, 0, 0, pictureBoxIndicator.ClientSize.Width, pictureBoxIndicator.ClientSize.Height)
                        End Using
                    End Using
                    _connectState = ConnectState.connect
                End If
            Else
                ShowDisconnect()
            End If
        End Sub

        ''' <summary>
        ''' Same thread marshalling as ShowConnect, but here an ObjectDisposedException is logged at
        ''' debug level.
        ''' </summary>
        Public Sub ShowDisconnect()
            If MyState.Settings.IsUnderTesting Then
                Return
            End If

            If (Not Me.IsHandleCreated) Then
                Return
            End If

            Try
                Me.Invoke(New MethodInvoker(Sub() ShowDisconnectIndicator()))
            Catch ex As ObjectDisposedException
                logger.Debug(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Draws a yellow disc once per transition into disconnect, disposing the previous bitmap
        ''' only when it came from the connect branch.
        ''' </summary>
        Private Sub ShowDisconnectIndicator()
            If Not _isClosed AndAlso Not MyState.Settings.IsUnderTesting AndAlso _connectState <> ConnectState.disconnect Then
                Dim oldImage As Image = pictureBoxIndicator.Image
                pictureBoxIndicator.Image = New Bitmap(pictureBoxIndicator.ClientSize.Width, pictureBoxIndicator.ClientSize.Height)
                If _connectState = ConnectState.connect AndAlso oldImage IsNot Nothing Then
                    oldImage.Dispose()
                End If
                Using g = Graphics.FromImage(pictureBoxIndicator.Image)
                    g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                    Using fillBrush As New SolidBrush(Color.Yellow)
                        g.FillEllipse(fillBrush, 0, 0, pictureBoxIndicator.ClientSize.Width, pictureBoxIndicator.ClientSize.Height)
                    End Using
                End Using
                _connectState = ConnectState.disconnect
            End If
        End Sub

        ''' <summary>
        ''' Indicator state. It starts as undefined, so the first connect or disconnect call always
        ''' draws; ShowToolTip has no text for undefined.
        ''' </summary>
        Public Enum ConnectState
            undefined
            connect
            disconnect
            search
        End Enum

        Private _connectState As ConnectState = ConnectState.undefined
#End Region


        ''' <summary>
        ''' Switches the indicator to the IconList animation; unlike the connect methods it runs on
        ''' the caller's thread, and any exception is logged rather than raised.
        ''' </summary>
        Public Sub ShowSearching()
            Try
                If MyState.Settings.IsUnderTesting Then
                    Return
                End If
                If _connectState <> ConnectState.search Then
                    pictureBoxIndicator.Image = IconList.GetImage("LoadBarMini.gif")
                    _connectState = ConnectState.search
                End If

            Catch ex As Exception
                logger.Debug(ex)
            End Try
        End Sub

        ''' <summary>
        ''' In NewCounterparty mode with an empty search box, the help label shows the default
        ''' prompt; otherwise it shows a grey "not found" message, and NewCounterparty also resets
        ''' the OK button text.
        ''' </summary>
        Public Sub ShowNullResultSearch()
            Try
                If MyState.Settings.IsUnderTesting Then
                    Return
                End If

                Me.Invoke(New MethodInvoker(Sub()
                                                If MyState.Settings.TypeOfLookup = TypeLookup.NewCounterparty AndAlso String.IsNullOrEmpty(_searchControl.VirtualTextBox.Text) Then
                                                    DefaultTexts.Apply(labelHelp)
                                                    labelHelp.Visible = True
                                                    Return
                                                End If
                                                labelHelp.Text = "Не найдено"
                                                labelHelp.ForeColor = Color.Gray
                                                labelHelp.Visible = True
                                                If MyState.TypeOfLookup = TypeLookup.NewCounterparty Then
                                                    DefaultTexts.Apply(btnOk)
                                                End If
                                            End Sub))

            Catch ex As ObjectDisposedException
                logger.Debug(ex)
            End Try
        End Sub

        Public Sub NotShowNullResultSearch()
            labelHelp.Visible = False
        End Sub

        ''' <summary>
        ''' Set by MeasureItem when a single item is measured; consumed by the next DrawItem.
        ''' </summary>
        Private m_needSelectSmartItem As Boolean = True 'обозначает первый вызов события PaintEventArgs чтобы выделить searchControll
        Private m_resizeListBoxPreview As Boolean
        Private _isClosed As Boolean = False

        ''' <summary>
        ''' Each item is an InfoPreviewItem read late-bound through its public fields, so renaming
        ''' those fields breaks drawing only at run time. The background is drawn only when
        ''' selection is possible.
        ''' </summary>
        Private Sub listBoxPreview_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles listBoxPreview.DrawItem
            If (e.Index >= 0) Then
                If listBoxPreview.SelectionMode <> SelectionMode.None Then
                    e.DrawBackground()
                End If
                e.DrawFocusRectangle()
                Using brush As SolidBrush = New SolidBrush(CType(listBoxPreview.Items(e.Index)._color, Color))
                    e.Graphics.DrawString(CStr(listBoxPreview.Items(e.Index)._item), CType(listBoxPreview.Items(e.Index)._font, Font), brush, e.Bounds)
                End Using
                ' After a single-item measure, the list height grows by one pixel once, which
                ' makes the list change size after its first item is drawn.
                If (Me.m_resizeListBoxPreview) Then
                    listBoxPreview.Height += 1
                    m_resizeListBoxPreview = False
                End If
            End If
        End Sub

        Private Sub listBoxPreview_MeasureItem(sender As Object, e As System.Windows.Forms.MeasureItemEventArgs) Handles listBoxPreview.MeasureItem
            If (e.Index >= 0) Then
                ' Item height is the measured text height wrapped at the list's width, so long
                ' addresses take several lines.
                e.ItemHeight = CInt(e.Graphics.MeasureString(CStr(listBoxPreview.Items(e.Index)._item), CType(listBoxPreview.Items(e.Index)._font, Font), listBoxPreview.Width).Height)
                If e.Index = 0 AndAlso listBoxPreview.Items.Count = 1 Then
                    m_resizeListBoxPreview = True
                End If
            End If
        End Sub


        ''' <summary>
        ''' Uses the same width expression as InitLogicLookupForm, independent of the previous
        ''' width.
        ''' </summary>
        Private Sub formLookup_Resize(sender As Object, e As EventArgs) Handles Me.Resize
            _searchControl.SetWidth(_searchControl.Width + _searchControl.menu.Bounds.Width + (pictureBoxSearchIcon.Location.X - _searchControl.Width))
        End Sub

        ''' <summary>
        ''' Sets both closed flags so indicator updates arriving during shutdown draw nothing, stops
        ''' any running search before detaching handlers, and sends "StopWorkLookupAPI" last as the
        ''' counterpart of the start command in StartLoad.
        ''' </summary>
        Private Sub formLookup_FormClosing(ByVal sender As Object,
                                    ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
            Me.IsClosed = True
            Controller.DoCommand("StopSearch")
            RemoveHandler _searchControl.SelectItemEvent, AddressOf searchControl_SelectItemEvent
            RemoveHandler ContentViewGrid.Grid.SelectedRowsChanged, AddressOf ContentViewGrid_SelectedRowsChanged
            RemoveHandler splitContainer.Panel2.Click, AddressOf splitContainer_Panel2_Click
            _isClosed = True
            Controller.DoCommand("StopWorkLookupAPI")

        End Sub

        Private Sub btnOk_Resize(sender As Object, e As System.EventArgs) Handles btnOk.Resize
            ' Keeps the create link just left of the OK button, separated by the button's left
            ' margin: with the button at X = 300, a link 80 px wide and a 3 px margin, the link
            ' moves to X = 217.
            lnkCreate.Location = New Point(btnOk.Location.X - lnkCreate.Size.Width - btnOk.Margin.Left, lnkCreate.Location.Y)
        End Sub

        Private Sub labelHelp_Click(sender As Object, e As System.EventArgs) Handles labelHelp.Click
            _searchControl.Selected = False
        End Sub


        Private Sub listBox_Click(sender As Object, e As System.EventArgs) Handles listBoxPreview.Click
            _searchControl.Selected = False
        End Sub

        Private Sub pnl_Click(sender As Object, e As System.EventArgs) Handles pnl.Click
            _searchControl.Selected = False
        End Sub

        Private Sub splitContainer_Panel2_Click(sender As Object, e As EventArgs)
            _searchControl.Selected = False
        End Sub

        Private Sub basementPanelSearch_Click(sender As Object, e As EventArgs) Handles basementPanelSearch.Click
            _searchControl.Selected = False
        End Sub

        ''' <summary>
        ''' Returns one entry per grid data row in order, holding the value of the current filter's
        ''' first column for visible rows and an empty string for hidden ones, so positions still
        ''' match rows: three rows with the middle one hidden give ["a", "", "c"].
        ''' </summary>
        Public Function GetTextInGrid() As IEnumerable(Of String)
            Return Me.ContentViewGrid.Grid.DataRows.Cast(Of Xceed.Grid.DataRow).Select(Function(row) If(row.Visible, row.Cells(MyState.FilterCurrent.Columns(0).FieldName).Value.ToString(), String.Empty)).ToList()
        End Function

        ''' <summary>
        ''' The preference is saved only when the user can change the checkbox and the lookup is not
        ''' NewCounterparty; the controller is told in every case.
        ''' </summary>
        Private Sub linkLabelEnableAnalytics(sender As Object, e As EventArgs) Handles checkBoxAnalyticsEnable.CheckedChanged
            If checkBoxAnalyticsEnable.Enabled AndAlso MyState.TypeOfLookup <> TypeLookup.NewCounterparty Then
                Settings.Instance.ASearchInLookupOnAnalytics = checkBoxAnalyticsEnable.Checked
            End If

            MyController.EnableAnalyticsSearch(checkBoxAnalyticsEnable.Checked)
        End Sub

        ''' <summary>
        ''' Any click outside a ListBox closes the filter drop-down; clicks on list boxes are
        ''' excluded so choosing a filter still works.
        ''' </summary>
        Private Sub LinkClickList(sender As Object, e As EventArgs)
            If (Not TypeOf sender Is ListBox) Then
                listBoxFilters.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' The parenthesis labels around the indicator follow the checkbox's enabled state.
        ''' </summary>
        Private Sub ConfiguratorCheckboxAnalytic(sender As Object, e As EventArgs) Handles checkBoxAnalyticsEnable.EnabledChanged
            labelLeftParenthesisIndicator.Enabled = checkBoxAnalyticsEnable.Enabled
            labelRightParenthesisIndicator.Enabled = checkBoxAnalyticsEnable.Enabled
        End Sub

        Private Sub ShowToolTip(sender As Object, e As EventArgs) Handles pictureBoxIndicator.MouseHover
            Select Case _connectState
                Case ConnectState.connect
                    _toolTipAnalytic.Show("Поиск с учётом картотеки Аналитикс", pictureBoxIndicator)
                Case ConnectState.disconnect
                    _toolTipAnalytic.Show("Поиск по локальной базе", pictureBoxIndicator)
                Case ConnectState.search
                    _toolTipAnalytic.Show("Ищем в Аналитиксе...", pictureBoxIndicator)
            End Select
        End Sub

        Public Overrides Sub SelectFirst()
            MyController.SelectFirst()
        End Sub

#End Region

#Region "Placeholder List"
        ''' <summary>
        ''' Event adapter so the link's Resize redraws the panel background.
        ''' </summary>
        Private Sub ReSizeBackGround(sender As Object, e As EventArgs)
            ReSizeBackGround()
        End Sub

        ''' <summary>
        ''' Widens the panel to the link plus 20 px and paints the pointer just right of the link,
        ''' vertically centred: with a 20 px panel and a 5 px pointer the top is 10 - 2.5, which
        ''' rounds to 8. The old background is disposed only after the new one is assigned.
        ''' </summary>
        Private Sub ReSizeBackGround()

            pnlLabelFilters.Width = linkLabelFilters.Width + 20

            Dim backGround As New Bitmap(pnlLabelFilters.Width, pnlLabelFilters.Height)

            Using g As Graphics = Graphics.FromImage(backGround)
                g.Clear(pnlLabelFilters.BackColor)
                g.DrawImage(_imagePointer, New Point(linkLabelFilters.Width + 1, pnlLabelFilters.Height / 2 - _imagePointer.Height / 2))
            End Using
            Dim oldBackGround As Image = pnlLabelFilters.BackgroundImage
            pnlLabelFilters.BackgroundImage = backGround
            If oldBackGround IsNot Nothing Then
                oldBackGround.Dispose()
            End If
        End Sub


        ''' <summary>
        ''' Builds a downward triangle scaled to the link font. An 8.25 pt font becomes 8, giving a
        ''' width of CInt(6.4) + 1 = 7 and a height of 4.8 rounded to 5; the apex x of 7 / 2 - 1 =
        ''' 2.5 rounds to 2, so the points are (0,0), (6,0) and (2,5).
        ''' </summary>
        Private Sub CreateImagePointer()
            Dim fontSize As Integer = linkLabelFilters.Font.Size
            Dim sizeWidth As Integer = CInt(fontSize * 0.8) + 1
            Dim sizeHeight As Integer = fontSize * 0.6

            _imagePointer = New Bitmap(sizeWidth, sizeHeight)
            Using g As Graphics = Graphics.FromImage(_imagePointer)

                Dim p0 As Point = New Point(0, 0)
                Dim p1 As Point = New Point(_imagePointer.Width - 1, 0)
                Dim p2 As Point = New Point(_imagePointer.Width / 2 - 1, _imagePointer.Height)

                Dim points As Point() = {p0, p1, p2}
                g.FillPolygon(New SolidBrush(linkLabelFilters.ForeColor), points)
            End Using
        End Sub

#End Region

#Region "Решение вопроса помощи на Форме"
        Private Sub OpenMailClientSupport(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkSupport.LinkClicked
            ' A mailto URI passed to Process.Start opens the system's default mail handler with
            ' the support address from Settings.
            Process.Start("mailto:" & Settings.Instance.InfoEmail)
        End Sub
#End Region

#Region "Переход по ссылке"

        Private Sub OnLinkClickedSite(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkDordadorRu.LinkClicked
            OpenHttp("https://vendor.example/")
        End Sub

        Private Sub OnLinkClickedProfile(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkProfileRsitrRu.LinkClicked
            OpenHttp("https://vendor.example/register/ama/supkeys/")
        End Sub

        ''' <summary>
        ''' Any failure is rethrown with the URL in the message and the original exception kept as
        ''' the inner exception.
        ''' </summary>
        Private Sub OpenHttp(ByVal url As String)
            Try
                WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                Throw New Exception($"Ошибка при открытии сайта {url}", ex)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Shared default texts: one overload resets a label to the grey search prompt, the other
        ''' resets a button to the create-new caption that btnOk_Click checks for.
        ''' </summary>
        Private Class DefaultTexts
            Public Const CreateNew As String = "Создать новый"
            Public Const CreateFromSelected As String = "Создать на основе выбранного"

            Public Shared Sub Apply(ByVal label As Label)
                label.Text = "Произведите поиск для заполнения данных"
                label.ForeColor = Color.Gray
            End Sub

            Public Shared Sub Apply(ByVal button As Button)
                button.Text = "Создать новый"
            End Sub
        End Class

        ''' <summary>
        ''' One preview line: text, colour and font read by the owner-draw handlers.
        ''' </summary>
        Public Class InfoPreviewItem
            Public _item As String
            Public _color As Color = Nothing
            Public _font As Font

            ''' <summary>
            ''' A spacer item: a single space in a small 7 pt font, so the gap between sections
            ''' stays narrow.
            ''' </summary>
            Public Sub New()
                _font = New Font("Tahoma", CSng("7"))
                _color = Color.Black
                _item = " "
            End Sub

            Public Sub New(ByVal value As String, ByVal color As Color, ByVal font As Font)
                _item = value
                _color = color
                _font = font
            End Sub
        End Class

    End Class
End Namespace
