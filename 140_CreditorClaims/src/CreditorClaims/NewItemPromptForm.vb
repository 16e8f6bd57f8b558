' Asks for the name of a new reference item whose kind is given by a one-letter type code, listing
' the existing names of that kind. If the dialog closes with OK, it creates the item. The
' constructor sets the title from the code, fills the list through GetItemNames and copies the
' title into the input box. OnClosed then saves a commitment for C, a personal-property item group
' for G, and an account category for any other code.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace CreditorClaims
Public Class NewItemPromptForm
    Inherits FormPromptParam

    Private m_itemType As String

    Public Sub New(ByVal itemType As String, ByVal showNonVoting As Boolean)
        Dim values As List(Of String) = GetItemNames(itemType)
        ' Codes C, E, I, D, P and G get their own titles; any other code keeps the base form's
        ' title.
        If itemType = "C" Then
            Me.Text = "Новый вид обязательств"
        Else
            Select Case itemType
                Case "E"
                    Me.Text = "Новый вид расходов"
                Case "I"
                    Me.Text = "Новый источник поступлений"
                Case "D"
                    Me.Text = "Новая цель расходов"
                Case "P"
                    Me.Text = "Новый вид документа"
                Case "G"
                    Me.Text = "Новая группа имущества"
            End Select
        End If
        MyBase.SetListValues(values)
        m_itemType = itemType
        ' The title doubles as the default input, so accepting without editing creates an item
        ' named after the title.
        txtParam.Text = Me.Text
        ' The non-voting flag is read only on the C path in OnClosed.
        cbNonVoting.Visible = showNonVoting
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        MyBase.OnClosed(e)
        If MyBase.DialogResult = DialogResult.OK Then
            Dim itemName As String = txtParam.Text.Trim()
            ' A name that is blank after trimming creates nothing.
            If itemName <> String.Empty Then
                If m_itemType = "C" Then
                    Dim commitmentData As New CommitmentDS()
                    Dim commitmentRow As CommitmentDS.CommitmentRow = CommitmentBO.NewCommitmentRow(commitmentData)
                    commitmentData.Commitment.AddCommitmentRow(commitmentRow)
                    DBCommon.SetDbValue(commitmentRow, "commitment_name", itemName, DBCommon.DBTypeEnum.[String])
                    ' The checkbox state is passed as the string form of the Boolean, with Boolean
                    ' given as the target database type.
                    DBCommon.SetDbValue(commitmentRow, "non_voting", CStr(cbNonVoting.Checked), DBCommon.DBTypeEnum.[Boolean])
                    CommitmentBO.Create(commitmentData, Nothing)
                    Return
                End If
                If m_itemType = "G" Then
                    Dim groupData As New ItemGroupDS()
                    Dim groupRow As ItemGroupDS.ItemGroupRow = ItemGroupBO.NewItemGroupRow(groupData)
                    groupData.ItemGroup.AddItemGroupRow(groupRow)
                    groupRow.name = itemName
                    ' New groups are always custom personal-property groups with type and kind 0
                    ' and showall off.
                    groupRow.is_personal_property_group = True
                    groupRow.group_type = 0
                    groupRow.iscustom = True
                    groupRow.kind = 0
                    groupRow.showall = False
                    ItemGroupBO.Create(groupData)
                    Return
                End If
                ' Every code other than C and G reaches this line; those two return early after
                ' creating their own records.
                AccountCategoryBO.Create(itemName, m_itemType)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Names come from commitments for C, custom groups for G, and account categories of the given
    ''' type otherwise; the overloads below project each table's name column into a list.
    ''' </summary>
    Private Shared Function GetItemNames(ByVal itemType As String) As List(Of String)
        Dim result As List(Of String)
        If itemType = "C" Then
            Dim commitments As CommitmentDS.CommitmentDataTable = CommitmentBO.GetAll().Commitment
            result = commitments.Select(Function(row) row.commitment_name).ToList()
        ElseIf itemType = "G" Then
            result = GetItemNames(ItemGroupBO.GetCustomGroupForPhysicList())
        Else
            result = GetItemNames(AccountCategoryBO.GetByType(itemType))
        End If
        Return result
    End Function

    Private Shared Function GetItemNames(ByVal accountData As AccountDS) As List(Of String)
        Dim categories As AccountDS.AccountCategoryDataTable = accountData.AccountCategory
        Return categories.Select(Function(row) row.category_name).ToList()
    End Function

    Private Shared Function GetItemNames(ByVal groupData As ItemGroupDS) As List(Of String)
        Dim groups As ItemGroupDS.ItemGroupDataTable = groupData.ItemGroup
        Return groups.Select(Function(row) row.name).ToList()
    End Function
End Class
End Namespace
