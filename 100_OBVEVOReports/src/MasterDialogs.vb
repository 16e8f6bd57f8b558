' Opens an editing dialog for one row of a report-parameter grid and writes the user's choice back
' into that grid row and into the parameter table held by the generation context. The constructor
' reads the row's data source and data name and picks one of three dialogs: a simple input form, a
' lookup built by LookupProps, or a list-selection form. It wires that dialog's close event to a
' handler. Simple input goes to SetData, which checks text, date, integer and currency values.
' List choices go to SetList, which passes the chosen type to helpers that fill related parameter
' rows (declined names, addresses, debt details, account and bank fields) and record the chosen
' ids in the context. The caller shows Dialog, and every write happens in the close handlers.
Imports System.Text
Imports System.Text.RegularExpressions
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Reports.BO
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports Slepov.Russian.Morpher
Imports OBVEVO.Common
Imports OBVEVO.Common.CS


''' <summary>
''' Each instance is bound to one grid row, given by its index. Every handler writes to that row or
''' to rows of the shared parameter table, then makes that row current again.
''' </summary>
Public Class MasterDialogs
#Region " Code "
    ''' <summary>
    ''' Index into _grid.DataRows of the edited row. DataSource, DataName, SetText, GetData,
    ''' GetDocumentId and the CurrentRow reset at the end of SetData and SetList all read it.
    ''' </summary>
    Protected m_RowNumber As Integer
    ''' <summary>
    ''' Cell value of the edited row as passed in, kept alongside the row index.
    ''' </summary>
    Protected m_oldValue As String
    Protected _grid As Xceed.Grid.GridControl
    Protected _gen As BaseGenerator
    ''' <summary>
    ''' Identifiers of the procedure context. They are passed unchanged to the dialogs and used for
    ''' lookups of the current assembly, court title, debtor name, prosecutions and the manager
    ''' procedure row.
    ''' </summary>
    Protected _ManProcId, _ManagerID, _ProcedureID, _DeptorID As Guid
    ''' <summary>
    ''' Splits data names such as "debitor.name_r_p.2" into segments. The first segment is the
    ''' parameter group and the last one may be a numeric index.
    ''' </summary>
    Protected SepChar As Char() = {"."c}


    ''' <summary>
    ''' Shared generation state. Its paramCache.Props table receives the derived values, and its id
    ''' lists and row-number fields are cleared and refilled by the list helpers below.
    ''' </summary>
    Private _context As GenerationContext
    Protected _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MasterDialogs))
    ''' <summary>
    ''' When True, SetDataWarning and SetDataError only log and show no message box. The flag is
    ''' also copied into whichever dialog the constructor creates.
    ''' </summary>
    Public IsUnderTesting As Boolean

    ''' <summary>
    ''' Upper-cased "datasource" cell of the edited row, so the constructor compares it with
    ''' upper-case literals such as "CUSTOM" and "PRECONSTRUCTED".
    ''' </summary>
    Private ReadOnly Property DataSource() As String
        Get
            Return CStr(_grid.DataRows(m_RowNumber).Cells("datasource").Value).ToUpper()
        End Get
    End Property

    ''' <summary>
    ''' Upper-cased "dataname" cell of the edited row. Code that matches lower-case names calls
    ''' ToLower on it first.
    ''' </summary>
    Private ReadOnly Property DataName() As String
        Get
            Return CStr(_grid.DataRows(m_RowNumber).Cells("dataname").Value).ToUpper()
        End Get
    End Property

    Private m_dialog As Form
    ''' <summary>
    ''' Form chosen by the constructor. Each constructor path assigns it exactly once before
    ''' returning.
    ''' </summary>
    Public ReadOnly Property Dialog() As Form
        Get
            Return m_dialog
        End Get
    End Property

    Dim blNeedToChangePropsSimple As Boolean

    ''' <summary>
    ''' Chooses the dialog from the row's source and name. CUSTOM rows named ASSEMBLY.ADDRESS or
    ''' SECRETARY.NAME get the simple form. A PRECONSTRUCTED row whose first segment is DEPTORBANK
    ''' or PROCEDURERESULT gets the list form. Any other non-CUSTOM row gets the simple form. Any
    ''' other CUSTOM row gets the LookupProps lookup if it knows the name, otherwise the list form.
    ''' Example: PRECONSTRUCTED plus "DEPTORBANK.BIK" splits to "DEPTORBANK", so needSimple is
    ''' False, the CUSTOM check fails, and FormChangeProps is used.
    ''' </summary>
    Sub New(ByVal Context As GenerationContext, ByVal gen As BaseGenerator, ByVal ManProcId As Guid, ByVal ManagerID As Guid, ByVal ProcedureID As Guid, ByVal DeptorID As Guid, ByVal RowNumber As Integer, ByVal RowValue As String, ByVal grid As Xceed.Grid.GridControl, Optional ByVal IsUnderTesting As Boolean = False)
        _ManProcId = ManProcId
        _ManagerID = ManagerID
        _ProcedureID = ProcedureID
        _DeptorID = DeptorID
        _context = Context
        _gen = gen
        Me.IsUnderTesting = IsUnderTesting
        Me.m_RowNumber = RowNumber
        Me.m_oldValue = RowValue
        _grid = grid

        ' The fields are assigned before this point because DataSource and DataName read _grid and
        ' m_RowNumber.
        Dim dataSourceName As String = Me.DataSource
        Dim dataNameValue As String = DataName
        Dim separator As Char() = {"."c}
        Dim needSimple As Boolean

        ' Within CUSTOM only these two names count as simple text; every other CUSTOM name falls
        ' through to the lookup or list dialog.
        If dataSourceName = "CUSTOM" Then
            If dataNameValue = "ASSEMBLY.ADDRESS" OrElse dataNameValue = "SECRETARY.NAME" Then
                needSimple = True
            Else
                needSimple = False
            End If
        ElseIf dataSourceName = "PRECONSTRUCTED" AndAlso (dataNameValue.Split(separator)(0) = "DEPTORBANK" OrElse dataNameValue.Split(separator)(0) = "PROCEDURERESULT") Then
            needSimple = False
        Else
            needSimple = True
        End If

        ' Each branch returns right after wiring its handler, so exactly one close handler is
        ' attached per instance.
        If needSimple Then
            ' Диалог для обработки простых полей
            m_dialog = New FormChangePropsSimple(Context, gen, ManProcId, ManagerID, ProcedureID, DeptorID, RowNumber, RowValue, grid) With {.IsUnderTesting = IsUnderTesting}
            ' The simple form reports a plain string; its handler forwards it to SetData together
            ' with the form's value type.
            AddHandler m_dialog.FormClosed, AddressOf FormChangePropsSimple_FormClosed
            Return
        End If

        ' Handled through the LookupProps wrapper rather than the form itself: the handler listens
        ' to the wrapper's own closed event, and GetResult later supplies the selection.
        If dataSourceName = "CUSTOM" AndAlso LookupProps.IsContains(dataNameValue) Then
            Dim lp As LookupProps = LookupProps.Init(dataNameValue, _gen.DocumentID, _ManProcId, _ManagerID, _ProcedureID, _DeptorID, IsUnderTesting)
            m_dialog = lp.Lookup
            AddHandler lp.LookupPropsClosed, AddressOf lp_OnLookupPropsClosedTest
            Return
        End If

        ' Fallback list dialog. Its selection is read in form_OnClosedTest and applied through
        ' SetList.
        m_dialog = New FormChangeProps(Context, gen, ManProcId, ManagerID, ProcedureID, DeptorID, RowNumber, RowValue, grid) With {.IsUnderTesting = IsUnderTesting}
        AddHandler m_dialog.FormClosed, AddressOf form_OnClosedTest
    End Sub

    ''' <summary>
    ''' Writes only when the form returns non-empty text; the dialog result is not checked. Closing
    ''' with an empty result leaves the grid untouched.
    ''' </summary>
    Private Sub FormChangePropsSimple_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        Dim dialog As FormChangePropsSimple = CType(sender, FormChangePropsSimple)
        If Not String.IsNullOrEmpty(dialog.ResultText) Then
            SetData(dialog._Type, dialog.ResultText)
        End If
    End Sub

    ''' <summary>
    ''' Applies the selection only when the form closed with OK and its id list has at least one
    ''' entry. Cancelling or selecting nothing changes no row.
    ''' </summary>
    Private Sub form_OnClosedTest(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Dim fcp As FormChangeProps = CType(sender, FormChangeProps)

        'check is dialog result OK
        If fcp.DialogResult = Windows.Forms.DialogResult.OK AndAlso fcp._lstIds.Count > 0 Then
            SetList(fcp._Type, fcp.SelectedItem, fcp.SelectedItems)
        End If
    End Sub
    ''' <summary>
    ''' Reads the OK state from the wrapped lookup form. GetResult fills the single item and the
    ''' collection through its ByRef arguments, and SetList then ignores the call if both come back
    ''' empty.
    ''' </summary>
    Private Sub lp_OnLookupPropsClosedTest(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Dim lp As LookupProps = CType(sender, LookupProps)

        'check is dialog result OK
        If CType(lp.Lookup, Form).DialogResult = DialogResult.OK Then
            Dim selectItem As Object = Nothing
            Dim selectItems As ICollection = Nothing
            lp.GetResult(selectItem, selectItems)
            SetList(lp.Type, selectItem, selectItems)
        End If
    End Sub
    ''' <summary>
    ''' Validates and stores a simple-form value by its declared type ("text", "date", "int" or
    ''' "currency"); any other type string does nothing. Exceptions are logged and shown by
    ''' SetDataError. The CurrentRow reset after the Try runs whether or not an error occurred.
    ''' </summary>
    Private Sub SetData(ByVal type As String, ByVal result As String)
        Try
            Select Case type
                Case "text"
                    SetText(result)
                Case "date"
                    ' A date is accepted when it is blank, equals the long-format minimum date, or
                    ' parses as a short date. Any other input is dropped without a warning, unlike
                    ' the int and currency cases.
                    If (result.Trim() = String.Empty OrElse result.Trim() = Util.GetDate(Util.MinDate, Util.DateFormat.LongDate) OrElse Util.IsDateString(result.Trim(), Util.DateFormat.ShortDate)) Then
                        ' A non-empty value is converted with CType to Date and stored in long
                        ' format. A blank value stores the long-format minimum date, so the cell
                        ' is never left empty.
                        If result.Trim() <> String.Empty Then
                            SetText(Util.GetDate(CType(result.Trim(), Date), Util.DateFormat.LongDate))
                        Else
                            SetText(Util.GetDate(Util.MinDate, Util.DateFormat.LongDate))
                        End If

                        ' SetReportPropsRow reads the value just written through GetData, so
                        ' SetText has to run before this call for the recomputed tables to use the
                        ' new date.
                        If DataName.ToLower() = "reportdate" Then
                            SetReportPropsRow(_context.paramCache.Props)
                        End If

                    End If
                Case "int"
                    ' The trimmed text is stored only if it parses as an integer. Otherwise the
                    ' cell keeps its previous value and a warning is raised.
                    If (Util.IsInt(result.Trim())) Then
                        ' записываем значение
                        SetText(result.Trim())
                        ' The cell's document_id is compared with the Guid that ConvertLongToGuid
                        ' builds from a fixed number; only for that document is the fee formula
                        ' recomputed.
                        If (CType(GetDocumentId(), Guid) = Util.ConvertLongToGuid(224)) Then
                            SetFeeInfo()
                        End If

                    Else
                        SetDataWarning("Неправильный формат числа")
                    End If
                Case "currency"
                    ' Currency values are stored trimmed. The document id then decides which
                    ' recomputation runs: one pair of fixed ids triggers SetProcedureResultInfo, a
                    ' third triggers SetFeeInfo, and a single id can match only one of these
                    ' checks.
                    If (StringUtil.IsCurrency(result.Trim())) Then
                        SetText(result.Trim())
                        If ((CType(GetDocumentId(), Guid) = Util.ConvertLongToGuid(223)) OrElse _
                            (CType(GetDocumentId(), Guid) = Util.ConvertLongToGuid(225))) Then
                            SetProcedureResultInfo()
                        End If
                        If (CType(GetDocumentId(), Guid) = Util.ConvertLongToGuid(224)) Then
                            SetFeeInfo()
                        End If

                    Else
                        SetDataWarning("Неправильный формат денежной суммы")
                    End If
            End Select
        Catch ex As Exception
            SetDataError(ex)
        End Try
        ' Reselects the edited row after the write so the grid focus stays on it.
        _grid.CurrentRow = _grid.DataRows(m_RowNumber)
    End Sub
    ''' <summary>
    ''' Applies a list selection. A selected item that is Nothing or Guid.Empty counts as empty.
    ''' Example: item Guid.Empty and zero items returns at once; item Guid.Empty with two items
    ''' still proceeds. Failures in any helper are logged and shown, and the edited row is made
    ''' current again.
    ''' </summary>
    Public Sub SetList(ByVal type As String, ByVal select_item As Object, ByVal select_items As ICollection)
        Try
            Dim isNothing_Item As Boolean = (select_item Is Nothing OrElse (TypeOf select_item Is Guid AndAlso (CType(select_item, Guid) = Guid.Empty)))
            Dim isNothing_Items As Boolean = (select_items Is Nothing OrElse select_items.Count = 0)
            If (isNothing_Item AndAlso isNothing_Items) Then Return

            ' Type strings are matched exactly and in lower case. "contact" and the creditor-like
            ' types share one handler, and an unlisted type changes nothing.
            Select Case type
                Case "contact"
                    ProcessTheChoosenEmployee(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

                Case "account"
                    SetAccount(select_item)

                Case "creditor", "allcreditor",
                     "deptorcreditor", "debitor", "commcreditors", "heirs", "defendant"
                    ProcessTheChoosenEmployee(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

                Case "worker"
                    ProcessWorkerList(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)
                Case "itemgroup"
                    ProcessItemGroupList(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

                Case "deptorbank"
                    SetDeptorBank(select_item)

                Case "uchsobr"
                    ProcessAssembly(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

                Case "agenda"
                    ProcessAgendaList(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

                Case "addressee"
                    ProcessAddresseeList(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)
                Case "procedureresult"
                    SetProcedureResult(select_item)
            End Select
        Catch ex As Exception
            SetDataError(ex)
        End Try
        _grid.CurrentRow = _grid.DataRows(m_RowNumber)
    End Sub

#Region "Common Settings Dialogs"
    ''' <summary>
    ''' Maps the current document id to a number and tests it against a fixed set; the range 10582
    ''' To 10588 covers seven values. When True, ProcessTheChoosenEmployee loads the debt record for
    ''' the selection and drops the numeric suffix from name matching.
    ''' </summary>
    Protected ReadOnly Property IsDocumentsForDebitor() As Boolean
        Get
            Select Case Util.ConvertGuidToLong(_gen.DocumentID)
                Case 10159, 10161, 10209, 10318, 10413, 10415, 10434, 10445, _
                     10582 To 10588, _
                     10635, 10636, _
                     10644
                    Return True
                Case Else
                    Return False

            End Select

        End Get
    End Property

    ''' <summary>
    ''' Fills every Props row linked to the chosen contact. It takes the edited row's data name,
    ''' derives a suffix from its last segment, then walks all Props rows. Each row is matched by
    ''' its first segment against type and by substring tests on the rest, and the value goes into
    ''' column 5. After the loop the chosen ids are stored in the context lists that match the type.
    ''' </summary>
    Private Sub ProcessTheChoosenEmployee(ByVal selectedId As Object, ByVal selectedIds As System.Collections.ICollection, ByRef Props As InternalDS.PropsDataTable, ByVal rowID As Integer, ByVal type As String)
        Dim lstNameParams() As String = CStr(_grid.DataRows(rowID).Cells("dataname").Value).Split(SepChar)
        ' Last segment of the edited row's name. If it is numeric, e.g. "creditor.name.2", it
        ' becomes the suffix ".2", so only rows carrying the same index match below.
        Dim tail As String = lstNameParams(lstNameParams.Length - 1)
        Dim tailNumber As Integer = 0
        Dim ds As DeptorsDebtDS
        Dim dr As DeptorsDebtDS.DeptorsDebtRow = Nothing

        ' For the debitor document set the suffix is dropped even when numeric, and the debt
        ' record is loaded instead.
        If Integer.TryParse(tail, tailNumber) Then
            If IsDocumentsForDebitor Then
                tail = ""
                ' The selection must be a Guid here. dr stays Nothing when no debt row exists, and
                ' every debitor-specific branch below tests dr before reading it.
                ds = DeptorDebtsBO.GetByID(CType(selectedId, Guid), Nothing)

                If ds.DeptorsDebt.Count > 0 Then
                    dr = ds.DeptorsDebt(0)
                End If
            Else
                ' Keeps the dot so ".2" matches "name.2" and not, for example, "name2".
                tail = "." + tailNumber.ToString()
            End If

        Else
            tail = ""

            If IsDocumentsForDebitor Then
                ds = DeptorDebtsBO.GetByID(CType(selectedId, Guid), Nothing)

                If ds.DeptorsDebt.Count > 0 Then
                    dr = ds.DeptorsDebt(0)
                End If
            End If
        End If

        Dim dr1 As DataRow
        ' Branches are tested in order with IndexOf substring checks. The more specific patterns
        ' ("name_or_director.dpname", "rpname") must stay above the generic "name" test, which
        ' would otherwise catch them.
        For Each dr1 In Props.Rows
            Dim dn As String = GetDataName(dr1)
            Dim tmpResult As Boolean =
                    dn = "creditor.address" Or
                    dn = "creditorname" Or
                    dn = "creditor.name"
            ' Director field: several selections give the list placeholder. A single one loads the
            ' contact and declines its full name.
            If dn.Split(SepChar)(0) = type AndAlso dn.IndexOf("name_or_director.dpname" & tail) > -1 Then

                If (selectedIds.Count > 1) Then
                    SetDefaultValueForListOfContacts(dr1)

                ElseIf (selectedIds.Count = 1) Then
                    ' Rows(0) assumes the contact exists. A missing contact throws, and SetList's
                    ' handler then logs the error.
                    Dim director As ContactDS.ContactRow = CType(ContactBO.GetById(CType(selectedId, Guid), Nothing, Nothing).Contact.Rows(0), ContactDS.ContactRow)

                    ' A person gets the dative form of the name. Any other contact type gets a
                    ' fixed prefix followed by the genitive form.
                    If director.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                        SetRowValue(dr1, Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(director.ContactFullName, OBVEVO.Domain.Declension.Padezh.Dative))
                    Else
                        SetRowValue(dr1, "Руководителю " + Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(director.ContactFullName, OBVEVO.Domain.Declension.Padezh.Genitive))
                    End If

                End If
            ElseIf dn.Split(SepChar)(0) = type AndAlso dn.IndexOf("rpname" & tail) > -1 Then
                ' "rpname" fields receive the selected contact's full name in the genitive case.
                SetRowValue(dr1, Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(CType(ContactBO.GetById(CType(selectedId, Guid), Nothing, Nothing).Contact.Rows(0), ContactDS.ContactRow).ContactFullName, OBVEVO.Domain.Declension.Padezh.Genitive))

            ElseIf dn.Split(SepChar)(0) = "creditor" AndAlso dn.IndexOf("claims" & tail) > -1 Then

                If (selectedIds.Count > 1) Then
                    SetDefaultValueForListOfContacts(dr1)
                Else
                    SetRowValue(dr1, CType(ContactBO.GetById(CType(selectedId, Guid), Nothing, Nothing).Contact.Rows(0), ContactDS.ContactRow).ContactFullName)
                End If

            ElseIf (dn.Split(SepChar)(0) = type AndAlso dn.IndexOf("name" & tail) > -1) _
                OrElse (dn.Split(SepChar)(0) = "creditor" AndAlso type = "commcreditors" AndAlso dn.IndexOf("name" & tail) > -1) _
                OrElse (dn.Split(SepChar)(0) = "creditor" AndAlso type = "heirs" AndAlso dn.IndexOf("name" & tail) > -1) Then
                ' The generic name branch also covers "creditor.*" rows when the type is
                ' commcreditors or heirs, because those selections fill creditor fields.
                If (selectedIds.Count > 1) Then

                    ' With several selections the creditor-like types write the list placeholder.
                    ' "contact" still writes the name of the single selected item.
                    Select Case type
                        Case "creditor", "allcreditor", "deptorcreditor", "debitor", "commcreditors", "heirs"
                            SetDefaultValueForListOfContacts(dr1)
                        Case "contact"
                            SetRowValue(dr1, ContactBO.GetContactName(CType(selectedId, Guid), True, True))
                    End Select
                ElseIf (selectedIds.Count = 1) Then
                    Try
                        ' For these two types the collection holds PrintMemberInfo objects rather
                        ' than Guids, so the name comes from the first element.
                        If (type = "commcreditors" OrElse type = "heirs") Then
                            Dim memberInfo As Domain.CreditorMeetings.Document.PrintMemberInfo = CType(selectedIds.Cast(Of Object)().ElementAtOrDefault(0), Domain.CreditorMeetings.Document.PrintMemberInfo)
                            SetRowValue(dr1, memberInfo.FullName)
                        Else
                            ' Other types look for an assembly representative with this id first.
                            ' If one exists its name is used, or the "-" placeholder when the name
                            ' is null.
                            Dim reprDs As AssemblyRepresentativeDS = AssemblyRepresentativeBO.GetByID(CType(selectedId, Guid))

                            If reprDs.AssemblyRepresentative.Count > 0 Then
                                Dim rowRepr As AssemblyRepresentativeDS.AssemblyRepresentativeRow = reprDs.AssemblyRepresentative(0)

                                If (rowRepr IsNot Nothing) AndAlso (Not rowRepr.IsnameNull()) Then
                                    SetRowValue(dr1, rowRepr.name)
                                Else
                                    SetNull(dr1)
                                End If

                            Else
                                ' Without a representative, a debitor takes its name from the debt
                                ' record. When that record is missing the row is left as it was.
                                ' Other types use the contact name.
                                If (type = "debitor") Then
                                    If dr IsNot Nothing Then
                                        Dim DebitorName As String = dr.DebitorName
                                        ' The morphological analyser decides whether the text is a
                                        ' personal full name and its gender (РодЧисло other than 0
                                        ' is treated as female). Full names use the gender-aware
                                        ' declension and other text uses the generic one.
                                        Dim IСклоняемое As IСклоняемое = (New Склонятель()).Проанализировать(DebitorName)
                                        Dim IsEditNameByFormRule As Boolean = False
                                        Dim IsFemaleName As Boolean = False
                                        If (IСклоняемое IsNot Nothing) Then
                                            IsEditNameByFormRule = IСклоняемое.ЯвляетсяФИО
                                            IsFemaleName = IСклоняемое.РодЧисло <> 0
                                        End If

                                        ' Suffix selects the case: "name_tv_p" gives ablative,
                                        ' "name_r_p" genitive, "name_dat_p" dative and "name_v_p"
                                        ' accusative. Any other name field gets the debitor name
                                        ' unchanged.
                                        If (dn.IndexOf("name_tv_p" & tail) > -1) Then
                                            SetRowValue(dr1, CStr(IIf(IsEditNameByFormRule, Global.GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(DebitorName, OBVEVO.Domain.Declension.Padezh.Ablative, IsFemaleName), Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DebitorName, OBVEVO.Domain.Declension.Padezh.Ablative))))

                                        ElseIf (dn.IndexOf("name_r_p" & tail) > -1) Then
                                            SetRowValue(dr1, CStr(IIf(IsEditNameByFormRule, Global.GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(DebitorName, OBVEVO.Domain.Declension.Padezh.Genitive, IsFemaleName), Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DebitorName, OBVEVO.Domain.Declension.Padezh.Genitive))))

                                        ElseIf (dn.IndexOf("name_dat_p" & tail) > -1) Then
                                            SetRowValue(dr1, CStr(IIf(IsEditNameByFormRule, Global.GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(DebitorName, OBVEVO.Domain.Declension.Padezh.Dative, IsFemaleName), Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DebitorName, OBVEVO.Domain.Declension.Padezh.Dative))))

                                        ElseIf (dn.IndexOf("name_v_p" & tail) > -1) Then
                                            SetRowValue(dr1, CStr(IIf(IsEditNameByFormRule, Global.GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(DebitorName, OBVEVO.Domain.Declension.Padezh.Accusative, IsFemaleName), Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DebitorName, OBVEVO.Domain.Declension.Padezh.Accusative))))

                                        Else
                                            SetRowValue(dr1, DebitorName)
                                        End If

                                    End If
                                Else
                                    SetRowValue(dr1, ContactBO.GetContactName(CType(selectedId, Guid), True, True))
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        ' Returning here skips the remaining Props rows and the context list
                        ' updates after the loop.
                        SetDataError(ex)
                        Return
                    End Try

                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("inn" & tail) > -1 Then
                ' INN and OGRN are copied only when the debt record exists and the field is set;
                ' otherwise the row keeps its earlier value.
                If (dr IsNot Nothing) AndAlso (Not dr.IsinnNull()) Then
                    SetRowValue(dr1, dr.inn)
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("ogrn" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebitor_ogrnNull()) Then
                    SetRowValue(dr1, dr.debitor_ogrn)
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("sum" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.IsSummNull()) Then
                    ' Every "sum" field first receives the full debt sum. "current_sum" then
                    ' overwrites it with the sum minus each non-null deduction. Example: Summ
                    ' 1000, ExactSumm 200, sum_repaid_debtor 100 and a null sum_debited give 700.
                    SetRowValue(dr1, dr.Summ)
                    If dn.IndexOf("current_sum" & tail) > -1 Then
                        Dim sum As Double = dr.Summ
                        If (dr IsNot Nothing) AndAlso (Not dr.IsExactSummNull()) Then
                            sum -= dr.ExactSumm
                        End If
                        If (dr IsNot Nothing) AndAlso (Not dr.Issum_repaid_debtorNull()) Then
                            sum -= dr.sum_repaid_debtor
                        End If
                        If (dr IsNot Nothing) AndAlso (Not dr.Issum_debitedNull()) Then
                            sum -= dr.sum_debited
                        End If
                        SetRowValue(dr1, sum)
                    End If
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("document_reason" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_document_reasonNull()) Then
                    ' Plain reason first, then replaced by its genitive, dative or ablative form
                    ' when the name carries the matching suffix.
                    SetRowValue(dr1, dr.debt_document_reason)
                    If dn.IndexOf("document_reason_r_p" & tail) > -1 Then
                        SetRowValue(dr1, Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(dr.debt_document_reason, OBVEVO.Domain.Declension.Padezh.Genitive))

                    ElseIf dn.IndexOf("document_reason_dat_p" & tail) > -1 Then
                        SetRowValue(dr1, Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(dr.debt_document_reason, OBVEVO.Domain.Declension.Padezh.Dative))

                    ElseIf dn.IndexOf("document_reason_tv_p" & tail) > -1 Then
                        SetRowValue(dr1, Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(dr.debt_document_reason, OBVEVO.Domain.Declension.Padezh.Ablative))

                    End If
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("number_reason" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_number_reasonNull()) Then
                    SetRowValue(dr1, dr.debt_number_reason)
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("date_reason" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_date_reasonNull()) Then
                    ' Date in short form with the year abbreviation appended.
                    SetRowValue(dr1, dr.debt_date_reason.ToShortDateString() + " г.")
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("pretenzion_date" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_pretenzionNull()) Then
                    ' The claim details are stored as JSON and read with JavaScriptSerializer.
                    ' Only a non-empty send date is written.
                    Dim debtPretenzionInfoData As Global.GARTARO.Domain.DebtorDebt.DebtPretenzionInfoData = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtPretenzionInfoData)(dr.debt_pretenzion)
                    If String.IsNullOrEmpty(debtPretenzionInfoData.SendDate) = False Then
                        SetRowValue(dr1, debtPretenzionInfoData.SendDate + " г.")
                    End If
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("series_and_number_executive_doc" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_executive_documentsNull()) Then
                    ' Series and number are joined with a space. Example: series "AB" and number
                    ' "123" give "AB 123". A number alone gives " 123" with a leading space.
                    Dim SeriesINumber As String = String.Empty
                    Dim ExectiveDocumentsData As Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(dr.debt_executive_documents)
                    If ExectiveDocumentsData.DocSeries.Equals(String.Empty) = False Then
                        SeriesINumber = SeriesINumber + ExectiveDocumentsData.DocSeries
                    End If
                    If ExectiveDocumentsData.DocNumber.Equals(String.Empty) = False Then
                        SeriesINumber = SeriesINumber + " " + ExectiveDocumentsData.DocNumber
                    End If
                    SetRowValue(dr1, SeriesINumber)
                End If
            ElseIf dn.IndexOf("dateexecutive_doc" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_executive_documentsNull()) Then
                    Dim DateExectiveDoc As String = String.Empty
                    Dim ExectiveDocumentsData As Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(dr.debt_executive_documents)
                    If ExectiveDocumentsData.DocDate.Equals(String.Empty) = False Then
                        SetRowValue(dr1, ExectiveDocumentsData.DocDate + " г.")
                    End If
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("case_number" & tail) > -1 Then
                ' "collection_case_number" reads the case number from the court JSON. Other
                ' "case_number" fields read it from the debtor bankruptcy JSON.
                If dn.IndexOf("collection_case_number" & tail) > -1 Then
                    If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_courtNull()) Then
                        Dim courtData As Global.GARTARO.Domain.DebtorDebt.DebtCourtData = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtCourtData)(dr.debt_court)
                        If courtData.CaseNumber.Equals(String.Empty) = False Then
                            SetRowValue(dr1, courtData.CaseNumber)
                        End If
                    End If
                Else
                    If (dr IsNot Nothing) AndAlso (Not dr.Isdebtor_bankruptcyNull()) Then
                        Dim debtorBankruptcyData As Global.GARTARO.Domain.DebtorDebt.DebitorBankruptcyData = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebitorBankruptcyData)(dr.debtor_bankruptcy)
                        If debtorBankruptcyData.CaseNumber.Equals(String.Empty) = False Then
                            SetRowValue(dr1, debtorBankruptcyData.CaseNumber)
                        End If
                    End If
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("collection_case_court" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_courtNull()) Then
                    Dim courtData As Global.GARTARO.Domain.DebtorDebt.DebtCourtData = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtCourtData)(dr.debt_court)
                    If courtData.CourtTitle.Equals(String.Empty) = False Then
                        ' Writes the court title into column 5 directly, then replaces it with the
                        ' ablative form for "_tvor" or the genitive form for "_rod".
                        dr1(5) = courtData.CourtTitle
                    End If
                    If dn.IndexOf("collection_case_court_tvor" & tail) > -1 Then
                        If courtData.CourtTitle.Equals(String.Empty) = False Then
                            SetRowValue(dr1, Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(courtData.CourtTitle, OBVEVO.Domain.Declension.Padezh.Ablative))
                        End If
                    ElseIf dn.IndexOf("collection_case_court_rod" & tail) > -1 Then
                        If courtData.CourtTitle.Equals(String.Empty) = False Then
                            SetRowValue(dr1, Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(courtData.CourtTitle, OBVEVO.Domain.Declension.Padezh.Genitive))
                        End If
                    End If
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("date_of_action" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_courtNull()) Then
                    Dim courtData As Global.GARTARO.Domain.DebtorDebt.DebtCourtData = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtCourtData)(dr.debt_court)
                    If courtData.SendDate.Equals(String.Empty) = False Then
                        SetRowValue(dr1, (courtData.SendDate + " г."))
                    End If
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("fio_of_bailiff" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_executive_documentsNull()) Then
                    Dim executiveDocumentsData As Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(dr.debt_executive_documents)
                    If Not String.IsNullOrEmpty(executiveDocumentsData.NameOfTheBailiff) Then
                        SetRowValue(dr1, executiveDocumentsData.NameOfTheBailiff)

                    End If

                    ' These two checks do not include the suffix. The "_r_p" variant stores the
                    ' genitive form and "_d_p" the dative form, each overwriting the plain name
                    ' written just above.
                    Dim nominative As Boolean = dn.IndexOf("fio_of_bailiff_r_p") > -1
                    Dim dative As Boolean = dn.IndexOf("fio_of_bailiff_d_p") > -1

                    If nominative OrElse dative Then

                        Dim IСклоняемоеFIO As Slepov.Russian.Morpher.IСклоняемое = (New Склонятель()).Проанализировать(executiveDocumentsData.NameOfTheBailiff)
                        Dim IsFemaleNameFIO As Boolean = False
                        Dim ЯвляетсяФИ2 As Boolean = False

                        If (IСклоняемоеFIO IsNot Nothing) Then
                            ЯвляетсяФИ2 = IСклоняемоеFIO.ЯвляетсяФИО
                            IsFemaleNameFIO = IСклоняемоеFIO.РодЧисло <> 0
                        End If

                        If nominative Then
                            If (Not String.IsNullOrEmpty(executiveDocumentsData.NameOfTheBailiff)) Then
                                dr1(5) = Global.GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(executiveDocumentsData.NameOfTheBailiff, OBVEVO.Domain.Declension.Padezh.Genitive, IsFemaleNameFIO)

                            End If
                        ElseIf dative Then
                            If (Not String.IsNullOrEmpty(executiveDocumentsData.NameOfTheBailiff)) Then
                                dr1(5) = Global.GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(executiveDocumentsData.NameOfTheBailiff, OBVEVO.Domain.Declension.Padezh.Dative, IsFemaleNameFIO)
                            End If
                        End If

                    End If

                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("enforcement_proceedings_number" & tail) > -1 Then
                ' Enforcement proceedings number and start date are copied from the executive
                ' documents JSON when they are non-empty.
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_executive_documentsNull()) Then
                    Dim executiveDocumentsData As Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(dr.debt_executive_documents)
                    If (Not String.IsNullOrEmpty(executiveDocumentsData.NumberOfEnforcementProceedings)) Then
                        SetRowValue(dr1, executiveDocumentsData.NumberOfEnforcementProceedings)
                    End If
                End If
            ElseIf dn.Split(SepChar)(0) = "debitor" AndAlso dn.IndexOf("date_of_enforcement_proceedings" & tail) > -1 Then
                If (dr IsNot Nothing) AndAlso (Not dr.Isdebt_executive_documentsNull()) Then
                    Dim executiveDocumentsData As Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(dr.debt_executive_documents)
                    If (Not String.IsNullOrEmpty(executiveDocumentsData.DateOfInitiationOfEnforcementProceedings)) Then
                        SetRowValue(dr1, executiveDocumentsData.DateOfInitiationOfEnforcementProceedings + " г.")
                    End If
                End If
            ElseIf dn.IndexOf("contact.tax.code") >= 0 Then
                ' Tax-code field takes the selected contact's firstname column.
                SetRowValue(dr1, CType(ContactBO.GetById(CType(selectedId, Guid), Nothing, Nothing).Contact.Rows(0), ContactDS.ContactRow).firstname)

            ElseIf dn.IndexOf("defendant.violation_array") >= 0 Then
                ' Builds a tagged text block for the defendant. It holds the contact name in three
                ' cases, INN or an underscore blank, a female flag and a flag for no matching
                ' prosecution. If a prosecution is found it adds the control type, control dates,
                ' a controls_array from the change log and one item per violation.
                Dim s As New StringBuilder

                ' Picks the first prosecution that has exactly one control person and that person
                ' is the selected contact; pro is Nothing if none does.
                Dim pro As Global.GARTARO.Subsidiary.Data.ProsecutionFull = (New Global.GARTARO.Subsidiary.Data.BO.ProsecutionBO(DB.g_Connection, _ManProcId)).GetAllProsecutionsFull().FirstOrDefault(Function(p) (p.ControlPersons.Count = 1) AndAlso (p.ControlPersons(0).Contact.ContactId = CType(selectedId, Guid?)))

                Dim contactname As String = ContactBO.GetContactName(CType(selectedId, Guid), True, True)
                Dim contactname_rp As String = Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactname, OBVEVO.Domain.Declension.Padezh.Genitive)
                Dim contactname_vp As String = Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactname, OBVEVO.Domain.Declension.Padezh.Accusative)
                Dim contactname_tp As String = Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactname, OBVEVO.Domain.Declension.Padezh.Ablative)

                Dim contact As ContactDS.ContactRow = ContactBO.GetById(CType(selectedId, Guid), Nothing, Nothing).Contact(0)
                Dim contactinn As String = "____________"
                If (Not String.IsNullOrEmpty(contact.inn)) Then
                    contactinn = contact.inn
                End If
                Dim judgename As String = ManagerProcedureBO.GetCourtTitle(_ManagerID, _ProcedureID, _DeptorID, Nothing)
                Dim deptorname As String = DeptorBO.GetDeptorName(_DeptorID, Nothing, Nothing)
                s.AppendFormat("<contactname_rp>" & contactname_rp & "</contactname_rp>\r\n")
                s.AppendFormat("<contactname_vp>" & contactname_vp & "</contactname_vp>\r\n")
                s.AppendFormat("<contactname_tp>" & contactname_tp & "</contactname_tp>\r\n")
                s.AppendFormat("<contactinn>" & contactinn & "</contactinn>\r\n")

                ' The female flag is the negation of the contact's sex column.
                Dim is_female As Boolean = Not contact.sex
                s.AppendFormat("<is_female>" & is_female.ToString() & "</is_female>\r\n")

                Dim LastIsIgnoreFirst As Boolean = False
                Dim IsShowText As Boolean = False
                Dim isNotKDL As Boolean = pro Is Nothing
                s.AppendFormat("<isNotKDL>" & isNotKDL.ToString() & "</isNotKDL>\r\n")
                If pro IsNot Nothing Then
                    Dim control As Global.GARTARO.Subsidiary.Data.ControlPerson = pro.ControlPersons(0)
                    s.AppendFormat("<controltype>" & Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(control.ControlType, OBVEVO.Domain.Declension.Padezh.Ablative) & "</controltype>\r\n")

                    Dim start_control_date As String = "__.__.____ г."
                    ' The start date is always filled from the control record; the finish date
                    ' stays blank when it has no value.
                    start_control_date = control.StartControlDate.ToShortDateString() & " г. "
                    s.AppendFormat("<start_control_date>" & start_control_date & "</start_control_date>\r\n")

                    Dim finish_control_date As String = ""
                    If control.FinishControlDate.HasValue Then
                        finish_control_date = control.FinishControlDate.Value.ToShortDateString() & " г. "

                    End If
                    s.AppendFormat("<finish_control_date>" & finish_control_date & "</finish_control_date>\r\n")
                    Dim listChangeLog As List(Of Domain.ControlPerson.ControlPersonChangeLogInfo) = (New Global.GARTARO.Subsidiary.Data.BO.ControlPersonBO(DB.g_Connection, _ManProcId)).GetControlPersonControlsInfo(control.ControlChangeLog)
                    Dim xml As String = _PreparePropControlList(listChangeLog)
                    s.Append(xml)

                    ' A violation of TypeId 1 never shows text. The first violation of any other
                    ' type shows it, and later non-1 violations do not. Example: types 1, 3, 1, 2
                    ' give False, True, False, False.
                    For Each v As Global.GARTARO.Subsidiary.Data.Violation In pro.Violations
                        If v.TypeId = 1 Then
                            IsShowText = False

                        ElseIf v.TypeId <> 1 AndAlso LastIsIgnoreFirst Then
                            IsShowText = False

                        ElseIf v.TypeId <> 1 AndAlso LastIsIgnoreFirst = False Then
                            IsShowText = True
                        End If

                        If v.TypeId <> 1 Then
                            LastIsIgnoreFirst = True
                        End If

                        s.AppendFormat("<item>")
                        s.AppendFormat("<violation>" & v.TypeId.ToString() & "</violation>\r\n")
                        s.AppendFormat("<numberItem>" & v.NumberLine.ToString() & "</numberItem>\r\n")
                        s.AppendFormat("<isShowText>" & IsShowText.ToString() & "</isShowText>\r\n")
                        s.AppendFormat("<contactname>" & contactname & "</contactname>\r\n")
                        s.AppendFormat("<judgename>" & judgename & "</judgename>\r\n")
                        s.AppendFormat("<deptorname>" & deptorname & "</deptorname>\r\n")
                        s.AppendFormat("<contactname_rp>" & contactname_rp & "</contactname_rp>\r\n")
                        s.AppendFormat("<contactname_vp>" & contactname_vp & "</contactname_vp>\r\n")
                        s.AppendFormat("<contactname_tp>" & contactname_tp & "</contactname_tp>\r\n")
                        s.AppendFormat("<is_female>" & is_female.ToString() & "</is_female>\r\n")
                        s.AppendFormat("</item>\r\n")
                    Next
                End If

                Dim doc As New Xml.XmlDocument
                ' The whole tagged block is stored as the row value.
                dr1(5) = s.ToString()
            ElseIf dn.StartsWith("contact.bank.postal_address") Then
                Dim contactId As Guid = Guid.Empty
                Try
                    contactId = CType(selectedId, Guid)
                Catch exFormat As InvalidCastException
                    _log.Error("Ошибка при конвертации выбранного элемента к идентификатору контрагента, в параметре почтовый адрес банка.", exFormat)
                    SetNull(dr1)
                    Continue For
                End Try

                Dim cds As ContactDS = ContactBO.GetById(contactId, Nothing, Nothing)

                If cds.Contact.Any Then
                    Dim row As ContactDS.ContactRow = cds.Contact(0)
                    If row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
                        SetRowValue(dr1, ContactBO.GetContactPostAddressFromRow(row))
                    ElseIf Not row.IsfirstnameNull AndAlso row.type_id <> DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                        If Regex.IsMatch(row.firstname, "^\d{9}$") Then
                            SetRowValue(dr1, ContactBO.GetContactPostAddressFromRow(row))
                        Else
                            SetNull(dr1)
                        End If
                    Else
                        SetNull(dr1)
                    End If
                Else
                    SetNull(dr1)
                End If

            ElseIf (dn.Split(SepChar)(0) = type AndAlso dn.IndexOf("address" & tail) > -1) _
            OrElse (dn.Split(SepChar)(0) = "creditor" AndAlso type = "commcreditors" AndAlso dn.IndexOf("address" & tail) > -1) _
            OrElse (dn.Split(SepChar)(0) = "creditor" AndAlso type = "heirs" AndAlso dn.IndexOf("address" & tail) > -1) Then

                ' Address fields are resolved per type. With several selections the creditor
                ' types, debitor and commcreditors/heirs write the list placeholder, while
                ' "contact" always writes the address of the single selected item.
                Select Case type
                    Case "creditor", "allcreditor", "deptorcreditor"
                        If (selectedIds.Count > 1) Then
                            SetDefaultValueForListOfContacts(dr1)
                        ElseIf (selectedIds.Count = 1) Then
                            Try
                                ' An assembly representative's address takes precedence. Otherwise
                                ' the contact's postal address is used, falling back to its
                                ' general address when the postal one is empty.
                                Dim searchInAssRepresentative As AssemblyRepresentativeDS = AssemblyRepresentativeBO.GetByID(CType(selectedId, Guid))

                                If searchInAssRepresentative.AssemblyRepresentative.Count > 0 Then
                                    Dim rowRepr As AssemblyRepresentativeDS.AssemblyRepresentativeRow = searchInAssRepresentative.AssemblyRepresentative(0)

                                    If (rowRepr IsNot Nothing) AndAlso (Not rowRepr.IsaddressNull()) Then
                                        SetRowValue(dr1, rowRepr.address)
                                    Else
                                        SetNull(dr1)
                                    End If

                                Else
                                    ' если почтовый адрес пустой, берем адрес контакта
                                    Dim contactAddress As String = ContactBO.GetContactPostAddress(CType(selectedId, Guid))
                                    If contactAddress = String.Empty Then
                                        contactAddress = ContactBO.GetContactAddress(CType(selectedId, Guid))
                                    End If

                                    SetRowValue(dr1, contactAddress)

                                End If

                            Catch ex As Exception
                                SetDataError(ex)
                                Return
                            End Try

                        End If

                    Case "contact"
                        SetRowValue(dr1, ContactBO.GetContactAddress(CType(selectedId, Guid)))

                    Case "debitor"
                        If (selectedIds.Count > 1) Then
                            SetDefaultValueForListOfContacts(dr1)
                        ElseIf (selectedIds.Count = 1) Then
                            ' Reads the address from the first debt row. A missing row throws and
                            ' the handler then stops processing the remaining rows.
                            Dim debtDs As DeptorsDebtDS = DeptorDebtsBO.GetByID(CType(selectedId, Guid), Nothing)
                            Try
                                SetRowValue(dr1, debtDs.DeptorsDebt(0).DebitorAddress)

                            Catch ex As Exception
                                SetDataError(ex)
                                Return
                            End Try
                        End If
                    Case "commcreditors", "heirs"
                        If (selectedIds.Count > 1) Then
                            SetDefaultValueForListOfContacts(dr1)
                        ElseIf (selectedIds.Count = 1) Then
                            Try
                                ' Address comes from the first PrintMemberInfo of the selection.
                                Dim memberInfo As Domain.CreditorMeetings.Document.PrintMemberInfo = CType(selectedIds.Cast(Of Object)().ElementAtOrDefault(0), Domain.CreditorMeetings.Document.PrintMemberInfo)
                                SetRowValue(dr1, memberInfo.Address)

                            Catch ex As Exception
                                SetDataError(ex)
                                Return
                            End Try

                        End If
                End Select

            ElseIf dn.Split(SepChar)(0) = type AndAlso dn.IndexOf("bankprops" & tail) > -1 Then
                ' Bank details are filled only when the type is "contact"; other groups leave the
                ' row unchanged.
                Select Case type
                    Case "contact"
                        SetRowValue(dr1, ContactBO.GetContactBankProps(CType(selectedId, Guid)))
                End Select

            ElseIf dn.Split(SepChar)(0) = type AndAlso dn.IndexOf("demandedsum" & tail) > -1 Then
                ' One selection asks the generator for that creditor's demand amount. With no
                ' selections the row is left as it was.
                If selectedIds.Count = 1 Then
                    SetRowValue(dr1, _gen.GetCreditorDemand(CType(selectedId, Guid)))
                ElseIf selectedIds.Count > 1 Then
                    ' если не 1 результат - список
                    SetDefaultValueForListOfContacts(dr1)
                End If

            ElseIf dn.Split(SepChar)(0) = type AndAlso dn.IndexOf("sum" & tail) > -1 Then
                Select Case type
                    Case "debitor"
                        If (selectedIds.Count > 1) Then
                            SetDefaultValueForListOfContacts(dr1)
                        ElseIf (selectedIds.Count = 1) Then
                            Dim debtDs As DeptorsDebtDS = DeptorDebtsBO.GetByID(CType(selectedId, Guid), Nothing)
                            Try
                                Dim strSum As String = String.Empty
                                strSum += CStr(debtDs.DeptorsDebt(0).Summ)
                                SetRowValue(dr1, strSum)

                            Catch ex As Exception
                                SetDataError(ex)
                                Return
                            End Try
                        End If
                End Select


            ElseIf dn.Split(SepChar)(0) = type AndAlso (dn.IndexOf("demandstable" & tail) > -1 OrElse dn.IndexOf("addrlist" & tail) > -1) Then


                ' Every selected item is converted to a Guid, so non-Guid items throw.
                ' "demandstable" gets the generator's demands table and "addrlist" gets the joined
                ' names. An empty selection gives "-".
                If selectedIds.Count > 0 Then
                    'преобразовать в массив 
                    Dim arIds(selectedIds.Count - 1) As Guid
                    Dim i As Integer = 0
                    For Each item As Object In selectedIds
                        Dim idLocal As Guid
                        idLocal = CType(item, Guid)
                        arIds(i) = idLocal
                        i += 1
                    Next

                    If Not dn.IndexOf("demandstable" & tail) <= -1 Then
                        SetRowValue(dr1, _gen.GetCreditorDemandsTable(arIds))
                    End If

                    If Not dn.IndexOf("addrlist" & tail) <= -1 Then
                        SetRowValue(dr1, GetAddressForListOfContacts(arIds))
                    End If

                Else
                    SetNull(dr1)
                End If
            ElseIf dn.Split(SepChar)(0) = type AndAlso (dn.IndexOf("demandstable" & tail) > -1 OrElse dn.IndexOf("addrlist" & tail) > -1) Then

                If selectedIds.Count > 0 Then
                    'преобразовать в массив 
                    Dim arIds(selectedIds.Count - 1) As Guid
                    Dim i As Integer = 0
                    For Each item As Object In selectedIds
                        Dim idLocal As Guid
                        idLocal = CType(item, Guid)
                        arIds(i) = idLocal
                        i += 1
                    Next

                    If Not dn.IndexOf("demandstable" & tail) <= -1 Then
                        SetRowValue(dr1, _gen.GetCreditorDemandsTable(arIds))
                    End If

                    If Not dn.IndexOf("addrlist" & tail) <= -1 Then
                        SetRowValue(dr1, GetAddressForListOfContacts(arIds))
                    End If

                Else
                    SetNull(dr1)
                End If
            ElseIf dn = "contact.email" Then


                ' Writes the contact's e-mail or "-" when it is blank. If the contact is not found
                ' the row is left unchanged.
                Dim cds As ContactDS = ContactBO.GetById(CType(selectedId, Guid), Nothing, Nothing)
                If cds.Contact.Any Then
                    Dim row As ContactDS.ContactRow = cds.Contact(0)
                    If Not row.IsemailNull AndAlso Not String.IsNullOrEmpty(row.email) Then

                        SetRowValue(dr1, row.email)
                    Else
                        SetNull(dr1)
                    End If
                End If
            End If
        Next

        ' Creditor-like selections are recorded in arCIds with the edited row's index.
        If type = "creditor" OrElse type = "allcreditor" OrElse type = "deptorcreditor" Then
            If selectedIds.Count > 0 Then
                SetListOfCreditors(selectedIds, rowID)
            End If
        End If

        ' Debitor ids replace arDIds. The row number is reset to -1 and then set to rowID inside
        ' the loop, which runs at least once because of the count check.
        If type = "debitor" AndAlso selectedIds.Count > 0 Then
            _context.arDIds.Clear()
            _context.deptorRowNumber = -1
            For Each item As Object In selectedIds
                _context.arDIds.Add(item)
                _context.deptorRowNumber = rowID
            Next
        End If

        ' Member-info objects replace arCCIds; they are cast, so any other item type throws.
        If (type = "commcreditors" Or type = "heirs") AndAlso selectedIds.Count > 0 Then
            _context.arCCIds.Clear()
            _context.creditorRowNumber = -1
            For Each item As Object In selectedIds
                _context.arCCIds.Add(CType(item, Domain.CreditorMeetings.Document.PrintMemberInfo))
                _context.creditorRowNumber = rowID
            Next

        End If

        ' For every other type the single selected id is appended to arClericalWork, which is not
        ' cleared here, so repeated selections add up.
        If type <> "commcreditors" AndAlso type <> "heirs" Then
            _context.arClericalWork.Add(CType(selectedId, Guid))
        End If
    End Sub
    ''' <summary>
    ''' Produces a controls_array element with one item per change-log entry. Dates are formatted
    ''' dd.MM.yyyy, a missing finish date becomes an empty element, and the control type name is
    ''' lower-cased or empty.
    ''' </summary>
    Private Function _PreparePropControlList(listChangeLog As List(Of Domain.ControlPerson.ControlPersonChangeLogInfo)) As String
        Dim builder As StringBuilder = New StringBuilder
        builder.Append("<controls_array>")
        For Each control As Domain.ControlPerson.ControlPersonChangeLogInfo In listChangeLog
            builder.Append("<item>")
            builder.AppendFormat("<start_control_date>{0}</start_control_date>", control.StartControlDate.ToString("dd.MM.yyyy"))
            If control.FinishControlDate.HasValue Then
                builder.AppendFormat("<finish_control_date>{0}</finish_control_date>", control.FinishControlDate.Value.ToString("dd.MM.yyyy"))
            Else
                builder.Append("<finish_control_date></finish_control_date>")
            End If

            Dim controlTypeNameTP As String = String.Empty
            If Not String.IsNullOrEmpty(control.ControlTypeNameTP) Then
                controlTypeNameTP = control.ControlTypeNameTP.ToLower()
            End If
            builder.AppendFormat("<controltype>{0}</controltype>", controlTypeNameTP)

            builder.Append("</item>")
        Next
        builder.Append("</controls_array>")

        Return builder.ToString()
    End Function
    ''' <summary>
    ''' Fills account-related rows from the chosen account. The group is the first segment of the
    ''' edited row's lower-cased name, and every Props row with that group as any segment is
    ''' targeted. With no account row, all targets get defaults. Otherwise the edited cell gets the
    ''' account number and each target is filled by its second segment.
    ''' </summary>
    Private Sub SetAccount(ByVal selectedId As Object)
        Dim checkData As String = DataName.ToLower()
        Dim checkDataList As String() = checkData.Split(New Char() {"."c})
        checkData = checkDataList(0)
        Dim ds As DeptorAccountDS = DeptorAccountBO.GetById(CType(selectedId, Guid), Nothing)
        ' Lazy query: it is re-evaluated on each enumeration, including after being narrowed
        ' below.
        Dim query As IEnumerable(Of InternalDS.PropsRow) = _context.paramCache.Props.Where(Function(p) Enumerable.Contains(p.dataname.Split(New Char() {"."c}), checkData))

        ' An empty result comes from a choice with no matching account, so every related row gets
        ' its blank placeholder.
        If Not ds.DeptorAccount.Any() Then
            ' значит возможно, что мы выбрали пункт "не выбрано"
            ' заполняем строки дефолтной надписью
            SetDefaultValue(query)

        Else
            Dim dr As DeptorAccountDS.DeptorAccountRow = ds.DeptorAccount.FirstOrDefault()
            Dim contact As ContactDS.ContactRow = Nothing

            ' Writes the grid cell of the edited row, not a Props row.
            SetText(dr.account)

            ' The bank contact is loaded only when the account links to one; contact stays Nothing
            ' otherwise.
            If Not dr.Isaccount_contact_idNull Then
                contact = ContactBO.GetById(dr.account_contact_id, Nothing, Nothing).Contact.FirstOrDefault()
            End If


            ' Without a bank contact, the contact-based rows get defaults and the loop is limited
            ' to the account, bank and closedate rows, which read only the account record.
            If contact Is Nothing Then
                SetDefaultValue(query.Where(Function(p) Not p.dataname.EndsWith("account") AndAlso Not p.dataname.EndsWith("bank") AndAlso Not p.dataname.EndsWith("closedate")))
                ' берем только те строки, в которых dataname оканчивается на "account", "bank" или "closedate"
                query = query.Where(Function(p) p.dataname.EndsWith("account") OrElse p.dataname.EndsWith("bank") OrElse p.dataname.EndsWith("closedate"))
            End If


            Dim dr1 As InternalDS.PropsRow
            For Each dr1 In query
                Dim dn As String = GetDataName(dr1)
                Dim dnSplit As String() = dn.Split(New Char() {"."c})

                ' A row without a second segment is skipped.
                If (Not dn.Contains(".")) OrElse (dnSplit.Length < 2) Then Continue For

                ' Maps the second segment to a source column. Example: "account.bik" takes the
                ' contact's firstname and "account.ks" its middlename; the address variants differ
                ' only in the AddressForm used.
                Select Case dnSplit(1)

                    ' если поле "счет"
                    Case "account"
                        SetRowValue(dr1, dr.account)

                    ' Если поле - банк
                    Case "bank"
                        SetRowValue(dr1, dr.bank_fullname)

                    ' Если поле - почтовый адрес
                    Case "address"
                        SetRowValue(dr1, StringUtils.Address(contact.post_index, contact.region1, contact.city, contact.a_address, StringUtils.AddressForm.Почтовый))

                    Case "bik"
                        SetRowValue(dr1, contact.firstname)
                    Case "ks"
                        SetRowValue(dr1, contact.middlename)
                    Case "reg_index"
                        SetRowValue(dr1, contact.post_index)
                    Case "reg_region"
                        SetRowValue(dr1, contact.region1)
                    Case "reg_city"
                        SetRowValue(dr1, contact.city)
                    Case "reg_address"
                        SetRowValue(dr1, contact.a_address)

                    Case "full_address"
                        Dim rpok As String = StringUtils.Address(contact.post_index, contact.region1, contact.city, contact.a_address, StringUtils.AddressForm.Почтовый)
                        SetRowValue(dr1, rpok)

                    Case "full_address_new"
                        Dim rpok As String = StringUtils.Address(contact.post_index, contact.region1, contact.city, contact.a_address, StringUtils.AddressForm.Строка_текст)
                        SetRowValue(dr1, rpok)

                    Case "closedate"
                        ' A missing close date is written as the long-format minimum date.
                        SetRowValue(dr1, If(dr.Isclose_dateNull(), Util.GetDate(Util.MinDate, Util.DateFormat.LongDate), Util.GetDate(dr.close_date, Util.DateFormat.LongDate)))

                    Case "bankinn"
                        SetRowValue(dr1, contact.inn)

                    Case "bankkpp"
                        SetRowValue(dr1, contact.kpp)

                    Case "ogrn"
                        SetRowValue(dr1, contact.ogrn)
                End Select
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes the worker's name into "workers" rows for a single selection, or the list placeholder
    ''' otherwise, and sets column 7 to False. arWIds is then replaced by the selected ids, each
    ''' cast to Guid.
    ''' </summary>
    Private Sub ProcessWorkerList(ByVal selectedId As Object, ByVal selectedIds As ICollection, ByRef Props As InternalDS.PropsDataTable, ByVal rowID As Integer, ByVal type As String)
        Dim dr1 As DataRow
        For Each dr1 In Props.Rows
            If GetDataName(dr1) = "workers" Then
                If selectedIds.Count = 1 Then
                    SetRowValue(dr1, WorkerBO.GetWorkerName(CType(selectedId, Guid)))
                Else
                    SetDefaultValueForListOfContacts(dr1)
                End If
                dr1(7) = False
            End If
        Next

        _context.arWIds.Clear()
        For Each item As Object In selectedIds
            _context.arWIds.Add(CType(item, Guid))
        Next
    End Sub
    ''' <summary>
    ''' Works on grid cells, not Props rows. For every PRECONSTRUCTED row in the DEPTORBANK group, a
    ''' bare name gets the bank's full name. A sub-field gets the bank contact's parameter named by
    ''' the upper-cased second segment. An empty parameter is written as one space.
    ''' </summary>
    Private Sub SetDeptorBank(ByVal selectedId As Object)
        Dim accountDs As DeptorAccountDS = DeptorAccountBO.GetById(CType(selectedId, Guid), Nothing)
        If accountDs.DeptorAccount.Count > 0 Then
            ' Iterates up to the row count of the DataView bound to the grid, using the same index
            ' into DataRows.
            For i As Integer = 0 To CType(_grid.DataSource, DataView).Count - 1
                Dim rowSource As String = CStr(_grid.DataRows(i).Cells("datasource").Value).ToUpper()
                Dim rowName As String = CStr(_grid.DataRows(i).Cells("dataname").Value).ToUpper()
                If rowSource = "PRECONSTRUCTED" AndAlso rowName.Split(SepChar)(0) = "DEPTORBANK" Then
                    If rowName.Split(SepChar).Length = 1 Then
                        _grid.DataRows(i).Cells("value").Value = accountDs.DeptorAccount(0).bank_fullname
                    Else
                        Dim paramValue As String = ContactBO.GetContactParam(accountDs.DeptorAccount(0).account_contact_id, rowName.Split(SepChar)(1))
                        If paramValue = String.Empty Then
                            paramValue = " "
                        End If
                        _grid.DataRows(i).Cells("value").Value = paramValue
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Like ProcessWorkerList, for "itemgroup" rows. A single selection writes the group name only
    ''' if the group exists, then arIGIds is replaced by the selected ids.
    ''' </summary>
    Private Sub ProcessItemGroupList(ByVal selectedId As Object, ByVal selectedIds As ICollection, ByRef Props As InternalDS.PropsDataTable, ByVal rowID As Integer, ByVal type As String)
        Dim dr1 As DataRow
        Dim groupDs As ItemGroupDS
        For Each dr1 In Props.Rows
            If GetDataName(dr1) = "itemgroup" Then
                If selectedIds.Count = 1 Then
                    groupDs = ItemGroupBO.GetById(CType(selectedId, Guid))
                    If groupDs.ItemGroup.Count > 0 Then
                        SetRowValue(dr1, groupDs.ItemGroup(0).name)
                    End If
                Else
                    SetDefaultValueForListOfContacts(dr1)
                End If
                dr1(7) = False
            End If
        Next

        _context.arIGIds.Clear()
        For Each item As Object In selectedIds
            _context.arIGIds.Add(CType(item, Guid))
        Next
    End Sub
    Private Sub ProcessAssembly(ByVal selectedId As Object, ByVal selectedIds As ICollection, ByRef Props As InternalDS.PropsDataTable, ByVal rowID As Integer, ByVal type As String)
        ' Finds the Props row of the "creditor" group that matches the edited row's name and
        ' numeric suffix. Several selections give the list placeholder. One selection gives the
        ' participant's name from the current assembly for this document group, or the contact's
        ' full name as a fallback.
        Dim propRow As InternalDS.PropsRow = PropsBO.FindPropsRowWithIntTail(Props, CStr(_grid.DataRows(rowID).Cells("dataname").Value), "creditor", type)
        If propRow IsNot Nothing Then
            If selectedIds.Count > 1 Then
                propRow.value = "список"
            ElseIf selectedIds.Count = 1 Then
                Dim meetingType As AssemblyType = DocumentBO.GetAssemblyTypeByDocumentGroup(_gen.DocumentID)
                Dim assemblyRow As AssemblyDS.AssemblyRow = AssemblyBO.GetCurrentAssembly(_ManProcId, meetingType)
                Dim found As Boolean = False
                If assemblyRow IsNot Nothing Then
                    Dim adapter As New Global.OBVEVO.Model.Assembly.AssemblyAdapter(assemblyRow.assembly_id)
                    ' The selected id is compared with each participant's repr_id, and the first
                    ' match wins.
                    For Each repr As AssemblyRepresentativeDS.AssemblyRepresentativeRow In adapter.Участники.AssemblyRepresentative
                        If CType(selectedId, Guid) = repr.repr_id Then
                            propRow.value = repr.name
                            found = True
                            Exit For
                        End If
                    Next
                End If

                If Not found Then
                    Dim contactDs As ContactDS = ContactBO.GetById(CType(selectedId, Guid), Nothing, Nothing)
                    If contactDs.Contact.Count > 0 Then
                        propRow.value = contactDs.Contact(0).ContactFullName
                    End If
                End If
            End If
            ' cdata is cleared whenever the row is found, whatever the selection count.
            propRow.cdata = False
        End If

        ' arUSIds and the assembly row number are refreshed even when no Props row matched.
        _context.arUSIds.Clear()
        _context.uchsobrRowNumber = rowID
        For Each item As Object In selectedIds
            _context.arUSIds.Add(item)
        Next
    End Sub
    ''' <summary>
    ''' For agendas the selected item is an integer position, not an id. It indexes the agenda items
    ''' of the current assembly filtered for this document. Several selections write the list
    ''' placeholder into each agenda field, and one selection writes that item's title, number,
    ''' result, bulletin name or variants.
    ''' </summary>
    Private Sub ProcessAgendaList(ByVal selectedId As Object, ByVal selectedIds As ICollection, ByRef Props As InternalDS.PropsDataTable, ByVal rowID As Integer, ByVal type As String)
        Dim meetingType As AssemblyType = DocumentBO.GetAssemblyTypeByDocumentGroup(_gen.DocumentID)
        Dim assemblyId As Guid = AssemblyBO.GetCurrentAssemblyID(_ManProcId, meetingType)
        Dim agenda As AssemblyBO.AgendaItem() = New Global.OBVEVO.Model.Assembly.AssemblyDocService().GetAgendaArray(assemblyId, False)
        ' The document id is resolved by the user document's name. If it is not found nothing is
        ' written.
        Dim documentDs As DocumentDS = DocumentBO.GetByName(CType(_gen.UserDocument, DocumentMetaInfo).Name)
        Dim documentId As Guid = Guid.Empty
        If documentDs.Document.Count > 0 Then
            documentId = documentDs.Document(0).document_id
        End If

        If Not documentId = Guid.Empty AndAlso agenda IsNot Nothing Then
            Dim agendaList As ArrayList = DBCommon.GetListAgendaByDocID(agenda, documentId)
            ' An index at or beyond the filtered list length skips both the writes and the arAIIds
            ' refresh.
            If Not selectedId >= agendaList.Count Then
                Dim agendaItem As AssemblyBO.AgendaItem = CType(agendaList(CInt(selectedId)), AssemblyBO.AgendaItem)
                Dim dr1 As DataRow
                For Each dr1 In Props.Rows
                    If selectedIds.Count > 1 OrElse agendaItem IsNot Nothing Then
                        Dim dn As String = GetDataName(dr1)
                        If dn = "agenda.name" Then
                            SetRowValue(dr1, IIf(selectedIds.Count > 1, "список", agendaItem.Title))
                        End If
                        If dn = "agenda.number" Then
                            SetRowValue(dr1, IIf(selectedIds.Count > 1, "список", agendaItem.Number))
                        End If
                        If dn = "agenda.result" Then
                            SetRowValue(dr1, IIf(selectedIds.Count > 1, "список", agendaItem.Result))
                        End If
                        If dn = "agenda.type" Then
                            SetRowValue(dr1, IIf(selectedIds.Count > 1, "список", DBCommon.BulletinName(agendaItem.BulletinType, agendaItem.IdBulletinUser)))
                        End If
                        If dn = "agenda.table_variants" Then
                            SetRowValue(dr1, IIf(selectedIds.Count > 1, "список", agendaItem.Variants))
                        End If
                    End If
                Next

                _context.arAIIds.Clear()
                For Each item As Object In selectedIds
                    _context.arAIIds.Add(item)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each selected addressee is an object array holding the name at index 0 and the address at
    ''' index 1. A single selection writes the matching part, or "-" when it is empty, and several
    ''' give the list placeholder. arAIds is then replaced by the selection.
    ''' </summary>
    Private Sub ProcessAddresseeList(ByVal selectedId As Object, ByVal selectedIds As ICollection, ByRef Props As InternalDS.PropsDataTable, ByVal rowID As Integer, ByVal type As String)
        Dim dr1 As DataRow
        Dim dn As String
        For Each dr1 In Props.Rows
            dn = GetDataName(dr1)
            If dn = "notify_list.name" Then
                If selectedIds.Count = 1 Then
                    Dim nameValues As Object() = CType(selectedId, Object())
                    If CStr(nameValues(0)) <> String.Empty Then
                        SetRowValue(dr1, CStr(nameValues(0)))
                    Else
                        SetNull(dr1)
                    End If
                Else
                    SetDefaultValueForListOfContacts(dr1)
                End If
            ElseIf dn = "notify_list.address" Then
                If selectedIds.Count = 1 Then
                    Dim addressValues As Object() = CType(selectedId, Object())
                    If CStr(addressValues(1)) <> String.Empty Then
                        SetRowValue(dr1, CStr(addressValues(1)))
                    Else
                        SetNull(dr1)
                    End If
                Else
                    SetDefaultValueForListOfContacts(dr1)
                End If
            End If
        Next

        _context.arAIds.Clear()
        For Each item As Object In selectedIds
            _context.arAIds.Add(item)
        Next
    End Sub
    ''' <summary>
    ''' Writes the chosen result's text into every PRECONSTRUCTED PROCEDURERESULT grid cell and
    ''' recomputes the fee formula after each one.
    ''' </summary>
    Private Sub SetProcedureResult(ByVal selectedId As Object)
        For i As Integer = 0 To CType(_grid.DataSource, DataView).Count - 1
            Dim rowSource As String = CStr(_grid.DataRows(i).Cells("datasource").Value).ToUpper()
            Dim rowName As String = CStr(_grid.DataRows(i).Cells("dataname").Value).ToUpper()
            If rowSource = "PRECONSTRUCTED" AndAlso rowName.Split(SepChar)(0) = "PROCEDURERESULT" Then
                _grid.DataRows(i).Cells("value").Value = selectedId.ToString()
                SetProcedureResultInfo()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Replaces arCIds with the selection. The row number ends as rowID unless the selection is
    ''' empty, in which case it stays -1.
    ''' </summary>
    Private Sub SetListOfCreditors(ByVal selectedIds As ICollection, ByVal rowID As Integer)
        _context.arCIds.Clear()
        _context.creditorRowNumber = -1
        For Each item As Object In selectedIds
            _context.arCIds.Add(item)
            _context.creditorRowNumber = rowID
        Next
    End Sub
    ''' <summary>
    ''' Runs only if the edited cell holds a long-format date. The parsed date is passed to the
    ''' generator to rebuild the item list table, the sold-items value and the queue table rows.
    ''' </summary>
    Private Sub SetReportPropsRow(ByRef Props As InternalDS.PropsDataTable)
        Dim rptdate As String = GetData()

        If (Util.IsDateString(rptdate, Util.DateFormat.LongDate)) Then
            Dim rptDateAsDate As DateTime = Util.ParseDate(rptdate, Util.DateFormat.LongDate)
            Dim dr1 As DataRow
            For Each dr1 In Props.Rows
                Dim dn As String = GetDataName(dr1)
                Select Case dn
                    Case "itemlist.table"
                        SetRowValue(dr1, _gen.GetItemListTable(rptDateAsDate))
                    Case "itemlist.sold"
                        SetRowValue(dr1, _gen.GetItemListSold(rptDateAsDate))
                    Case "queue.table"
                        SetRowValue(dr1, _gen.GetQueueTable(rptDateAsDate))
                End Select
            Next
        End If

    End Sub
    ''' <summary>
    ''' Расчет параметров процедуры в плагине конкурса
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetFeeInfo()
        ' The two demand amounts are parsed from currency text, and a missing row or a parse
        ' failure counts as 0. Example: sumcontentdemand "abc" with sumincldemand missing passes 0
        ' and 0. The result is the fee formula XML for a fixed procedure type, stored in the
        ' "feeformula" row.
        Dim prop As InternalDS.PropsRow = PropsBO.FindPropsRow(_context.paramCache.Props, "sumcontentdemand")
        Dim DemandFromCreditor As Double = 0
        If Not prop Is Nothing Then

            Try
                DemandFromCreditor = Convert.ToDouble(StringUtil.ParseCurrency(prop.value))

            Catch
                DemandFromCreditor = 0
            End Try

        End If

        prop = PropsBO.FindPropsRow(_context.paramCache.Props, "sumincldemand")
        Dim IncludedDemand As Double = 0
        If Not prop Is Nothing Then

            Try
                IncludedDemand = Convert.ToDouble(StringUtil.ParseCurrency(prop.value))
            Catch
                IncludedDemand = 0
            End Try

        End If

        prop = PropsBO.FindPropsRow(_context.paramCache.Props, "feeformula")
        prop.value = ManagerFeeN.Instance.GetManagerFeeFormulaXml(New ManagerFeeN.Input(DemandFromCreditor, _
                                                                                    DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), _
                                                                                    IncludedDemand))


    End Sub

    Private Sub SetProcedureResultInfo()
        ' Uses the first procedure row of the current manager, procedure and debtor. For
        ' ExternalManagementNew the base amount comes from "deptorbalanceprice", otherwise from
        ' "increaseasset", and unreadable text counts as 0.
        Dim row As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetById(_ManagerID, _ProcedureID, _DeptorID).ManagerProcedure(0)

        Dim Props As InternalDS.PropsRow = PropsBO.FindPropsRow(_context.paramCache.Props, IIf(row.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew), "deptorbalanceprice", "increaseasset"))
        Dim pr As VUProcedureResult
        Dim IncludedDemand As Double = 0
        If Not Props Is Nothing Then
            Try
                IncludedDemand = Convert.ToDouble(StringUtil.ParseCurrency(Props.value))
            Catch
                IncludedDemand = 0
            End Try
        End If

        ' Only PropertyRealization converts the "procedureresult" text to the enum by its
        ' description; other procedures pass pr at its default value.
        If (row.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
            Props = PropsBO.FindPropsRow(_context.paramCache.Props, "procedureresult")
            If Not Props Is Nothing Then
                pr = CType(DataMap.CodeAndDescriptionAttribute.GetValueByDescription(GetType(VUProcedureResult), Props.value), VUProcedureResult)
            End If
        End If

        Props = PropsBO.FindPropsRow(_context.paramCache.Props, "feeformula")
        ' The recomputed formula XML replaces the "feeformula" row value.
        Props.value = ManagerFeeN.Instance.GetManagerFeeFormulaXml(New ManagerFeeN.Input(IncludedDemand, row.procedure_id, pr, row))

    End Sub
    ''' <summary>
    ''' Joins the names of the given contacts, separated by two HTML line breaks with none after the
    ''' last. Example: three ids give "A&lt;br/&gt;&lt;br/&gt;B&lt;br/&gt;&lt;br/&gt;C".
    ''' </summary>
    Private Shared Function GetAddressForListOfContacts(ByVal selectedIds As Guid()) As String
        Dim builder As New StringBuilder
        For Each _id As Guid In selectedIds
            builder.Append(ContactBO.GetContactName(_id, False, False))
            If Array.IndexOf(selectedIds, _id) < selectedIds.Length - 1 Then
                builder.Append("<br/><br/>")
            End If
        Next
        Return builder.ToString()

    End Function
    ''' <summary>
    ''' Column 2 holds the data name. Lower-casing it lets every comparison in this class use
    ''' lower-case literals.
    ''' </summary>
    Private Function GetDataName(ByVal row As DataRow) As String
        Return row(2).ToString().ToLower()
    End Function
    Private Sub SetDefaultValue(ByVal items As IEnumerable(Of DataRow))
        For Each item As DataRow In items
            SetProcessDefaultValue(item)
        Next
    End Sub
    ''' <summary>
    ''' Blank placeholder chosen by the second segment: "-" for account, bank and address fields,
    ''' the blank date template for closedate, an empty string for bankinn, bankkpp and ogrn. Names
    ''' without a second segment and other fields are left alone.
    ''' </summary>
    Private Sub SetProcessDefaultValue(ByVal row As DataRow)

        Dim dn As String = GetDataName(row)
        Dim dnSplit As String() = dn.Split(New Char() {"."c})

        If (Not dn.Contains(".")) OrElse (dnSplit.Length < 2) Then Return

        Select Case dnSplit(1)
            Case "account", "bank", "address", "bik", "ks", "reg_index", "reg_region", "reg_city", "reg_address", "full_address", "full_address_new"
                SetNull(row)
            Case "closedate"
                SetEmptyDateRow(row)
            Case "bankinn", "bankkpp", "ogrn"
                SetEmptyRow(row)

        End Select

    End Sub

    ''' <summary>
    ''' All Props writes go through column 5; unlike SetText this does not touch the grid.
    ''' </summary>
    Private Sub SetRowValue(ByVal row As DataRow, ByVal value As Object)
        row(5) = value
    End Sub
    ''' <summary>
    ''' Placeholder used wherever more than one item was selected.
    ''' </summary>
    Private Sub SetDefaultValueForListOfContacts(ByVal row As DataRow)
        SetRowValue(row, "список")
    End Sub
    ''' <summary>
    ''' Placeholder for a value that is absent.
    ''' </summary>
    Private Sub SetNull(ByVal row As DataRow)
        SetRowValue(row, "-")
    End Sub
    Private Sub SetEmptyRow(ByVal row As DataRow)
        SetRowValue(row, "")

    End Sub
    ''' <summary>
    ''' Blank date template with spaces for day, month and year.
    ''' </summary>
    Private Sub SetEmptyDateRow(ByVal row As DataRow)
        SetRowValue(row, "«___» ______________ ______ г.")

    End Sub

    ''' <summary>
    ''' Writes the "value" cell of the edited grid row.
    ''' </summary>
    Private Sub SetText(ByVal result As String)
        _grid.DataRows(m_RowNumber).Cells("value").Value = result

    End Sub
    ''' <summary>
    ''' Reads the edited row's value; SetReportPropsRow depends on it holding the date that SetData
    ''' just wrote.
    ''' </summary>
    Private Function GetData() As String
        Return CStr(_grid.DataRows(m_RowNumber).Cells("value").Value)

    End Function
    ''' <summary>
    ''' Returned as Object; callers cast it to Guid, so a cell that is not a Guid throws inside
    ''' SetData's Try.
    ''' </summary>
    Private Function GetDocumentId() As Object
        Return _grid.DataRows(m_RowNumber).Cells("document_id").Value

    End Function

    ''' <summary>
    ''' Logged at error level with the row's source and name as prefix. The message box is
    ''' suppressed while testing.
    ''' </summary>
    Private Sub SetDataWarning(ByVal msg As String)
        _log.ErrorFormat("{0}.{1} {2}", Me.DataSource, Me.DataName, msg)
        If Not IsUnderTesting Then
            Alert.Warning(Nothing, msg)
        End If
    End Sub

    ''' <summary>
    ''' The exception is always logged; the error box appears only outside testing.
    ''' </summary>
    Private Sub SetDataError(ByVal ex As Exception)
        _log.Error(ex)
        If Not IsUnderTesting Then
            Alert.ShowErrorBox(ex, Nothing)
        End If
    End Sub
#End Region

#End Region
End Class
