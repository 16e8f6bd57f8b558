' Fills Windows Forms combo boxes with a debtor's bank accounts, a procedure's accounts and its
' creditor claims, and builds JSON-ready claim lists for a manager procedure. Each method reads a
' typed dataset through a business-object call (DeptorAccountBO, AccountBO, ManagerProcedureBO or
' CreditorClaimBO) and turns each row into a small item class whose ToString gives the text the
' combo shows. Claim combos are built one section at a time by AddCreditorClaimItems, which adds a
' caption item with empty IDs, then one item per ungrouped claim and one item per claim group.
' ExcludeAccountComboItemsByDeptorAccountGroups must run on a combo already filled by
' FillAccountCombo, because it casts every item to NameIdComboItem and reads its Group. The class
' cannot be instantiated, and its methods are all Shared.
Option Explicit On
Option Strict On

Imports GARTARO.Domain
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports Newtonsoft.Json

Namespace OBVEVO
    ''' <summary>
    ''' Its only constructor is private, so the methods are always called through the class name.
    ''' </summary>
    Friend NotInheritable Class DataUtils

#Region "Class - NameIdComboItem"
        ''' <summary>
        ''' Combo entry that pairs a Guid with its display text; Group carries an account group
        ''' number, or -1 when there is none.
        ''' </summary>
        Public NotInheritable Class NameIdComboItem
            Public Sub New(ByVal id As Guid, ByVal Name As String, Optional ByVal group As Integer = -1)
                Me.ID = id
                Me.Name = Name
                Me.Group = group
            End Sub

            Friend ID As Guid
            Friend Name As String
            ''' <summary>
            ''' The value -1 marks an item with no group;
            ''' ExcludeAccountComboItemsByDeptorAccountGroups never removes such items.
            ''' </summary>
            Friend Group As Integer

            Public Overrides Function ToString() As String
                Return Me.Name
            End Function

            ''' <summary>
            ''' Non-generic comparer that orders items by Name with String.CompareTo, which is
            ''' culture-sensitive; both arguments must be NameIdComboItem or the cast throws
            ''' InvalidCastException.
            ''' </summary>
            Public NotInheritable Class Comparer
                Implements IComparer

                Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                    Return CType(x, NameIdComboItem).Name.CompareTo(CType(y, NameIdComboItem).Name)
                End Function
            End Class

        End Class
