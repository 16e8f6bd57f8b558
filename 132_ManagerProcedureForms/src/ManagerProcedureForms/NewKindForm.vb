' A prompt dialog that asks for the name of a new item of a kind chosen by a one-letter type code,
' and creates it when closed with OK. The constructor loads existing names of that kind into the
' prompt's list and sets the title for the code. OnClosed dispatches on the same code: "C" creates
' a commitment with a non-voting flag, "G" creates a custom item group, and any other code creates
' an account category of that type.
Namespace ManagerProcedureForms
Public Class NewKindForm
    Inherits OBVEVO.Common.FormPromptParam

    Private ProcedureTypeLoc As String

    Public Sub New(ByVal ProcedureType As String, ByVal forConfig As Boolean)
        Dim ListValues As List(Of String) = GetValues(ProcedureType)

        ' A code outside the listed cases leaves the window title unchanged.
        If ProcedureType = "C" Then
            Text = "Новый вид обязательств"
        Else
            Select Case ProcedureType
                Case "E"
                    Text = "Новый вид расходов"
                Case "I"
                    Text = "Новый источник поступлений"
                Case "D"
                    Text = "Новая цель расходов"
                Case "P"
                    Text = "Новый вид документа"
                Case "G"
                    Text = "Новая группа имущества"
            End Select
        End If

        SetListValues(ListValues)

        ProcedureTypeLoc = ProcedureType
        ' The input is prefilled with the title text.
        txtParam.Text = Text

        ' The non-voting checkbox is shown only in configuration mode and read only for "C".
        cbNonVoting.Visible = forConfig
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        MyBase.OnClosed(e)
        ' Nothing is created unless the dialog ended with OK and the trimmed name is not empty.
        If DialogResult <> Windows.Forms.DialogResult.OK Then Return
        Dim Name As String = txtParam.Text.Trim()
        If Name = String.Empty Then Return

        If ProcedureTypeLoc = "C" Then
            Dim cds As New OBVEVO.Data.CommitmentDS
            Dim dr As OBVEVO.Data.CommitmentDS.CommitmentRow = OBVEVO.Data.BO.CommitmentBO.NewCommitmentRow(cds)
            cds.Commitment.AddCommitmentRow(dr)
            OBVEVO.Data.DBCommon.SetDbValue(dr, "commitment_name", Name, OBVEVO.Data.DBCommon.DBTypeEnum.String)
            ' The checkbox value is passed as text and stored with the Boolean database type.
            OBVEVO.Data.DBCommon.SetDbValue(dr, "non_voting", CStr(cbNonVoting.Checked), OBVEVO.Data.DBCommon.DBTypeEnum.Boolean)
            OBVEVO.Data.BO.CommitmentBO.Create(cds, Nothing)
        ElseIf ProcedureTypeLoc = "G" Then
            Dim gds As New OBVEVO.Data.ItemGroupDS
            Dim gdr As OBVEVO.Data.ItemGroupDS.ItemGroupRow = OBVEVO.Data.BO.ItemGroupBO.NewItemGroupRow(gds)
            gds.ItemGroup.AddItemGroupRow(gdr)

            ' New groups are always personal-property, custom, type 0, kind 0, and not shown to
            ' all.
            gdr.name = Name
            gdr.is_personal_property_group = True
            gdr.group_type = 0
            gdr.iscustom = True
            gdr.kind = 0
            gdr.showall = False

            OBVEVO.Data.BO.ItemGroupBO.Create(gds)
        Else
            OBVEVO.Data.BO.AccountCategoryBO.Create(Name, ProcedureTypeLoc)
        End If
    End Sub

    ''' <summary>
    ''' Picks the source of existing names by code, mirroring the branches of OnClosed.
    ''' </summary>
    Private Shared Function GetValues(ByVal ProcedureType As String) As List(Of String)
        If ProcedureType = "C" Then
            Return (From row As OBVEVO.Data.CommitmentDS.CommitmentRow In OBVEVO.Data.BO.CommitmentBO.GetAll.Commitment Select row.commitment_name).ToList
        End If

        If ProcedureType = "G" Then
            Return GetValues(OBVEVO.Data.BO.ItemGroupBO.GetCustomGroupForPhysicList)
        End If

        Return GetValues(OBVEVO.Data.BO.AccountCategoryBO.GetByType(ProcedureType))
    End Function

    Private Shared Function GetValues(ByVal ds As OBVEVO.Data.AccountDS) As List(Of String)
        Return (From row As OBVEVO.Data.AccountDS.AccountCategoryRow In ds.AccountCategory Select row.category_name).ToList
    End Function
    Private Shared Function GetValues(ByVal ds As OBVEVO.Data.ItemGroupDS) As List(Of String)
        Return (From row As OBVEVO.Data.ItemGroupDS.ItemGroupRow In ds.ItemGroup Select row.name).ToList
    End Function
End Class
End Namespace
