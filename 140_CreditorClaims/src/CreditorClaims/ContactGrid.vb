' Supplies a contacts grid whose rows are loaded lazily by the current filter, procedure and
' debtor, and optionally marked with the debtors linked to each contact. Reading DataSource goes
' through DS_Contact, which on first access creates the dataset, hooks the row-change handler and
' loads it. FillDeptorProps then rewrites the debtor fields on each read, but only while a debtor
' column is visible. A row-change handler rebuilds the full address, guarded by a flag against its
' own writes. ClearDataSource drops the cached dataset so the next read reloads it.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.Filters.Core
Imports GARTARO.Common
Imports System.Collections.Generic
Imports OBVEVO.Data.FO
Imports std = System.Collections
Imports OBVEVO.Common.StringUtils
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.UIBase


Namespace CreditorClaims
Public Class ContactGrid
    Inherits GridViewState

#Region " Constructor "
    Private m_CalculateGroupTitle As Boolean

    Public Sub New(ByVal view As IView, ByVal calculateGroupTitle As Boolean)
        MyBase.New(view)
        m_CalculateGroupTitle = calculateGroupTitle
    End Sub
#End Region

#Region " DataSource "

    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
        Get
            ' This runs on every read of DataSource, not just after loading, so each read with a
            ' debtor column visible fetches all debtor links again.
            If Me.IsVisibleDeptorProps Then Me.FillDeptorProps(Me.DS_Contact)
            Return DS_Contact.Contact
        End Get
    End Property

#End Region

#Region " Filter "

    Public Overrides ReadOnly Property FilterSpec() As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return ContactFO.F
        End Get
    End Property
#End Region


#Region "Props"

    Private Sub FillDeptorProps(ByVal dsContact As ContactDS)

        ' All links are grouped by contact_id first, so each contact row needs one dictionary
        ' lookup instead of a scan of every link.
        Dim dsDeptorContacts As DeptorContactsDS = DeptorContactsBO.GetAll()

        Dim dictContactID As New Dictionary(Of Guid, List(Of DataRow))
        For Each pRow As DeptorContactsDS.DeptorContactsRow In dsDeptorContacts.DeptorContacts
            If Not dictContactID.ContainsKey(pRow.contact_id) Then
                dictContactID.Add(pRow.contact_id, New List(Of DataRow))
            End If
            dictContactID(pRow.contact_id).Add(pRow)
        Next

        For Each mainContConRow As ContactDS.ContactRow In dsContact.Contact
            If dictContactID.ContainsKey(mainContConRow.contact_id) Then
                Dim dReglAmCont As List(Of DataRow) = dictContactID(mainContConRow.contact_id)

                ' Reset before concatenating so a repeated fill starts from scratch instead of
                ' appending to the previous result.
                mainContConRow.deptorname = String.Empty
                mainContConRow.deptorfullname = String.Empty
                For Each pRow As DeptorContactsDS.DeptorContactsRow In dReglAmCont
                    ' Separators go only between names, so three linked debtors give "A; B; C".
                    Dim separator As String = "; "
                    ' Null names are skipped, and the empty check keeps a leading null from
                    ' producing a leading separator: null, "B", "C" gives "B; C".
                    If Not pRow.Isd_nameNull Then
                        mainContConRow.deptorname = IIf(mainContConRow.deptorname = String.Empty, pRow.d_name, mainContConRow.deptorname + separator + pRow.d_name)
                    End If
                    If Not pRow.Isd_fullnameNull Then
                        mainContConRow.deptorfullname = IIf(mainContConRow.deptorfullname = String.Empty, pRow.d_fullname, mainContConRow.deptorfullname + separator + pRow.d_fullname)
                    End If
                Next

                ' attach is True for any contact with at least one link row, even if all its names
                ' were null.
                mainContConRow.attach = True

            Else
                ' Only attach is set here; deptorname and deptorfullname keep whatever the load
                ' put in them.
                mainContConRow.attach = False
            End If
        Next


    End Sub

    Private ReadOnly Property IsVisibleDeptorProps() As Boolean
        Get
            If Me.CurrentGridSettings Is Nothing OrElse Me.CurrentGridSettings.Columns Is Nothing Then
                Return False
            End If
            ' A column missing from the settings counts as hidden, so the result is True only if
            ' at least one of the three named columns is present and visible.
            Dim setcolAttach As ColumnSettings = Me.CurrentGridSettings.Columns.Cast(Of ColumnSettings).FirstOrDefault(Function(column) column.Name = "attach")
            Dim setcolName As ColumnSettings = Me.CurrentGridSettings.Columns.Cast(Of ColumnSettings).FirstOrDefault(Function(column) column.Name = "deptorname")
            Dim setcolFullname As ColumnSettings = Me.CurrentGridSettings.Columns.Cast(Of ColumnSettings).FirstOrDefault(Function(column) column.Name = "deptorfullname")

            Return ((Not setcolAttach Is Nothing AndAlso setcolAttach.Visible) OrElse (Not setcolName Is Nothing AndAlso setcolName.Visible) OrElse (Not setcolFullname Is Nothing AndAlso setcolFullname.Visible))
        End Get
    End Property