#End Region

        ''' <summary>
        ''' Looks up the procedure's debtor, counts that debtor's accounts of type 2 and type 3,
        ''' then removes group items whose matching account type is missing. The default for the
        ''' last argument is Not 0, which evaluates to -1.
        ''' </summary>
        Public Shared Sub ExcludeAccountComboItemsByDeptorAccountGroups(ByVal CreditorAccountCombobox As ComboBox, ByVal managerProcId As Guid, Optional ByVal managerProcedureAccountGroup As AccountingGroupsEnum = CType(Not 0, AccountingGroupsEnum))

            Dim dDTable As DeptorAccountDS
            ' Uses the first ManagerProcedure row; an id that loads no procedure rows makes the
            ' index 0 access throw.
            dDTable = DeptorAccountBO.GetByDeptorId(ManagerProcedureBO.GetByManProcId(managerProcId).ManagerProcedure(0).deptor_id, Nothing)

            Dim aptCount As Integer = 0
            Dim akrCount As Integer = 0
            ' Rows with a null account_type count toward neither total, so they cannot keep any
            ' item in the combo.
            For Each dDRow As DeptorAccountDS.DeptorAccountRow In dDTable.DeptorAccount
                If (Not dDRow.Isaccount_typeNull) Then
                    If (dDRow.account_type = 2) Then aptCount += 1
                    If (dDRow.account_type = 3) Then akrCount += 1
                End If
            Next

            ' Walks from the last index down so that RemoveAt only shifts items already visited;
            ' removing index 3 of 5 leaves indexes 0 to 2 in place for the rest of the loop.
            For i As Integer = CreditorAccountCombobox.Items.Count - 1 To 0 Step -1
                Dim itm As NameIdComboItem = CType(CreditorAccountCombobox.Items.Item(i), NameIdComboItem)
                ' Items without a group are never considered for removal.
                If (itm.Group <> -1) Then
                    ' An item is removed when the debtor has no account of the matching type and
                    ' its group is not the procedure's own group. Type 2 rows keep Makings
                    ' items and type 3 rows keep Mortgage items.
                    If ((itm.Group = AccountingGroupsEnum.Makings AndAlso aptCount = 0 AndAlso managerProcedureAccountGroup <> AccountingGroupsEnum.Makings) Or _
                       (itm.Group = AccountingGroupsEnum.Mortgage AndAlso akrCount = 0 AndAlso managerProcedureAccountGroup <> AccountingGroupsEnum.Mortgage)) Then
                        CreditorAccountCombobox.Items.RemoveAt(i)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds the combo from the debtor's accounts, each shown as "bank_fullname - account".
        ''' An optional blank item with Guid.Empty comes first, and the row whose id equals
        ''' selectedId ends up selected.
        ''' </summary>
        Public Shared Sub FillDeptorAccountCombo( _
                ByVal comboBox As ComboBox, _
                ByVal addEmptyItem As Boolean, _
                ByVal deptorId As Guid, _
                Optional ByVal selectedId As Guid = Nothing _
            )
            comboBox.Items.Clear()
            If (addEmptyItem = True) Then
                Dim nItem As New NameIdComboItem(Guid.Empty, String.Empty)
                comboBox.Items.Add(nItem)
            End If

            ' selIdx stays -1 when no row matches, which leaves the combo with no selection. The
            ' blank item is never compared against selectedId, so the default empty selectedId
            ' selects nothing.
            Dim i, selIdx As Integer
            selIdx = -1
            Dim ds As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(deptorId, Nothing)
            For Each row As DeptorAccountDS.DeptorAccountRow In ds.DeptorAccount
                ' Items.Add returns the new item's index; if several rows share selectedId, the
                ' last one is selected.
                i = comboBox.Items.Add(New NameIdComboItem(row.deptor_account_id, row.bank_fullname & " - " & row.account))
                If row.deptor_account_id = selectedId Then selIdx = i
            Next
            comboBox.SelectedIndex = selIdx
        End Sub

        ''' <summary>
        ''' Clears the combo and adds every account returned for the procedure, keeping its
        ''' account_group as the item Group so the exclusion method can filter by it later.
        ''' </summary>
        Public Shared Sub FillAccountCombo(ByVal comboBox As ComboBox, ByVal procedureId As Guid)
            comboBox.Items.Clear()
            Dim ds As AccountDS
            ds = AccountBO.GetAll(procedureId, Nothing, Nothing)
            Dim itm As NameIdComboItem
            For Each row As AccountDS.AccountRow In ds.Account
                Dim accountGroup As Integer = -1
                ' A null account_group becomes -1, so such accounts are never removed by
                ' ExcludeAccountComboItemsByDeptorAccountGroups.
                If (Not row.Isaccount_groupNull()) Then accountGroup = row.account_group
                itm = New NameIdComboItem(row.account_id, row.account_name, accountGroup)
                comboBox.Items.Add(itm)
            Next
        End Sub

        ''' <summary>
        ''' Selects the item whose ID equals selectedId; Guid.Empty skips the search. Every item
        ''' must be a NameIdComboItem, or the For Each cast throws.
        ''' </summary>
        Public Shared Sub SelectNameGuidComboItem(ByVal comboBox As ComboBox, _
                ByVal selectedId As Guid, Optional ByVal defaultIndex As Integer = -1)
            Dim itm As NameIdComboItem = Nothing
            If selectedId <> Guid.Empty Then
                For Each item As NameIdComboItem In comboBox.Items
                    If item.ID = selectedId Then
                        itm = item
                        Exit For
                    End If
                Next
            End If
            If Not IsNothing(itm) Then
                comboBox.SelectedItem = itm
            ElseIf comboBox.Items.Count > defaultIndex Then
                comboBox.SelectedIndex = defaultIndex
            End If
        End Sub

        ''' <summary>
        ''' Builds claim sections for one queue. claimType 0 adds only type 1 claims under the
        ''' caption "2-я очередь", whatever the queue. Type 1 adds secured claims only, type 2
        ''' unsecured only, and type 3 both, for queues 3, 43, 44 and 50. For example, queue 43 with
        ''' type 3 gives a secured section followed by an unsecured one.
        ''' </summary>
        Public Shared Sub FillCreditorClaimCombo( _
                  ByVal comboBox As ComboBox, _
                  ByVal managerProcId As Guid, _
                  ByVal claimQueue As Byte, _
                  ByVal claimType As Byte, _
                  Optional ByVal isBank As Boolean = False, _
                  Optional ByVal activeOnly As Boolean = True _
            )
            comboBox.Items.Clear()
            ' Sorting is switched off so that each caption stays directly above the claim items
            ' added after it.
            comboBox.Sorted = False

            If (claimType = 0) Then
                AddCreditorClaimItems(comboBox, managerProcId, claimQueue, 1, "2-я очередь", activeOnly)
            End If

