' Supplies the contact grid with its data table, filter spec and predefined filters. DS_Contact
' loads contacts once through ContactBO.GetByFilter, using the first current filter and the
' procedure and debtor IDs from AMAState, and caches them until ClearDataSource drops the cache. A
' RowChanged handler builds each row's fulladdress as rows are loaded or edited. Each read of
' DataSource also fills the deptor columns, but only when one of them is visible.
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.Data.FO
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.USettings
Imports GARTARO.Filters.Core
Namespace ManagerProcedureForms
    Public Class ContactDataSource : Inherits GridViewState


        ''' <summary>
        ''' Passed unchanged as the last argument of ContactBO.GetByFilter.
        ''' </summary>
        Private ReadOnly pIsManagerProcedureListDataTable As Boolean
        Sub New(ByVal AView As OBVEVO.UIBase.IView, ManagerProcedureListDataTable As Boolean)
            MyBase.New(AView)
            pIsManagerProcedureListDataTable = ManagerProcedureListDataTable
        End Sub

        ''' <summary>
        ''' Deptor info is rebuilt on every read while the columns are visible, so
        ''' DeptorContactsBO.GetAll runs each time.
        ''' </summary>
        Overrides ReadOnly Property DataSource As System.Data.DataTable
            Get
                If Me.IsVisibleDeptorProps Then
                    AddDeptorInfo(Me.DS_Contact)
                End If

                Return Me.DS_Contact.Contact
            End Get
        End Property

        Private Sub AddDeptorInfo(contactData As ContactDS)
            Dim _boDeptorContacts = DeptorContactsBO.GetAll

            ' Groups deptor rows by contact_id so each contact needs one dictionary lookup instead
            ' of a scan.
            Dim deptorsContactDict = New Dictionary(Of Guid, List(Of System.Data.DataRow))
            For Each row In _boDeptorContacts.DeptorContacts
                If Not deptorsContactDict.ContainsKey(row.contact_id) Then
                    deptorsContactDict.Add(row.contact_id, New List(Of System.Data.DataRow))
                End If
                deptorsContactDict.Item(row.contact_id).Add(row)
            Next
            For Each _contact As ContactDS.ContactRow In contactData.Contact
                If deptorsContactDict.ContainsKey(_contact.contact_id) Then
                    Dim deptorauditRows As List(Of System.Data.DataRow) = deptorsContactDict.Item(_contact.contact_id)
                    ' Cleared first so repeated DataSource reads rebuild the names rather than
                    ' append to them.
                    _contact.deptorname = String.Empty
                    _contact.deptorfullname = String.Empty
                    Dim i = 1
                    For Each rowAudit As DeptorContactsDS.DeptorContactsRow In deptorauditRows
                        ' The separator follows every row except the last; with three rows, the
                        ' first two values get "; " and the third gets none. A row whose name is
                        ' null adds neither its value nor its separator.
                        Dim addStr As String = IIf(i < deptorauditRows.Count, "; ", String.Empty)
                        If Not rowAudit.Isd_nameNull Then
                            _contact.deptorname &= rowAudit.d_name & addStr
                        End If
                        If Not rowAudit.Isd_fullnameNull Then
                            _contact.deptorfullname &= rowAudit.d_fullname & addStr
                        End If
                        i += 1
                    Next
                    ' attach is True only for contacts with at least one deptor row; all others
                    ' are set False.
                    _contact.attach = True
                Else
                    _contact.attach = False
                End If
            Next
        End Sub

        Private ReadOnly Property IsVisibleDeptorProps() As Boolean
            Get
                If CurrentGridSettings IsNot Nothing AndAlso CurrentGridSettings.Columns IsNot Nothing Then
                    ' Checks the columns named "attach", "deptorname" and "deptorfullname"; the
                    ' result is True if any of them exists and is visible.
                    Dim deptorNameColumn As ColumnSettings = CurrentGridSettings.Columns.Cast(Of ColumnSettings).FirstOrDefault(Function(col) col.Name = "attach")
                    Dim deptorFullNameColumn As ColumnSettings = CurrentGridSettings.Columns.Cast(Of ColumnSettings).FirstOrDefault(Function(col) col.Name = "deptorname")
                    Dim dispFullNameColumn As ColumnSettings = CurrentGridSettings.Columns.Cast(Of ColumnSettings).FirstOrDefault(Function(col) col.Name = "deptorfullname")

                    Return If((deptorNameColumn IsNot Nothing AndAlso deptorNameColumn.Visible) OrElse (deptorFullNameColumn IsNot Nothing AndAlso deptorFullNameColumn.Visible) OrElse (dispFullNameColumn IsNot Nothing AndAlso dispFullNameColumn.Visible), True, False)
                Else
                    Return False
                End If
            End Get
        End Property

        Private myDS_Contact As ContactDS
        Public Property DS_Contact() As ContactDS
            Get
                CheckFirstLoading()
                If myDS_Contact Is Nothing Then
                    myDS_Contact = New ContactDS
                    ' The handler is attached before loading, so every row added by GetByFilter
                    ' gets its fulladdress computed.
                    AddHandler myDS_Contact.Contact.RowChanged, AddressOf Contact_RowChanged

                    ' Only the first entry of CurrentFilter is used, with " WHERE " as the clause
                    ' prefix.
                    Dim filterWhere As New NamedFilterParams(CurrentFilter.First, " WHERE ")
                    ContactBO.GetByFilter(myDS_Contact, AMAState.ProcedureID, AMAState.DebtorID, filterWhere.FilterWhere, filterWhere.FilterParams, pIsManagerProcedureListDataTable)
                End If
                Return myDS_Contact
            End Get
            Set(ByVal value As ContactDS)
                myDS_Contact = value
            End Set
        End Property
        Private hasFullAddress As Boolean = False
        Private Sub Contact_RowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
            Dim Row As ContactDS.ContactRow = e.Row
            ' Assigning fulladdress inside the handler raises RowChanged again; this flag makes
            ' the nested call do nothing, and it is reset once the assignments finish.
            If Not hasFullAddress Then
                hasFullAddress = True
                Row.fulladdress = StringUtils.Address("", Row.region1, Row.city, Row.a_address, StringUtils.AddressForm.SmallForm)

                ' An empty address stays empty, with no postal index added.
                If Row.fulladdress <> String.Empty Then
                    ' With the setting on, the result is "address, index"; otherwise it is "index,
                    ' address".
                    If Settings.Instance.ANewPostAddressForm Then
                        Row.fulladdress = Row.fulladdress & ", " & Row.post_index
                    Else
                        Row.fulladdress = Row.post_index & ", " & Row.fulladdress
                    End If
                End If
                hasFullAddress = False
            End If
        End Sub

        ''' <summary>
        ''' The next DS_Contact read reloads from ContactBO and attaches a new handler.
        ''' </summary>
        Overrides Sub ClearDataSource()
            myDS_Contact = Nothing
        End Sub

        Overrides ReadOnly Property IndexColumnName As String
            Get
                ' Rows are identified by contact_id, which is also the key used to match deptor
                ' rows.
                Return "contact_id"
            End Get
        End Property

        Overrides ReadOnly Property FilterSpec As FilterItemsSpecs
            Get
                Return ContactFO.F
            End Get
        End Property

        Overrides ReadOnly Property PredefinedFilters As System.Collections.IList
            Get
                Return ContactFO.Instance.PredefinedFilters
            End Get
        End Property

        Overrides ReadOnly Property AMAFilterType As BO.AMAFilterTypes
            Get
                Return BO.AMAFilterTypes.Contacts
            End Get
        End Property
    End Class
End Namespace