#End Region


#Region "Prop DS_Contact"
    Private m_dsContact As ContactDS
    Public Property DS_Contact() As ContactDS
        Get
            CheckFirstLoading()
            If IsNothing(m_dsContact) Then
                m_dsContact = New ContactDS
                ' The handler is attached before GetByFilter runs, so row changes made during the
                ' load can raise it too.
                AddHandler m_dsContact.Contact.RowChanged, AddressOf Contact_RowChanged
                ' The first entry of CurrentFilter becomes a " WHERE " clause plus parameters,
                ' which are passed to the load.
                Dim filterParams As New CombinedFilterParams(CurrentFilter.First, " WHERE ")
                ContactBO.GetByFilter(m_dsContact, AMAState.ProcedureID, AMAState.DebtorID, filterParams.FilterWhere, filterParams.FilterParams, m_CalculateGroupTitle)

            End If
            Return m_dsContact
        End Get

        Set(ByVal Value As ContactDS)
            ' An assigned dataset skips both the lazy load and the RowChanged hookup done in the
            ' getter.
            m_dsContact = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting fulladdress inside the handler raises RowChanged again, so this flag makes the
    ''' nested call do nothing.
    ''' </summary>
    Dim m_disableFullAddressCalc As Boolean = False

    Private Sub Contact_RowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
        Dim row As ContactDS.ContactRow = e.Row
        If Not m_disableFullAddressCalc Then
            m_disableFullAddressCalc = True
            ' The address is built without the postal index, which is then added at the end or the
            ' front depending on ANewPostAddressForm.
            row.fulladdress = OBVEVO.Common.StringUtils.Address("", row.region1, row.city, row.a_address, OBVEVO.Common.StringUtils.AddressForm.WithoutIndex)
            ' An empty address gets no index at all, so a row with only post_index set keeps an
            ' empty fulladdress.
            If Not (row.fulladdress = String.Empty) Then
                If (OBVEVO.Common.Settings.Instance.ANewPostAddressForm) Then
                    row.fulladdress = row.fulladdress + ", " + row.post_index
                Else
                    row.fulladdress = row.post_index + ", " + row.fulladdress
                End If
            End If
            m_disableFullAddressCalc = False
        End If
    End Sub

    Public Overrides Sub ClearDataSource()
        ' The next DS_Contact access sees Nothing, so it reloads with the current filter and
        ' attaches the handler again.
        m_dsContact = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "contact_id"
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As IList
        Get
            Return ContactFO.Instance.PredefinedFilters
        End Get
    End Property
#End Region

    Public Overrides ReadOnly Property AMAFilterType() As AMAFilterTypes
        Get
            Return AMAFilterTypes.Contacts
        End Get
    End Property


End Class
End Namespace