#Region "3-я очередь или 4-я очередь (банковский случай)"
            If (claimType = 1 OrElse claimType = 3) Then
                If (claimQueue = 3) Then
                    ' isBank only changes the number shown in the caption from 3 to 4; the claims
                    ' are still read for claimQueue.
                    AddCreditorClaimItems(comboBox, managerProcId, claimQueue, 1, CStr(IIf(isBank, "4", "3")) & "-я очередь. Требования, обеспеченные залогом", activeOnly)
                End If
            End If

            If claimType = 2 OrElse claimType = 3 Then
                If (claimQueue = 3) Then
                    AddCreditorClaimItems(comboBox, managerProcId, claimQueue, 2, CStr(IIf(isBank, "4", "3")) & "-я очередь. Требования, не обеспеченные залогом", activeOnly)
                End If
            End If
#End Region

#Region "За реестром, 3-я очередь"
            If (claimType = 1 OrElse claimType = 3) Then
                If (claimQueue = 43) Then
                    AddCreditorClaimItems(comboBox, managerProcId, claimQueue, 1, "За реестром, 3-я очередь. Требования, обеспеченные залогом", activeOnly)
                End If
            End If

            If claimType = 2 OrElse claimType = 3 Then
                If (claimQueue = 43) Then
                    AddCreditorClaimItems(comboBox, managerProcId, claimQueue, 2, "За реестром, 3-я очередь. Требования, не обеспеченные залогом", activeOnly)
                End If
            End If
#End Region

#Region "За реестром, 4-я очередь"
            If (claimType = 1 OrElse claimType = 3) Then
                If (claimQueue = 44) Then
                    AddCreditorClaimItems(comboBox, managerProcId, claimQueue, 1, "За реестром, 4-я очередь. Требования, обеспеченные залогом", activeOnly)
                End If
            End If

            If claimType = 2 OrElse claimType = 3 Then
                If (claimQueue = 44) Then
                    AddCreditorClaimItems(comboBox, managerProcId, claimQueue, 2, "За реестром, 4-я очередь. Требования, не обеспеченные залогом", activeOnly)
                End If
            End If
