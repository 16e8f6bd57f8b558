' A dialog lets the user pick one or more values for a single row of a report-variable grid. On
' load it reads the row's "datasource" and "dataname" cells and fills lstCustom with display
' strings. It also builds the parallel ArrayList _lstIds, whose entry i holds the value behind
' list item i, and sets _Type to show which branch filled them. Earlier choices for workers, item
' groups and addressees come from the GenerationContext lists and are pre-selected. The OK handler
' insists on a selection, then sets DialogResult.OK and makes the edited grid row current; the
' choice is exposed through SelectedItem and SelectedItems.
Imports System.Collections.Generic
Imports Xceed.Grid
Imports Xceed.Chart
Imports Xceed.Chart.Core
Imports OBVEVO.Common.StringUtils
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Imports System.Windows.Forms
Imports System.Linq
Imports OBVEVO.Reports.CS.ReportLib

Public Class FormChangeProps
    Inherits Form

    ''' <summary>
    ''' ShowMessage and ShowException write through this logger, so every warning is also recorded
    ''' with the row's data source and name.
    ''' </summary>
    Protected Shared Shadows _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(FormChangeProps))

    ''' <summary>
    ''' These three document ids are compared with the row's document_id in the itemgroup branch to
    ''' choose which item-group tree is offered.
    ''' </summary>
    Private Const RealRightChildId As String = "{000000D8-0000-0000-0000-000000000000}"
    Private Const OtherRightChildId As String = "{000001B7-0000-0000-0000-000000000000}"
    Private Const BalanceItemsId As String = "{000000D9-0000-0000-0000-000000000000}"

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Chains to the designer constructor first so the controls exist before any field is set;
    ''' RowNumber indexes _grid.DataRows, and every later lookup of the row's cells uses it.
    ''' </summary>
    Public Sub New(ByVal Context As GenerationContext, ByVal gen As BaseGenerator, ByVal ManProcId As Guid, ByVal ManagerID As Guid, ByVal ProcedureID As Guid, ByVal DeptorID As Guid, ByVal RowNumber As Integer, ByVal RowValue As String, ByVal grid As GridControl)
        Me.New()
        _ManProcId = ManProcId
        _ManagerID = ManagerID
        _ProcedureID = ProcedureID
        _DeptorID = DeptorID
        _Context = Context
        _gen = gen
        m_RowNumber = RowNumber
        m_oldValue = RowValue
        _grid = grid
        ' Needs _grid to be assigned just above; the row's "name" cell is appended to the caption,
        ' e.g. "Title - <name>".
        Me.Text += " - " & _grid.DataRows(m_RowNumber).Cells("name").Value

    End Sub
    Protected m_RowNumber As Integer
    Protected m_oldValue As String
    Protected _grid As GridControl

    Protected _gen As BaseGenerator
    ''' <summary>
    ''' Kept index-aligned with lstCustom.Items. The element type depends on the branch: Guid for
    ''' accounts, banks, workers and item groups; description String for procedure results; Integer
    ''' position for agenda items; and Object() {name, address, Guid} for addressees.
    ''' </summary>
    Public _lstIds As New ArrayList
    Protected _ManProcId As Guid
    Protected _ManagerID As Guid
    Protected _ProcedureID As Guid
    Protected _DeptorID As Guid
    Public _Type As String
    ''' <summary>
    ''' Splits a dataname such as "deptorbank.x" so that only the part before the first dot picks
    ''' the branch.
    ''' </summary>
    Protected SepChar() As [Char] = {"."c}
    ''' <summary>
    ''' Upper-cased so the branch tests against "DEPTOR", "PRECONSTRUCTED" and "CUSTOM" ignore case;
    ''' a Nothing cell value would throw on ToUpper.
    ''' </summary>
    Private ReadOnly Property DataSource() As String
        Get
            Return CType(_grid.DataRows(m_RowNumber).Cells("datasource").Value, String).ToUpper()
        End Get
    End Property

    Private ReadOnly Property DataName() As String
        Get
            Return CType(_grid.DataRows(m_RowNumber).Cells("dataname").Value, String).ToUpper()
        End Get
    End Property

    ' Для проверки
    Public IsUnderTesting As Boolean = False

#Region " Public Properties "

    ''' <summary>
    ''' Maps the list index to the _lstIds entry; with nothing selected SelectedIndex is -1 and the
    ''' ArrayList indexer throws.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As Object
        Get
            Return _lstIds(lstCustom.SelectedIndex)
        End Get
    End Property

    ''' <summary>
    ''' Only valid for branches that store Guids; an Integer, String or Object() entry makes the
    ''' CType fail.
    ''' </summary>
    Private ReadOnly Property SelectedGuid() As Guid
        Get
            Dim o As Object = _lstIds(lstCustom.SelectedIndex)
            If o Is Nothing Then Return Guid.Empty
            Return CType(o, Guid)
        End Get
    End Property

    Public ReadOnly Property SelectedItems() As ICollection
        Get
            ' Вернём список выбранных объектов
            Dim ar As New ArrayList()
            ' Builds the result in the order given by SelectedIndices, translating each list index
            ' into its _lstIds value.
            For Each sInd As Object In lstCustom.SelectedIndices()
                ar.Add(_lstIds(CInt(sInd)))
            Next

            Return ar
        End Get
    End Property

    ' Выбирает элемент
    Public Sub SelectItem(ByVal index As Integer)
        lstCustom.SetSelected(index, True)
    End Sub

    ' Количество элементов
    Public Function NumItems() As Integer
        Return lstCustom.Items.Count
    End Function
