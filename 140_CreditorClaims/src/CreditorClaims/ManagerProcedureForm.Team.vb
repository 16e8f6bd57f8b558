' Backs the tab of the manager procedure form that lists the specialists engaged in a procedure,
' and exposes the methods its script view calls. The tab content is built by reading every team
' row for the current procedure, converting each one through BuildTeamItem and serializing the
' result as JSON. Add, edit and clone each return a single item serialized the same way, so the
' view can insert or replace one entry. Add and edit rely on a modal properties dialog and read
' the saved row back from it, while delete asks for confirmation and detaches any linked creditor
' claims.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.Analytics
Imports Newtonsoft.Json
Imports log4net

Namespace CreditorClaims
    ''' <summary>
    ''' COM visibility lets the public members of this class be called through COM, which the
    ''' script-facing API below depends on.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class ManProcTeamTabPage
        Inherits ManagerProcedureTabBase
        Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab)

        ''' <summary>
        ''' Shared by all instances and written to only in the error path of DeleteManProcTeam.
        ''' </summary>
        Private Shared log As ILog = LogManager.GetLogger(GetType(ManProcTeamTabPage))

        Public Sub New(parentForm As Form, manProc As ManagerProcedureDS.ManagerProcedureRow, dpt As DeptorDS.DeptorRow, mngr As ManagerDS.ManagerRow)
            MyBase.New(parentForm, manProc, dpt, mngr)
        End Sub