#End Region

            ' For queue 50 the captions call the two claim types the first and second parts
            ' instead of secured and unsecured.
            If (claimType = 1 OrElse claimType = 3) Then
                If (claimQueue = 50) Then
                    AddCreditorClaimItems(comboBox, managerProcId, claimQueue, 1, "Перед распределением ликвидационной квоты (1-я часть)", activeOnly)
                End If
            End If

            If claimType = 2 OrElse claimType = 3 Then
                If (claimQueue = 50) Then
                    AddCreditorClaimItems(comboBox, managerProcId, claimQueue, 2, "Перед распределением ликвидационной квоты (2-я часть)", activeOnly)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Lists only secured (type 1) claims, section by section, for queues 3, 43, 44 and 50. For
        ''' a bank, queue 10 is added first; a queue with no matching rows adds no caption.
        ''' </summary>
        Public Shared Sub FillCreditorClaimComboForMassaItem( _
               ByVal comboBox As ComboBox, _
                ByVal managerProcId As Guid, _
                Optional ByVal isBank As Boolean = False, _
                Optional ByVal activeOnly As Boolean = True _
            )

            comboBox.Items.Clear()
            comboBox.Sorted = False

            If (isBank) Then
                AddCreditorClaimItems(comboBox, managerProcId, 10, 1, "3-я очередь. Требования, обеспеченные залогом", activeOnly)
            End If
            ' For a bank, queue 10 is labelled as the 3rd queue and queue 3 as the 4th.
            AddCreditorClaimItems(comboBox, managerProcId, 3, 1, CStr(IIf(isBank, "4", "3")) & "-я очередь. Требования, обеспеченные залогом", activeOnly)
            AddCreditorClaimItems(comboBox, managerProcId, 43, 1, "За реестром. 3-я очередь. Требования, обеспеченные залогом", activeOnly)
            AddCreditorClaimItems(comboBox, managerProcId, 44, 1, "За реестром, 4-я очередь. Требования, обеспеченные залогом", activeOnly)
            AddCreditorClaimItems(comboBox, managerProcId, 50, 1, "Перед ликвид. квотой 3-я очередь. Требования, обеспеченные залогом", activeOnly)
        End Sub

        ''' <summary>
        ''' Returns secured claims for queues 3, 43 and 50 under the keys "Main", "OutOfRegistry"
        ''' and "Liq". All three keys are present even when a list is empty. Each list is ordered by
        ''' ClaimNo; OrderBy is stable, so equal numbers keep the dataset order, and unnumbered
        ''' claims come first with ClaimNo 0.
        ''' </summary>
        Public Shared Function GetCreditorClaimForPersonalItem(
                    ByVal managerProcId As Guid) _
                As Dictionary(Of String, List(Of CreditorClaimSerializeItem))
            Dim dic As New Dictionary(Of String, List(Of CreditorClaimSerializeItem))

            dic.Add("Main", GetCreditorClaimItems(managerProcId, 3, 1).OrderBy(Function(u) u.ClaimNo).ToList())
            dic.Add("OutOfRegistry", GetCreditorClaimItems(managerProcId, 43, 1).OrderBy(Function(u) u.ClaimNo).ToList())
            dic.Add("Liq", GetCreditorClaimItems(managerProcId, 50, 1).OrderBy(Function(u) u.ClaimNo).ToList())

            Return dic
        End Function

#Region "Только для отчета БИРЖА ТРУДА"
        ''' <summary>
        ''' Fills the combo with the secured and then the unsecured claims of queue 10. It uses the
        ''' default activeOnly, so only included, non-archived claims appear.
        ''' </summary>
        Public Shared Sub FillCreditorClaimComboForBuilderPercent( _
                ByVal comboBox As ComboBox, _
                ByVal managerProcId As Guid _
            )

            comboBox.Items.Clear()
            comboBox.Sorted = False

            AddCreditorClaimItems(comboBox, managerProcId, 10, 1, "3-я очередь. Требования, обеспеченные залогом")
            AddCreditorClaimItems(comboBox, managerProcId, 10, 2, "3-я очередь. Требования, не обеспеченные залогом")
        End Sub