#End Region

#Region " Handling Form Events "
    ''' <summary>
    ''' LoadLstCustom must run first, because PlaceControls reads the SelectionMode that some
    ''' branches switch to MultiExtended.
    ''' </summary>
    Private Sub FormChangeProps_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadLstCustom()
        PlaceControls()
    End Sub
#End Region

    Private Sub LoadLstCustom()


        Me.Height = 244
        Dim nDataSource As String = DataSource
        Dim nDataName As String = DataName
        ' One entry per deptor account, keyed by deptor_account_id; the active account gets the
        ' main-account label. SelectionMode is left as designed here.
        If nDataSource = "DEPTOR" AndAlso nDataName = "ACCOUNT" Then
            Dim DS As DeptorAccountDS = OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorId(_DeptorID, Nothing)

            lstCustom.BeginUpdate()

            For Each dr As DeptorAccountDS.DeptorAccountRow In DS.DeptorAccount
                _lstIds.Add(dr.deptor_account_id)
                lstCustom.Items.Add(CType(IIf(dr.is_active, "Основной счет №", "Счет №"), String) & dr.account & " в " & dr.bank_fullname)
            Next
            lstCustom.EndUpdate()
            _Type = "account"
            lblHint.Text = "Выберите одно из вышеуказанных значений."
        End If

        ' Collapses accounts to one entry per bank contact: three accounts, two of them at the
        ' same bank contact, give two entries. Each entry carries the deptor_account_id of the
        ' first account met at that bank.
        If nDataSource = "PRECONSTRUCTED" AndAlso nDataName.Split(SepChar)(0) = "DEPTORBANK" Then
            Dim DS As DeptorAccountDS = OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorId(_DeptorID, Nothing)
            Dim lstBankIds As New ArrayList()
            lstCustom.BeginUpdate()
            For Each dr As DeptorAccountDS.DeptorAccountRow In DS.DeptorAccount
                If Not lstBankIds.Contains(dr.account_contact_id) Then
                    lstBankIds.Add(dr.account_contact_id)
                    _lstIds.Add(dr.deptor_account_id)
                    lstCustom.Items.Add(dr.bank_fullname)
                End If
            Next
            lstCustom.EndUpdate()
            _Type = "deptorbank"
            lblHint.Text = "Выберите одно из вышеуказанных значений."
        End If

        ' Offers two fixed procedure results whose stored value is the same description string
        ' that is displayed.
        If nDataSource = "PRECONSTRUCTED" AndAlso nDataName.Split(SepChar)(0) = "PROCEDURERESULT" Then
            Dim lstBankIds As New ArrayList()
            lstCustom.BeginUpdate()
            _lstIds.Add(OBVEVO.Common.CS.DataMap.CodeAndDescriptionAttribute.GetDescription(VUProcedureResult.ProcedureStopping))
            lstCustom.Items.Add(OBVEVO.Common.CS.DataMap.CodeAndDescriptionAttribute.GetDescription(VUProcedureResult.ProcedureStopping))
            _lstIds.Add(OBVEVO.Common.CS.DataMap.CodeAndDescriptionAttribute.GetDescription(VUProcedureResult.DeclarationBankrupt))
            lstCustom.Items.Add(OBVEVO.Common.CS.DataMap.CodeAndDescriptionAttribute.GetDescription(VUProcedureResult.DeclarationBankrupt))
            lstCustom.EndUpdate()
            _Type = "procedureresult"
            lblHint.Text = "Выберите одно из вышеуказанных значений."

        End If

        ' Re-reads DataName in lower case, so the custom prefixes below are matched
        ' case-insensitively.
        If nDataSource = "CUSTOM" Then
            Dim strArr() As String = DataName.ToLower.Split(SepChar)
            If strArr.Length > 0 Then
                ' Finds the document by the generator's user-document name (Guid.Empty if none is
                ' found) and the current assembly for this manager procedure, then lists the
                ' agenda items filtered by that document. Stored ids are positions 0..n-1 in the
                ' filtered list, not agenda ids.
                If strArr(0) = "agenda" Then
                    If _gen IsNot Nothing Then
                        If Not _gen.UserDocument Is Nothing Then
                            Dim ds As OBVEVO.Data.DocumentDS = DocumentBO.GetByName(CType(_gen.UserDocument, DocumentMetaInfo).Name)
                            Dim nDocID As Guid = System.Guid.Empty
                            If ds.Document.Count > 0 Then
                                nDocID = ds.Document.Item(0).document_id
                            End If
                            Dim nAssemblyType As OBVEVO.Data.BO.AssemblyType = DocumentBO.GetAssemblyTypeByDocumentGroup(_gen.DocumentID)
                            Dim nAssemblyID As Guid = AssemblyBO.GetCurrentAssemblyID(_ManProcId, nAssemblyType)
                            Dim items() As AssemblyBO.AgendaItem = (New Global.OBVEVO.Model.Assembly.AssemblyDocService).GetAgendaArray(nAssemblyID, False)

                            lstCustom.BeginUpdate()
                            If Not items Is Nothing Then
                                Dim ar As ArrayList = OBVEVO.Data.DBCommon.GetListAgendaByDocID(items, nDocID)
                                For i As Integer = 0 To ar.Count - 1
                                    lstCustom.Items.Add(CType(ar(i), AssemblyBO.AgendaItem).Title)
                                    _lstIds.Add(i)
                                Next

                            End If
                            lstCustom.EndUpdate()

                            lstCustom.SelectionMode = SelectionMode.MultiExtended
                        End If
                    End If

                    ' Set even when _gen or its UserDocument is Nothing; the list then stays empty
                    ' and OK only shows the "choose values" warning.
                    _Type = "agenda"
                    Return
                End If

                If strArr(0) = "notify_list" Then
                    ' Requires a segment after the dot; a bare "notify_list" has no strArr(1) and
                    ' throws IndexOutOfRangeException.
                    Dim data As String = strArr(1)
                    If data = "address" OrElse data = "name" Then
                        Dim ds As ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetById(_ManagerID, _ProcedureID, _DeptorID)
                        ' These placeholder names and empty addresses are passed in as the last
                        ' argument of each lookup below, and they remain as they are when the
                        ' procedure has no ManagerProcedure row.
                        Dim nPred As String = "Представитель учередителя"
                        Dim nPredAddr As String = ""
                        Dim nSobPred As String = "Представитель собственника"
                        Dim nSobPredAddr As String = ""
                        If ds.ManagerProcedure.Count > 0 Then
                            nPred = CStr(OBVEVO.Data.BO.AssemblyRepresentativeBO.GetForProcedureByStatusRow(ds.ManagerProcedure(0), StatusRepr.CM_Chairman, "name", nPred))
                            nPredAddr = CStr(OBVEVO.Data.BO.AssemblyRepresentativeBO.GetForProcedureByStatusRow(ds.ManagerProcedure(0), StatusRepr.CM_Chairman, "address", nPredAddr))
                            nSobPred = CStr(OBVEVO.Data.BO.AssemblyRepresentativeBO.GetForProcedureByStatusRow(ds.ManagerProcedure(0), StatusRepr.CM_Member, "name", nSobPred))
                            nSobPredAddr = CStr(OBVEVO.Data.BO.AssemblyRepresentativeBO.GetForProcedureByStatusRow(ds.ManagerProcedure(0), StatusRepr.CM_Member, "address", nSobPredAddr))

                        End If


                        lstCustom.SelectionMode = SelectionMode.MultiExtended
                        lstCustom.BeginUpdate()

                        ' The two representatives get fixed Guids ending in 1 and 2 as their third
                        ' element, so FillAddress can match them against stored choices just as
                        ' creditor contacts are matched by contact_id.
                        _lstIds.Add(New Object() {nPred, nPredAddr, New Guid("{00000000-0000-0000-0000-000000000001}")})
                        lstCustom.Items.Add("Представитель учередителя")
                        _lstIds.Add(New Object() {nSobPred, nSobPredAddr, New Guid("{00000000-0000-0000-0000-000000000002}")})
                        lstCustom.Items.Add("Представитель собственника")

                        Dim dsCont As ContactDS = OBVEVO.Data.BO.CreditorBO.GetListByDeptorEx(_ManProcId, True, DateTime.MinValue)
                        If dsCont.Contact.Count > 0 Then
                            For Each dr As ContactDS.ContactRow In dsCont.Contact
                                ' Each creditor's address is built in the short form from postal
                                ' index, region, city and street, and kept beside the full name
                                ' for the caller.
                                Dim sAddr As String = Address(dr.post_index, dr.region1, dr.city, dr.a_address, AddressForm.Short)
                                _lstIds.Add(New Object() {ContactBO.GetFullName(dr), sAddr, CType(dr.contact_id, Guid)})
                                lstCustom.Items.Add(ContactBO.GetFullName(dr))
                            Next
                        End If

                        lstCustom.EndUpdate()
                    End If

                    ' Runs even when the field is neither address nor name; _lstIds is then empty
                    ' and nothing gets selected.
                    FillAddress()

                    _Type = "addressee"

                    Return
                End If

                If strArr(0) = "workers" Then
                    Dim ds As WorkerDS = OBVEVO.Data.BO.WorkerBO.GetByDeptorId(_DeptorID, Nothing)
                    Dim dsProc As ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetById(_ManagerID, _ProcedureID, _DeptorID)
                    ' Fired workers are skipped below, so this first check only catches a deptor
                    ' with no worker rows at all; in that case the message appears twice.
                    If ds.Worker.Count = 0 Then
                        ShowMessage("Работников по данному предприятию не найдено.")
                    End If
                    lstCustom.BeginUpdate()
                    For Each dr As WorkerDS.WorkerRow In ds.Worker

                        If Not dr.fired Then
                            Dim sFullName As String = FullName(dr.firstname, dr.middlename, dr.lastname)
                            _lstIds.Add(dr.worker_id)
                            lstCustom.Items.Add(sFullName)
                        End If
                    Next
                    lstCustom.EndUpdate()
                    lstCustom.SelectionMode = SelectionMode.MultiExtended

                    ' Covers the case where rows exist but every worker is fired.
                    If lstCustom.Items.Count = 0 Then
                        ShowMessage("Работников по данному предприятию не найдено.")
                    End If


                    _Type = "worker"

                    ' Called after the list is filled and switched to multi-select, since SetSel
                    ' selects by index into the filled _lstIds.
                    SetSelWorkers()

                    Return
                End If

                If (strArr(0) = "itemgroup") Then
                    ' The cell value is cast straight to Guid, so a DBNull or missing document_id
                    ' fails here.
                    Dim nDocId As Guid = CType(GetDocId(), Guid)
                    Dim Cnt As ItemGroupDS
                    ' For two of the document ids only the LongTermLeaseholdOther group and its
                    ' subgroups are offered, and for the third only ProjectOther. Every other
                    ' document gets all groups of the procedure except the seven system groups
                    ' listed.
                    If nDocId = New Guid(RealRightChildId) OrElse nDocId = New Guid(OtherRightChildId) Then
                        Cnt = ItemGroupBO.GetAllGroupAndSubgroupById(DBCommon.GetGuid(DBCommon.SystemItemGroups.LongTermLeaseholdOther), _ManProcId)
                    ElseIf nDocId = New Guid(BalanceItemsId) Then
                        Cnt = ItemGroupBO.GetAllGroupAndSubgroupById(DBCommon.GetGuid(DBCommon.SystemItemGroups.ProjectOther), _ManProcId)
                    Else
                        Dim ar As New List(Of Guid)
                        ar.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Current))
                        ar.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.CurrentSuspect))
                        ar.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Suspect))
                        ar.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Obviously))
                        ar.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Doubtful))
                        ar.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.CreditorDemand))
                        ar.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.ConcursItemSost))
                        Cnt = ItemGroupBO.GetListExcludeId(_ManProcId, ar)
                    End If

                    lstCustom.BeginUpdate()
                    For Each dr As ItemGroupDS.ItemGroupRow In Cnt.ItemGroup
                        _lstIds.Add(dr.group_id)
                        lstCustom.Items.Add(dr.name)
                    Next
                    lstCustom.EndUpdate()
                    lstCustom.SelectionMode = SelectionMode.MultiExtended
                    If Me.lstCustom.Items.Count = 0 Then
                        Me.ShowMessage("Не найдены группы конкурсной массы по данной процедуре.")
                    End If
                    _Type = "itemgroup"

                    ' Pre-selects the groups already held in _Context.arIGIds.
                    SetSelConcMassGroup()

                    Return
                End If

            Else
                Alert.Warning(Me, "Переменная имеет неверный формат. Обратитесь к разработчику.")
            End If
        End If


    End Sub

