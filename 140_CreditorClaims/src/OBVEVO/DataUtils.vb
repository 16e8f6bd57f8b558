' Fills WinForms combo boxes with creditor claims and accounts for a manager procedure, and builds
' JSON-serializable claim lists. Each creditor-claim combo is built by calls to
' AddCreditorClaimItems, one per (groupTitle, include type) pair. Each call adds a header item,
' then one item per ungrouped claim or one merged item per claim group. GetCreditorClaimItems
' applies the same grouping into CreditorClaimSerializeItem lists. Account combos hold
' NameIdComboItem entries whose Group field drives ExcludeAccountComboItemsByDeptorAccountGroups,
' so FillAccountCombo has to fill the combo first. SelectNameGuidComboItem then selects by ID in
' any combo filled with NameIdComboItem.
Imports OBVEVO.Data.BO
Imports GARTARO.Domain
Imports OBVEVO.Data
Imports Newtonsoft.Json
Namespace OBVEVO
''' <summary>
''' Holds only shared members; the private constructor prevents creating instances.
''' </summary>
Friend NotInheritable Class DataUtils
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Combo item pairing a Guid with a display name; Group stays -1 when no group is given, and
    ''' ExcludeAccountComboItemsByDeptorAccountGroups never removes items with Group -1.
    ''' </summary>
    Public NotInheritable Class NameIdComboItem
        Friend ID As Guid
        Friend Name As String
        Friend Group As Integer

        Public NotInheritable Class Comparer
            Implements IComparer

            ''' <summary>
            ''' Orders items by Name with String.CompareTo; both arguments must be NameIdComboItem
            ''' instances, otherwise CType raises InvalidCastException.
            ''' </summary>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim xSorted As NameIdComboItem = CType(x, NameIdComboItem)
                Dim ySorted As NameIdComboItem = CType(y, NameIdComboItem)
                Return (xSorted.Name.CompareTo(ySorted.Name))
            End Function
        End Class

        Public Sub New(ByVal itemId As Guid, ByVal itemName As String, Optional ByVal itemGroup As Integer = -1)
            Me.ID = itemId
            Me.Name = itemName
            Me.Group = itemGroup
        End Sub
        ''' <summary>
        ''' Будем отображать название в комбобоксах
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.Name
        End Function
    End Class

    ''' <summary>
    ''' includeTypeSelectedIndex picks the sections: 0 adds only the second-queue section (include
    ''' type 1), 1 adds secured, 2 adds unsecured, 3 adds both. groupTitle (3, 43, 44 or 50) selects
    ''' which block of text applies. Example: groupTitle 43 with index 3 adds the out-of-registry
    ''' secured section and then the unsecured one. Index 0 passes groupTitle through unchanged
    ''' whatever its value.
    ''' </summary>
    Public Shared Sub FillCreditorClaimCombo(ByVal comboBox As ComboBox, ByVal managerProcId As Guid, _
                                             ByVal groupTitle As Byte, ByVal includeTypeSelectedIndex As Byte, _
                                             Optional ByVal isFourthQueue As Boolean = False, _
                                             Optional ByVal includeOnly As Boolean = True)

        comboBox.Items.Clear()
        ' Items are added as a header followed by its claims, so sorting must be off or the
        ' headers would separate from their claims.
        comboBox.Sorted = False

        If includeTypeSelectedIndex = 0 Then
            AddCreditorClaimItems(comboBox, managerProcId, groupTitle, 1, "2-я очередь", includeOnly)
        End If

        ' 2 - требования обеспеченные залогом
        If includeTypeSelectedIndex = 1 OrElse includeTypeSelectedIndex = 3 Then
            ' isFourthQueue only switches the header text between "3" and "4"; groupTitle 3 is
            ' still the group that is queried.
            If groupTitle = 3 Then AddCreditorClaimItems(comboBox, managerProcId, groupTitle, 1, _
                                                         CStr(IIf(isFourthQueue, "4", "3")) & "-я очередь. Требования, обеспеченные залогом", includeOnly)
        End If

        ' 3 - требования не обеспеченные залогом
        If includeTypeSelectedIndex = 2 OrElse includeTypeSelectedIndex = 3 Then
            If groupTitle = 3 Then AddCreditorClaimItems(comboBox, managerProcId, groupTitle, 2, _
                                                         CStr(IIf(isFourthQueue, "4", "3")) & "-я очередь. Требования, не обеспеченные залогом", includeOnly)
        End If

        ' 4 - За реестром 3-я очередь
        If includeTypeSelectedIndex = 1 OrElse includeTypeSelectedIndex = 3 Then
            ' Blocks for groups 43, 44 and 50 follow the same pattern: include type 1 for secured
            ' claims and 2 for unsecured, each added only when its index matches.
            If groupTitle = 43 Then AddCreditorClaimItems(comboBox, managerProcId, groupTitle, 1, "За реестром, 3-я очередь. Требования, обеспеченные залогом", includeOnly)
        End If

        If includeTypeSelectedIndex = 2 OrElse includeTypeSelectedIndex = 3 Then
            If groupTitle = 43 Then AddCreditorClaimItems(comboBox, managerProcId, groupTitle, 2, "За реестром, 3-я очередь. Требования, не обеспеченные залогом", includeOnly)
        End If
        ' 4.1 - За реестром 4-я очередь
        If includeTypeSelectedIndex = 1 OrElse includeTypeSelectedIndex = 3 Then
            If groupTitle = 44 Then AddCreditorClaimItems(comboBox, managerProcId, groupTitle, 1, "За реестром, 4-я очередь. Требования, обеспеченные залогом", includeOnly)
        End If

        If includeTypeSelectedIndex = 2 OrElse includeTypeSelectedIndex = 3 Then
            If groupTitle = 44 Then AddCreditorClaimItems(comboBox, managerProcId, groupTitle, 2, "За реестром, 4-я очередь. Требования, не обеспеченные залогом", includeOnly)
        End If

        ' 5 - Перед распределением ликвидационной квоты
        If includeTypeSelectedIndex = 1 OrElse includeTypeSelectedIndex = 3 Then
            If groupTitle = 50 Then AddCreditorClaimItems(comboBox, managerProcId, groupTitle, 1, "Перед распределением ликвидационной квоты (1-я часть)", includeOnly)
        End If

        '6 - перед распределением ликвидационной квоты
        If includeTypeSelectedIndex = 2 OrElse includeTypeSelectedIndex = 3 Then
            If groupTitle = 50 Then
                AddCreditorClaimItems(comboBox, managerProcId, groupTitle, 2, "Перед распределением ликвидационной квоты (2-я часть)", includeOnly)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds only secured claims (include type 1) for groups 3, 43, 44 and 50 in that order,
    ''' preceded by group 10 when isFourthQueue is set. A section appears only if its query returns
    ''' rows.
    ''' </summary>
    Public Shared Sub FillCreditorClaimComboForMassaItem(ByVal comboBox As ComboBox, ByVal managerProcId As Guid, Optional ByVal isFourthQueue As Boolean = False, Optional ByVal includeOnly As Boolean = True)
        comboBox.Items.Clear()
        comboBox.Sorted = False

        If isFourthQueue Then
            AddCreditorClaimItems(comboBox, managerProcId, 10, 1, "3-я очередь. Требования, обеспеченные залогом", includeOnly)
        End If

        AddCreditorClaimItems(comboBox, managerProcId, 3, 1, CStr(IIf(isFourthQueue, "4", "3")) & "-я очередь. Требования, обеспеченные залогом", includeOnly)
        AddCreditorClaimItems(comboBox, managerProcId, 43, 1, "За реестром. 3-я очередь. Требования, обеспеченные залогом", includeOnly)
        AddCreditorClaimItems(comboBox, managerProcId, 44, 1, "За реестром, 4-я очередь. Требования, обеспеченные залогом", includeOnly)
        AddCreditorClaimItems(comboBox, managerProcId, 50, 1, "Перед ликвид. квотой 3-я очередь. Требования, обеспеченные залогом", includeOnly)
    End Sub

    ''' <summary>
    ''' Returns three lists keyed "Main", "OutOfRegistry" and "Liq" for secured claims of groups 3,
    ''' 43 and 50. Each list is sorted ascending by ClaimNo, and a key maps to an empty list when
    ''' that group has no rows.
    ''' </summary>
    Public Shared Function GetCreditorClaimForPersonalItem(ByVal managerProcId As Guid, Optional ByVal isFourthQueue As Boolean = False, Optional ByVal includeOnly As Boolean = True) As Dictionary(Of String, List(Of CreditorClaimSerializeItem))
        Dim result As New Dictionary(Of String, List(Of CreditorClaimSerializeItem))
        result.Add("Main", GetCreditorClaimItems(managerProcId, 3, 1, CStr(IIf(isFourthQueue, "4", "3")) & "-я очередь. Требования, обеспеченные залогом", includeOnly).OrderBy(Function(f) f.ClaimNo).ToList())
        result.Add("OutOfRegistry", GetCreditorClaimItems(managerProcId, 43, 1, "За реестром. 3-я очередь. Требования, обеспеченные залогом", includeOnly).OrderBy(Function(f) f.ClaimNo).ToList())
        result.Add("Liq", GetCreditorClaimItems(managerProcId, 50, 1, "Перед распределением ликвидационной квоты. 3-я очередь. Требования, обеспеченные залогом", includeOnly).OrderBy(Function(f) f.ClaimNo).ToList())
        Return result
    End Function

    ''' <summary>
    ''' Shows group 10 secured claims followed by unsecured ones, using the default includeOnly
    ''' filter.
    ''' </summary>
    Public Shared Sub FillCreditorClaimComboForBuilderPercent(ByVal comboBox As ComboBox, ByVal managerProcId As Guid)
        comboBox.Items.Clear()
        comboBox.Sorted = False
        AddCreditorClaimItems(comboBox, managerProcId, 10, 1, "3-я очередь. Требования, обеспеченные залогом")
        AddCreditorClaimItems(comboBox, managerProcId, 10, 2, "3-я очередь. Требования, не обеспеченные залогом")
    End Sub

    ''' <summary>
    ''' Loads every account of the procedure via AccountBO.GetAll; a null account_group becomes -1,
    ''' so that item survives the later exclusion pass.
    ''' </summary>
    Public Shared Sub FillAccountCombo(ByVal comboBox As ComboBox, ByVal managerProcId As Guid)
        comboBox.Items.Clear()
        Dim at As AccountDS = AccountBO.GetAll(managerProcId, Nothing)
        For Each r As AccountDS.AccountRow In at.Account
            Dim accountGroup As Integer = -1
            If Not r.Isaccount_groupNull Then
                accountGroup = r.account_group
            End If
            comboBox.Items.Add(New NameIdComboItem(r.account_id, r.account_name, accountGroup))
        Next
    End Sub

    ''' <summary>
    ''' Задается список счетов, которые нужно оставить (по счетам должника)
    ''' </summary>
    Public Shared Sub ExcludeAccountComboItemsByDeptorAccountGroups(ByVal comboBoxAccount As ComboBox, ByVal managerProcId As Guid, Optional ByVal groupAccountEnum As AccountingGroupsEnum = CType(-1, AccountingGroupsEnum))
        ' Takes the first ManagerProcedure row, so the procedure id must exist, or Item(0) throws;
        ' its deptor_id selects the debtor accounts.
        Dim managerProcRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(managerProcId).ManagerProcedure.Item(0)
        Dim deptorAccountDS As DeptorAccountDS = OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorId(managerProcRow.deptor_id)
        ' Counts debtor accounts by type; only zero versus non-zero matters below.
        Dim isAccountCurrency As Integer = 0
        Dim isAccountDeposits As Integer = 0
        For Each deptAccRow In deptorAccountDS.DeptorAccount
            If Not deptAccRow.Isaccount_typeNull Then
                If deptAccRow.account_type = CType(AccountTypesEnum.AccountCurrency, Long) Then
                    isAccountCurrency += 1
                End If
                If deptAccRow.account_type = CType(AccountTypesEnum.AccountDeposits, Long) Then
                    isAccountDeposits += 1
                End If
            End If
        Next

        ' Walks backwards so RemoveAt does not shift items not yet visited; every item must be a
        ' NameIdComboItem.
        For i As Integer = comboBoxAccount.Items.Count - 1 To 0 Step -1
            Dim nameId As NameIdComboItem = CType(comboBoxAccount.Items(i), NameIdComboItem)
            If Not nameId.Group = -1 Then
                ' An item is removed when it belongs to the currency (or deposit) group, the
                ' debtor has no account of that type, and the caller did not pass that same group
                ' in groupAccountEnum. Example: a debtor with only deposit accounts and the
                ' default -1 loses the currency items and keeps the deposit ones.
                If ((nameId.Group = AccountingGroupsEnum.AccountsWithCurrency AndAlso isAccountCurrency = 0 AndAlso Not groupAccountEnum = AccountingGroupsEnum.AccountsWithCurrency) Or _
                    (nameId.Group = AccountingGroupsEnum.AccountsDeposit AndAlso isAccountDeposits = 0 AndAlso Not groupAccountEnum = AccountingGroupsEnum.AccountsDeposit)) Then
                    comboBoxAccount.Items.RemoveAt(i)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Lists debtor accounts as "bank full name - account", optionally after a blank first item
    ''' with Guid.Empty. The item whose id equals selectedId is selected.
    ''' </summary>
    Public Shared Sub FillDeptorAccountCombo(ByVal comboBox As ComboBox, ByVal addEmptyItem As Boolean, ByVal deptorId As Guid, Optional ByVal selectedId As Guid = Nothing)
        comboBox.Items.Clear()

        If addEmptyItem Then
            comboBox.Items.Add(New NameIdComboItem(Guid.Empty, String.Empty))
        End If

        Dim itemIndex As Integer = -1
        Dim currentIndex As Integer

        For Each r As DeptorAccountDS.DeptorAccountRow In DeptorAccountBO.GetByDeptorId(deptorId).DeptorAccount
            ' Items.Add returns the new index, which is remembered when the id matches.
            currentIndex = comboBox.Items.Add(New NameIdComboItem(r.deptor_account_id, r.bank_fullname & " - " & r.account))
            If r.deptor_account_id = selectedId Then
                itemIndex = currentIndex
            End If
        Next
        ' -1 clears the selection when nothing matched; the blank item is never chosen here
        ' because it is added outside the loop.
        comboBox.SelectedIndex = itemIndex
    End Sub

    ''' <summary>
    ''' Guid.Empty skips the search and goes straight to defaultIndex. The default is applied only
    ''' if Count exceeds it: with 3 items, defaultIndex 5 changes nothing, while the default -1
    ''' clears the selection.
    ''' </summary>
    Public Shared Sub SelectNameGuidComboItem(ByVal comboBox As ComboBox, ByVal selectedId As Guid, Optional ByVal defaultIndex As Integer = -1)
        Dim currentItem As NameIdComboItem
        Dim item As NameIdComboItem = Nothing

        If Not selectedId = Guid.Empty Then
            '  ищем объект по идентификатору
            For Each obj As Object In comboBox.Items
                ' Only works on combos filled with NameIdComboItem; CreditorClaimComboItem entries
                ' would fail this cast.
                currentItem = CType(obj, NameIdComboItem)
                If currentItem.ID = selectedId Then
                    item = currentItem
                    Exit For
                End If
            Next
        End If

        If Not IsNothing(item) Then
            '  нашли - устанавливаем
            comboBox.SelectedItem = item
        Else
            If comboBox.Items.Count > defaultIndex Then
                comboBox.SelectedIndex = defaultIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Header items carry Guid.Empty ids and an empty creditor name. A grouped claim carries the
    ''' registry ids of all group members in RegistryIdList and their joined names in
    ''' CreditorNameText.
    ''' </summary>
    Public NotInheritable Class CreditorClaimComboItem
        Friend RegistryID As Guid
        Friend RegistryIdList As List(Of Guid)
        Friend ClaimID As Guid
        Friend Name As String
        Friend ClaimGroupId As Guid
        Friend CreditorNameText As String
        Public Sub New(ByVal itemId As Guid, ByVal itemRegistryIds As List(Of Guid), ByVal itemClaimId As Guid, ByVal itemName As String, ByVal itemClaimGroupId As Guid, ByVal creditorName As String)
            Me.RegistryID = itemId
            Me.RegistryIdList = itemRegistryIds
            Me.ClaimID = itemClaimId
            Me.Name = itemName
            Me.ClaimGroupId = itemClaimGroupId
            Me.CreditorNameText = creditorName
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' Queries claims into a new dataset. With includeOnly, only rows where include is true and
    ''' is_archive is false are kept; otherwise every row is kept. If any row remains, a header is
    ''' added, then one item per row without claim_ref_id. The header is added even when every
    ''' remaining row has claim_ref_id.
    ''' </summary>
    Private Shared Sub AddCreditorClaimItems(ByVal comboBox As ComboBox, ByVal managerProcId As Guid, ByVal groupTitle As Byte, ByVal includeTypeSelectedIndex As Byte, ByVal group_title_txt As String, Optional ByVal includeOnly As Boolean = True)
        Dim r_ds As New CreditorRegistryDS
        CreditorClaimBO.GetList(managerProcId, groupTitle, includeTypeSelectedIndex, r_ds, False, Nothing)
        Dim cc As CreditorRegistryDS.CreditorClaimRow
        ' IIf evaluates both Select calls before choosing one; the chosen DataRow array is cast
        ' back to typed rows.
        Dim rws() As CreditorRegistryDS.CreditorClaimRow = CType(IIf(includeOnly, _
                                                                     r_ds.CreditorClaim.Select("include = True AND is_archive=False"), _
                                                                     r_ds.CreditorClaim.Select), CreditorRegistryDS.CreditorClaimRow())
        If rws.Count > 0 Then
            ' id_list records claim groups already emitted, so each group gives one item at its
            ' first member's position. regIdList is one empty list shared by the header and every
            ' ungrouped item.
            Dim id_list As New List(Of Guid)
            Dim regIdList As New List(Of Guid)
            comboBox.Items.Add(New CreditorClaimComboItem(Guid.Empty, regIdList, Guid.Empty, group_title_txt, Guid.Empty, String.Empty))

            For Each cc In rws
                If cc.Isclaim_ref_idNull Then
                    Dim claimNumStr As String = String.Empty
                    If Not cc.Isclaim_noNull Then
                        claimNumStr = CType(cc.claim_no, String)

                    End If
                    If cc.Isclaim_group_idNull() Then
                        ' Four leading spaces indent claims under their header; claim_no 12 with
                        ' name X gives "    №12, X", and a null claim_no leaves "    №, X".
                        comboBox.Items.Add(New CreditorClaimComboItem(cc.registry_id, regIdList, cc.claim_id, String.Format("    №{1}, {0}", cc._name, claimNumStr), Guid.Empty, cc._name))
                    Else
                        'Обрабатываем элемент
                        Dim claimGroupId As Guid = cc.claim_group_id
                        ' The first row seen for a group supplies registry_id, claim_id and
                        ' claim_no. subList gathers every row in rws with that group id, including
                        ' rows that have claim_ref_id. Names are joined with "; ", so members A
                        ' and B show "A; B".
                        If id_list.FindIndex(Function(p) p = claimGroupId) = -1 Then
                            id_list.Add(claimGroupId)
                            Dim subList As List(Of CreditorRegistryDS.CreditorClaimRow) = rws.Where(Function(f) (Not f.Isclaim_group_idNull() AndAlso f.claim_group_id = claimGroupId)).ToList()
                            Dim subListRegId As List(Of Guid) = subList.Select(Function(p) p.registry_id).ToList()
                            Dim joinName As String = String.Empty
                            For Each item In subList
                                If Not String.IsNullOrEmpty(joinName) Then
                                    joinName &= "; "
                                End If
                                joinName &= item._name
                            Next
                            comboBox.Items.Add(New CreditorClaimComboItem(cc.registry_id, subListRegId, cc.claim_id, String.Format("    №{1}, {0}", joinName, claimNumStr), claimGroupId, joinName))
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same loading and grouping as AddCreditorClaimItems, but the results go into serializable
    ''' items without a header. An empty list is returned when no rows match; exceptions propagate
    ''' to the caller.
    ''' </summary>
    Private Shared Function GetCreditorClaimItems(ByVal managerProcId As Guid, ByVal groupTitle As Byte, ByVal includeTypeSelectedIndex As Byte, ByVal group_title_txt As String, Optional ByVal includeOnly As Boolean = True) As IList(Of CreditorClaimSerializeItem)
        Dim r_ds As New CreditorRegistryDS
        Dim cc As CreditorRegistryDS.CreditorClaimRow
        Dim crDsList As New List(Of CreditorClaimSerializeItem)()
        Try

            CreditorClaimBO.GetList(managerProcId, groupTitle, includeTypeSelectedIndex, r_ds, False, Nothing)
            Dim rws() As CreditorRegistryDS.CreditorClaimRow = CType(IIf(includeOnly, _
                                                                     r_ds.CreditorClaim.Select("include = True AND is_archive=False"), _
                                                                     r_ds.CreditorClaim.Select), CreditorRegistryDS.CreditorClaimRow())

            If rws.Count = 0 Then Return crDsList

            Dim id_list As New List(Of Guid)
            Dim regIdList As New List(Of Guid)

            For Each cc In rws
                ' Keeps rows that are included, whose status is null or not 1, and that have no
                ' claim_ref_id. The include test also applies when includeOnly is false.
                If cc.include AndAlso Not (Not cc.IsstatusNull AndAlso cc.status = 1) AndAlso cc.Isclaim_ref_idNull Then
                    Dim claimNumStr As String = String.Empty
                    Dim claimNum As Integer = 0
                    If Not cc.Isclaim_noNull Then
                        claimNumStr = CType(cc.claim_no, String)
                        ' A null claim_no leaves claimNum 0, which is passed on as the string "0",
                        ' so those items sort first in the OrderBy calls.
                        claimNum = CInt(cc.claim_no)
                    End If
                    If cc.Isclaim_group_idNull Then
                        crDsList.Add(New CreditorClaimSerializeItem(cc.registry_id, regIdList, cc.claim_id, String.Format("№{1}, {0}", cc._name, claimNumStr), Guid.Empty, cc._name, CStr(claimNum)))
                    Else
                        'Обрабатываем элемент
                        Dim claimGroupId As Guid = cc.claim_group_id
                        If id_list.FindIndex(Function(p) p = claimGroupId) = -1 Then
                            id_list.Add(claimGroupId)
                            ' subList is drawn from rws without the include and status test above,
                            ' so the joined name can contain rows that were skipped individually.
                            Dim subList As List(Of CreditorRegistryDS.CreditorClaimRow) = rws.Where(Function(f) (Not f.Isclaim_group_idNull() AndAlso f.claim_group_id = claimGroupId)).ToList()
                            Dim subListRegId As List(Of Guid) = subList.Select(Function(p) p.registry_id).ToList()
                            Dim joinName As String = String.Empty
                            For Each item In subList
                                If Not String.IsNullOrEmpty(joinName) Then
                                    joinName &= "; "
                                End If
                                joinName &= item._name
                            Next

                            crDsList.Add(New CreditorClaimSerializeItem(cc.registry_id, subListRegId, cc.claim_id, String.Format("№{1}, {0}", joinName, claimNumStr), claimGroupId, joinName, CStr(claimNum)))
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw

        End Try

        Return crDsList
    End Function

    ''' <summary>
    ''' JSON shape with explicitly named properties; the parameterless constructor lets
    ''' Newtonsoft.Json create instances when deserializing.
    ''' </summary>
    Public Class CreditorClaimSerializeItem
        <JsonProperty("RegistryId")>
        Public Property RegistryId As Guid
        <JsonProperty("RegistryIdList")>
        Public Property RegistryIdList As List(Of Guid)
        <JsonProperty("ClaimId")>
        Public Property ClaimId As Guid
        <JsonProperty("Name")>
        Public Property Name As String
        <JsonProperty("ClaimGroupId")>
        Public Property ClaimGroupId As Guid
        <JsonProperty("CreditorNameText")>
        Public Property CreditorNameText As String
        <JsonProperty("ClaimNo")>
        Public Property ClaimNo As Integer

        Public Sub New()
        End Sub

        Public Sub New(
            ByVal itemId As Guid,
            ByVal itemRegistryIds As List(Of Guid),
            ByVal itemClaimId As Guid,
            ByVal itemName As String,
            ByVal itemClaimGroupId As Guid,
            ByVal creditorName As String,
            ByVal itemClaimNo As String)
            Me.RegistryId = itemId
            Me.RegistryIdList = itemRegistryIds
            Me.ClaimId = itemClaimId
            Me.Name = itemName
            Me.ClaimGroupId = itemClaimGroupId
            Me.CreditorNameText = creditorName
            ' ClaimNo is parsed back from the string with CInt; GetCreditorClaimItems always
            ' passes digits, but a non-numeric string here would throw InvalidCastException.
            Me.ClaimNo = CInt(itemClaimNo)
        End Sub
    End Class

End Class

End Namespace