#End Region

        ''' <summary>
        ''' Loads the claims of one queue and type and appends them under a caption. With
        ''' activeOnly, only rows with include True and is_archive False are used. Rows that have a
        ''' claim_ref_id are skipped. Each group is shown once, at its first row: a group with rows
        ''' A (claim_no 5) and B becomes "    №5, A; B".
        ''' </summary>
        Private Shared Sub AddCreditorClaimItems(ByVal comboBox As ComboBox, ByVal managerProcId As Guid, _
                ByVal claimQueue As Byte, ByVal claimType As Byte, ByVal caption As String, Optional ByVal activeOnly As Boolean = True)

            Dim _sDS As New CreditorRegistryDS
            CreditorClaimBO.GetList(managerProcId, claimQueue, claimType, _sDS, False, Nothing)
            Dim reg As CreditorRegistryDS.CreditorClaimRow
            ' IIf is an ordinary function, so both Select calls run before one result is chosen.
            Dim _rows As CreditorRegistryDS.CreditorClaimRow() = CType(IIf(activeOnly, _sDS.CreditorClaim.Select("include = True AND is_archive=False"), _sDS.CreditorClaim.Select()), CreditorRegistryDS.CreditorClaimRow())
            ' The caption is added whenever any row passes the filter, even if every row is later
            ' skipped for having a claim_ref_id.
            If (_rows.Count > 0) Then
                Dim lGroups As New List(Of Guid)
                Dim lClaimsId As New List(Of Guid)
                ' The caption item has empty IDs, and callers can recognise it by its RegistryID
                ' of Guid.Empty. It shares lClaimsId, which is never filled, with every ungrouped
                ' item from this call.
                comboBox.Items.Add(New CreditorClaimComboItem(Guid.Empty, lClaimsId, Guid.Empty, caption, Guid.Empty, String.Empty))
                Dim claimTextNo As String
                For Each reg In _rows
                    If reg.Isclaim_ref_idNull Then
                        claimTextNo = String.Empty
                        If (Not reg.Isclaim_noNull) Then
                            claimTextNo = CStr(reg.claim_no)
                        End If
                        If reg.Isclaim_group_idNull Then
                            ' The four leading spaces indent claim items under their caption; the
                            ' claim number comes before the name.
                            comboBox.Items.Add(New CreditorClaimComboItem(reg.registry_id, lClaimsId, reg.claim_id, String.Format("    №{1}, {0}", reg._name, claimTextNo), Guid.Empty, reg._name))
                        Else
                            ' lGroups records groups already emitted, so later rows of the same
                            ' group add nothing.
                            If lGroups.FindIndex(Function(id) id = reg.claim_group_id) = -1 Then
                                lGroups.Add(reg.claim_group_id)
                                ' Group members are taken from the filtered rows, including rows
                                ' that have a claim_ref_id. The number and claim_id shown are
                                ' those of the group's first row.
                                Dim gClaim As List(Of CreditorRegistryDS.CreditorClaimRow) = _rows.Where(Function(row) (Not row.Isclaim_group_idNull AndAlso row.claim_group_id = reg.claim_group_id)).ToList
                                Dim lClaimsIdPerGroup As List(Of Guid) = gClaim.Select(Function(row) row.registry_id).ToList
                                Dim creditorNameText As String = String.Empty
                                For Each r As CreditorRegistryDS.CreditorClaimRow In gClaim
                                    If Not String.IsNullOrEmpty(creditorNameText) Then creditorNameText &= "; "
                                    creditorNameText &= r._name
                                Next

                                comboBox.Items.Add(New CreditorClaimComboItem(reg.registry_id, lClaimsIdPerGroup, reg.claim_id, String.Format("    №{1}, {0}", creditorNameText, claimTextNo), reg.claim_group_id, creditorNameText))
                            End If
                        End If

                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds the same items as AddCreditorClaimItems, without a caption and without the
        ''' include or archive filter. Rows with status 1 and rows with a claim_ref_id are skipped.
        ''' Returns an empty list when the queue and type have no claims.
        ''' </summary>
        Private Shared Function GetCreditorClaimItems( _
                    ByVal managerProcId As Guid, _
                    ByVal claimQueue As Byte, _
                    ByVal claimType As Byte _
                ) As IList(Of CreditorClaimSerializeItem)

            Dim _sDS As New CreditorRegistryDS
            Dim reg As CreditorRegistryDS.CreditorClaimRow

            Dim lst As New List(Of CreditorClaimSerializeItem)
            Try
                CreditorClaimBO.GetList(managerProcId, claimQueue, claimType, _sDS, False, Nothing)
                If (_sDS.CreditorClaim.Count = 0) Then Return lst

                Dim lGroups As New List(Of Guid)
                Dim lClaimsId As New List(Of Guid)

                For Each reg In _sDS.CreditorClaim
                    If ((reg.IsstatusNull()) OrElse (reg.status <> 1)) Then
                        If (reg.Isclaim_ref_idNull()) Then
                            Dim claimTextNo As String = String.Empty
                            ' Nothing on an Integer is 0, so unnumbered claims pass "0" to the
                            ' constructor and end up with ClaimNo 0.
                            Dim claimIntNo As Integer = Nothing
                            If Not reg.Isclaim_noNull() Then
                                claimTextNo = CStr(reg.claim_no)
                                claimIntNo = CInt(reg.claim_no)
                            End If

                            If (reg.Isclaim_group_idNull) Then
                                lst.Add( _
                                    New CreditorClaimSerializeItem( _
                                        reg.registry_id, _
                                        lClaimsId, _
                                        reg.claim_id, _
                                        String.Format("№{1}, {0}", reg._name, claimTextNo), _
                                        Guid.Empty, reg._name, CStr(claimIntNo)))
                            Else
                                ' The group id is copied to a local so that the duplicate check
                                ' and the member lambda compare against this row's group.
                                Dim claim_group_id As Guid = reg.claim_group_id

                                If (lGroups.FindIndex(Function(id) id = claim_group_id) = (-1)) Then
                                    lGroups.Add(claim_group_id)
                                    ' Members are taken from the whole table, so rows with status
                                    ' 1 or a claim_ref_id still appear in a group's id list and
                                    ' names.
                                    Dim gClaim As List(Of CreditorRegistryDS.CreditorClaimRow) = _
                                        _sDS.CreditorClaim.Where( _
                                            Function(claimRow) (Not claimRow.Isclaim_group_idNull AndAlso claimRow.claim_group_id = claim_group_id)).ToList()
                                    Dim lClaimsIdPerGroup As List(Of Guid) = _
                                        gClaim.Select(Function(claimRow) claimRow.registry_id).ToList()

                                    Dim creditorNameText As String = String.Empty

                                    For Each row As CreditorRegistryDS.CreditorClaimRow In gClaim
                                        If Not String.IsNullOrEmpty(creditorNameText) Then creditorNameText &= "; "
                                        creditorNameText &= row._name
                                    Next

                                    lst.Add( _
                                        New CreditorClaimSerializeItem( _
                                            reg.registry_id, _
                                            lClaimsIdPerGroup, _
                                            reg.claim_id, _
                                            String.Format("№{1}, {0}", creditorNameText, claimTextNo), _
                                            claim_group_id, _
                                            creditorNameText, _
                                            CStr(claimIntNo)))
                                End If
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ' Rethrows the original exception with its stack intact; the Try block changes
                ' nothing else.
                Throw

            End Try

            Return lst
        End Function

        ''' <summary>
        ''' Transfer object for claim lists; the JsonProperty names match the property names. The
        ''' parameterless constructor lets Newtonsoft.Json create instances when deserializing.
        ''' </summary>
        Public Class CreditorClaimSerializeItem

            Sub New()

            End Sub

            Sub New(ByVal registryId As Guid, ByVal registryIdList As List(Of Guid), ByVal claimId As Guid, ByVal name As String,
                    ByVal claimGroupId As Guid, ByVal creditorNameText As String, ByVal claimNo As String)
                Me.RegistryId = registryId
                Me.RegistryIdList = registryIdList
                Me.ClaimId = claimId
                Me.Name = name
                Me.ClaimGroupId = claimGroupId
                Me.CreditorNameText = creditorNameText
                ' claimNo arrives as text and is converted back with CInt, which throws on text
                ' that is not numeric; the callers here always pass CStr of an Integer.
                Me.ClaimNo = CInt(claimNo)
            End Sub

            <JsonPropertyAttribute("RegistryId")>
            Property RegistryId As Guid

            <JsonPropertyAttribute("RegistryIdList")>
            Property RegistryIdList As List(Of Guid)

            <JsonPropertyAttribute("ClaimId")>
            Property ClaimId As Guid

            <JsonPropertyAttribute("Name")>
            Property Name As String

            <JsonPropertyAttribute("ClaimGroupId")>
            Property ClaimGroupId As Guid

            <JsonPropertyAttribute("CreditorNameText")>
            Property CreditorNameText As String

            <JsonPropertyAttribute("ClaimNo")>
            Property ClaimNo As Integer
        End Class

        ''' <summary>
        ''' Claim combo entry. RegistryID is Guid.Empty only for caption items. RegistryIdList holds
        ''' every registry id of a group, and is the shared empty list for ungrouped claims.
        ''' ClaimGroupId stays Guid.Empty unless the claim belongs to a group.
        ''' </summary>
        Public NotInheritable Class CreditorClaimComboItem

            Public Sub New(ByVal id As Guid, ByVal idList As List(Of Guid), ByVal claim_id As Guid, ByVal name As String,
                    ByVal claimGroupId As Guid, ByVal creditorNameText As String)
                Me.RegistryID = id
                Me.RegistryIdList = idList
                Me.ClaimID = claim_id
                Me.Name = name
                Me.ClaimGroupId = claimGroupId
                Me.CreditorNameText = creditorNameText
            End Sub

            Friend RegistryID As Guid
            Friend RegistryIdList As List(Of Guid)
            Friend ClaimID As Guid
            Friend Name As String
            Friend ClaimGroupId As Guid
            Friend CreditorNameText As String

            Public Overrides Function ToString() As String
                Return Me.Name
            End Function

        End Class

        ''' <summary>
        ''' A private constructor prevents any instance of this helper class.
        ''' </summary>
        Private Sub New()

        End Sub

    End Class

End Namespace