#Region " Controls Layout "

    ' Размещает контролы на форме
    Private Sub PlaceControls()

        btnSelectAll.Visible = (lstCustom.SelectionMode = SelectionMode.MultiExtended)

    End Sub

#End Region

#Region " Set selection "

    ' Установим выбранные значения в lstCustom
    Private Sub SetSel(ByVal ar As ArrayList)
        ' Selects every list index whose _lstIds entry equals any element of ar, using late-bound
        ' equality on Object; this costs _lstIds.Count × ar.Count comparisons and does nothing for
        ' an empty ar.
        If ar.Count > 0 Then
            Dim i As Integer
            Dim j As Integer

            For i = 0 To _lstIds.Count - 1
                For j = 0 To ar.Count - 1
                    If _lstIds(i) = ar(j) Then
                        lstCustom.SetSelected(i, True)
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' The Guid overload casts each _lstIds entry, so it only fits branches that filled the list
    ''' with Guids.
    ''' </summary>
    Private Sub SetSel(ByVal ar As List(Of Guid))
        If ar.Count > 0 Then
            Dim i As Integer
            Dim j As Integer

            For i = 0 To _lstIds.Count - 1
                For j = 0 To ar.Count - 1
                    If CType(_lstIds(i), Guid) = ar(j) Then
                        lstCustom.SetSelected(i, True)
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Selects the entries matching _Context.arDIds.
    ''' </summary>
    Private Sub SetSelDIds()
        SetSel(_Context.arDIds)
    End Sub

    ' Устанавливает выбранных работников
    Private Sub SetSelWorkers()
        SetSel(_Context.arWIds)
    End Sub

    ' Устанавливает выбранные группы
    Private Sub SetSelConcMassGroup()
        SetSel(_Context.arIGIds)
    End Sub

    ' Проставляет галочки в адресатах
    Private Sub FillAddress()
        ' Matches on element 2 (the Guid) of each Object() tuple. For example, a stored entry
        ' whose Guid ends in 2 selects item 1, the owner's representative.
        If _Context.arAIds.Count > 0 Then
            Dim i As Integer
            Dim j As Integer

            For i = 0 To _lstIds.Count - 1
                For j = 0 To _Context.arAIds.Count - 1
                    If (CType(_lstIds(i), Object())(2) = CType(_Context.arAIds(j), Object())(2)) Then
                        lstCustom.SetSelected(i, True)
                    End If
                Next
            Next
        End If
    End Sub
#End Region

#Region " Handling Form Events "

    ''' <summary>
    ''' Handles both the OK button and a double-click on the list. DialogResult is reset to None
    ''' first, so an empty selection leaves the dialog open with only a warning.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click, lstCustom.DoubleClick
        Me.DialogResult = DialogResult.None

        ' No branch recognised the data source, so there is nothing to choose; the form closes
        ' without reporting OK.
        If String.IsNullOrEmpty(_Type) Then
            _grid.CurrentRow = _grid.DataRows(m_RowNumber)
            Me.Close()
            Exit Sub
        End If

        ' -1 means nothing is selected, in both single and multi-select modes.
        If (lstCustom.SelectedIndex = -1) Then
            If (lstCustom.SelectionMode = SelectionMode.MultiExtended) Then
                ShowMessage("Выберите одно или несколько значений.")
            Else
                ShowMessage("Выберите одно из значений.")
            End If


        Else

            Me.DialogResult = DialogResult.OK
            ' The edited row becomes the grid's current row before the dialog closes with OK.
            _grid.CurrentRow = _grid.DataRows(m_RowNumber)

            Me.Close()
        End If
    End Sub

    Private Sub btnSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click
        ' Select-all only applies in multi-select mode, which is also the only mode where
        ' PlaceControls shows the button.
        If (lstCustom.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended) Then
            For i As Integer = 0 To lstCustom.Items.Count - 1
                lstCustom.SetSelected(i, True)
            Next
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ' Возвращает id документа текущей строки.
    Private Function GetDocId() As Object
        ' Returns the raw cell value, which can be DBNull; the caller casts it.
        Return _grid.DataRows(m_RowNumber).Cells("document_id").Value
    End Function

#End Region

    Private Sub ShowMessage(ByVal message As String)
        ' Logged at error level with a "DATASOURCE.DATANAME" prefix; when IsUnderTesting is set,
        ' only this log entry is written and no modal warning appears.
        _log.ErrorFormat("{0}.{1} {2}", DataSource, DataName, message)

        If Not IsUnderTesting Then
            Alert.Warning(Me, message)
        End If

    End Sub

    Private Sub ShowException(ByVal ex As Exception)
        ' Always logs the exception; the error box is shown only when not under testing.
        _log.Error(ex)

        If Not (Me.IsUnderTesting) Then
            Alert.ShowErrorBox(ex, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Only the parameterized constructor sets this and _grid; Load reads both, so a form built
    ''' with the designer constructor cannot load its list.
    ''' </summary>
    Private _Context As GenerationContext
End Class