#Region "Javascript API"

        Public Function GetTabName() As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).GetTabName
            ' Must match the literal that TabReady passes to SetTabReady, or the view and the
            ' parent form will refer to different tabs.
            Return "manProcTeam"
        End Function

        Public Function GetContentForTab() As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).GetContentForTab
            Dim teamSerialization As New ManProcTeamTab
            ' IsEnterprise is converted through its string form, so CBool must be able to read
            ' that text as True or False, otherwise an InvalidCastException is raised.
            teamSerialization.IsEnterprise = CBool(IsEnterprise.ToString())
            teamSerialization.Team = BuildTeamList()
            ' ProcedureType is assigned into without being created here, so a new ManProcTeamTab
            ' must already hold an instance.
            teamSerialization.ProcedureType.Title = ManProc.p_readablename
            teamSerialization.ProcedureType.ShortTitle = ManProc.p_shortname

            Return JsonConvert.SerializeObject(teamSerialization)
        End Function

        Public Sub TabReady() Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).TabReady
            Parent.SetTabReady("manProcTeam")
        End Sub

        ''' <summary>
        ''' Добавление новой записи о LORDATEC
        ''' </summary>
        ''' <returns>Серилизация новой записи</returns>
        Public Function AddNewManProcTeam() As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).AddNewManProcTeam
            Dim resultSerialization As String
            ' Guid.Empty is passed instead of an existing id, unlike EditManProcTeam. The Using
            ' block disposes the dialog only after its saved data has been read.
            Using teamDetailsFormNew As New ProcedureTeamPropsForm(ManProc.manproc_id, Guid.Empty)
            Dim loc As String = "Свойства привлеченного специалиста — Новый"
            GoogleAnalytics.Instance().SendScreen(loc)
            Dim teamItem As New ManProcTeamItem
            teamDetailsFormNew.ShowDialog()
            If teamDetailsFormNew.DialogResult = DialogResult.OK Then
                Dim returnedTeamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow
                ' Takes the first row of the dialog's saved data, so an OK result must leave at
                ' least one row there or the index throws.
                returnedTeamRow = teamDetailsFormNew._savedTeamData.ManagerProcedureTeam(0)
                resultSerialization = JsonConvert.SerializeObject(BuildTeamItem(returnedTeamRow))
            Else
                ' An empty string tells the script that the dialog was cancelled and there is
                ' nothing to insert.
                resultSerialization = ""
            End If
            End Using

            Return resultSerialization
        End Function

        ''' <summary>
        ''' Изменение записи о LORDATEC
        ''' </summary>
        ''' <param name="teamId">Id Записи</param>
        ''' <returns>Серилизация измененной записи</returns>
        Public Function EditManProcTeam(teamId As String) As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).EditManProcTeam
            Dim resultSerialization As String
            ' teamId must be valid GUID text. A FormatException here is not caught in this method
            ' and reaches the caller.
            Using teamDetailsFormEdit As New ProcedureTeamPropsForm(ManProc.manproc_id, New Guid(teamId))
            Dim teamItem As New ManProcTeamItem
            teamDetailsFormEdit.ShowDialog()
            If teamDetailsFormEdit.DialogResult = DialogResult.OK Then
                Dim returnedTeamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow
                returnedTeamRow = teamDetailsFormEdit._savedTeamData.ManagerProcedureTeam(0)
                resultSerialization = JsonConvert.SerializeObject(BuildTeamItem(returnedTeamRow))
            Else
                resultSerialization = ""
            End If
            End Using
            Return resultSerialization
        End Function

        ''' <summary>
        ''' Удаление записи о LORDATEC
        ''' </summary>
        ''' <param name="teamId">Id Записи</param>
        ''' <returns>Успешное/неуспешное удаление</returns>
        Public Function DeleteManProcTeam(teamId As String) As Boolean Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).DeleteManProcTeam
            Dim result As Boolean
            Try
                ' Parsing happens inside the Try, so a malformed id ends in the error alert and a
                ' False result rather than an exception.
                Dim managerProcedureTeamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow = ManagerProcedureTeamBO.GetById(New Guid(teamId)).ManagerProcedureTeam.FirstOrDefault()
                If managerProcedureTeamRow Is Nothing Then
                    Return False
                End If
                Dim creditorByManProcTeamId As CreditorRegistryDS = CreditorClaimBO.GetByManProcTeamId(New Guid(teamId))
                ' The longer warning appears if the row is flagged as having created a current
                ' claim, or if any creditor claim still references this team id.
                If managerProcedureTeamRow.is_create_cur_claim OrElse creditorByManProcTeamId.CreditorClaim.Any Then

                    Dim question As String = $"По привлеченному специалисту имеются связанные текущие требования, они удалены не будут.{vbNewLine}При необходимости вручную удалите связанные записи о текущих требованиях в разделе Денежные операции.{vbNewLine}{vbNewLine}Вы уверены, что хотите удалить специалиста из списка?"
                    If Alert.YesNo(Nothing, question) = False Then
                        Return False
                    End If
                Else
                    If Alert.YesNo(Nothing, "Вы уверены, что хотите удалить специалиста из списка?") = False Then
                        Return False
                    End If
                End If
                ' References in the claims are cleared only after the delete succeeds, so a failed
                ' delete leaves the links intact.
                If ManagerProcedureTeamBO.Delete(managerProcedureTeamRow.team_id) Then
                    If creditorByManProcTeamId.CreditorClaim.Any Then
                        CreditorClaimBO.CleareManagerProcedureTeamIdByTeamId(managerProcedureTeamRow.team_id, Nothing)
                    End If
                    result = True
                Else
                    result = False
                End If
            Catch ex As Exception
                ' The error is both shown to the user and logged, and the method then returns
                ' False.
                Alert.[Error]("Произошла ошибка при удалении записи о привлеченном специалисте", ex)
                log.Error("Произошла ошибка при удалении записи о привлеченном специалисте: ", ex)
                result = False
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Клонирование записи о LORDATEC
        ''' </summary>
        ''' <param name="teamId">Id записи</param>
        ''' <returns>Серилизация клонированной записи</returns>
        Public Function CloneManProcTeam(teamId As String) As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).CloneManProcTeam
            ' This method has no Try, so an invalid teamId throws to the caller.
            Dim managerProcedureTeam = ManagerProcedureTeamBO.GetById(New Guid(teamId))
            Dim newmanagerProcedureTeamDs As New ManagerProcedureTeamDS
            Dim newmanagerProcedureTeamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow =
                    ManagerProcedureTeamBO.NewManagerProcedureTeamRow(newmanagerProcedureTeamDs)
            Dim managerProcedureTeamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow =
                    managerProcedureTeam.ManagerProcedureTeam.FirstOrDefault()
            If managerProcedureTeamRow Is Nothing Then
                Alert.Warning(Nothing, "Ошибка при получении записи привлеченного специалиста")
                Return String.Empty
            End If
            ' The business object fills the fresh row from the source row. The row it returns is
            ' the one added, persisted and serialized.
            newmanagerProcedureTeamRow = ManagerProcedureTeamBO.CloneManProcTeam(managerProcedureTeamRow, newmanagerProcedureTeamRow)
            newmanagerProcedureTeamDs.ManagerProcedureTeam.AddManagerProcedureTeamRow(newmanagerProcedureTeamRow)
            ' The result of Create is not checked, so the clone is serialized and returned
            ' whatever the outcome of the save.
            ManagerProcedureTeamBO.Create(newmanagerProcedureTeamDs, Nothing)
            Dim resultSerialization As String = JsonConvert.SerializeObject(BuildTeamItem(newmanagerProcedureTeamRow))
            Return resultSerialization
        End Function

        ''' <summary>
        ''' Открытие видеоинструкции
        ''' </summary>
        Public Sub OpenInstructions() Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).OpenInstructions
            ' Opens the help address with the system's default handler.
            Process.Start("https://help.vendor.example/ama.php?id=28")
        End Sub

#End Region

        ''' <summary>
        ''' Produces one item per team row of the current procedure, in the order the rows are
        ''' returned. With no rows the list is empty and serializes as [].
        ''' </summary>
        Public Function BuildTeamList() As List(Of ManProcTeamItem)
            Dim team = ManagerProcedureTeamBO.GetAll(ManProc.manproc_id)
            Dim teamList As New List(Of ManProcTeamItem)
            For Each row In team.ManagerProcedureTeam
                Dim teamItem As New ManProcTeamItem
                teamItem = BuildTeamItem(row)
                teamList.Add(teamItem)
            Next
            Return teamList
        End Function

        Public Function BuildTeamItem(row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As ManProcTeamItem
            Dim teamItem = New ManProcTeamItem

            teamItem.Id = row.team_id
            teamItem.ContactName = row.fullname
            ' Short date formatting follows the current culture's pattern.
            If Not row.Isstarting_dateNull Then teamItem.DateOfConclusionOfTheContract = row.starting_date.ToShortDateString()

            ' Separators come from the current culture. For example, 12345.5 becomes 12,345.50
            ' where the group separator is a comma and the decimal separator is a dot.
            Dim numberFormat As String = "#,0.00"
            If Not row.Ispayment_typeNull Then
                ' 0 shows the bare amount, 1 shows the amount with a per-hour rouble suffix, and 2
                ' and 3 show fixed texts that refer to acts. Any other value leaves Payment unset,
                ' and 0 or 1 with a null amount do the same.
                Select Case row.payment_type
                    Case 0
                        If Not row.IsamountNull Then teamItem.Payment = Format(Convert.ToDouble(row.amount), numberFormat)
                    Case 1
                        If Not row.IsamountNull Then teamItem.Payment = Format(Convert.ToDouble(row.amount), numberFormat) & " руб./час"
                    Case 2
                        teamItem.Payment = "В зависимости от выполненных работ, согласно актам"
                    Case 3
                        teamItem.Payment = "В зависимости от оказанных услуг, согласно актам"
                End Select

            Else
                ' When no payment type is stored, the amount is still shown in the same format as
                ' type 0.
                If Not row.IsamountNull Then teamItem.Payment = Format(Convert.ToDouble(row.amount), numberFormat)
            End If

            ' A stored expiration date takes precedence over the descriptive text. If both are
            ' null, EndOfTheContract stays unset.
            If Not row.Isexpiration_dateNull Then
                teamItem.EndOfTheContract = row.expiration_date.ToShortDateString()
            ElseIf Not row.Isexpiration_descNull Then
                teamItem.EndOfTheContract = row.expiration_desc
            End If

            ' Any non-empty additional contract text, including text made only of whitespace,
            ' marks the contract as extended.
            If Not row.Isadditional_contractNull() AndAlso Not String.IsNullOrEmpty(row.additional_contract) Then
                teamItem.ContractExtended = True
            Else
                teamItem.ContractExtended = False
            End If
            Return teamItem

        End Function

    End Class
End Namespace
