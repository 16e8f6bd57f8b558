' Backs the specialist team tab of a manager procedure form, and is marked ComVisible so COM
' clients can call its public members. GetContentForTab sends the whole tab as JSON: every team
' row of the current procedure, mapped through ToTeamItem. Add, Edit and Clone each return one
' item in that same JSON shape, or an empty string when nothing changed. DeleteManProcTeam asks
' the user to confirm, then reports the outcome as a Boolean.
Imports OBVEVO.Data
Imports log4net
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.ManagerProcedureSerialization
Imports Newtonsoft.Json
Imports OBVEVO.WebForms.Interfaces
Imports System.Linq

Namespace ManagerProcedureForms
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class ManProcTeamController
        Inherits ManagerProcedureTabBase
        Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab)

        ''' <summary>
        ''' Shared logger; only the error path of DeleteManProcTeam writes to it.
        ''' </summary>
        Private Shared _log As ILog = log4net.LogManager.GetLogger(GetType(ManProcTeamController))
        Public Sub New(_parent As Form,
                procedureRow As ManagerProcedureDS.ManagerProcedureRow,
                       deptorRow As DeptorDS.DeptorRow, managerRow As ManagerDS.ManagerRow)
            MyBase.New(_parent, procedureRow, deptorRow, managerRow)

        End Sub

        ''' <summary>
        ''' This key is the same literal that TabReady passes to SetTabReady, so the two strings
        ''' must be changed together.
        ''' </summary>
        Public Function GetTabName() As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).GetTabName
            Return "manProcTeam"
        End Function

        Public Function GetContentForTab() As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).GetContentForTab
            ' IsProPlus is converted through its string form, so CBool only succeeds when that
            ' text reads as a Boolean, such as "True" or "False".
            Dim teamTab = New ManProcTeamTab With {
                    .IsEnterprise = CBool(IsProPlus.ToString()),
                    .Team = GetTeamItems()
                }
            teamTab.ProcedureType.Title = ManProc.p_readablename
            teamTab.ProcedureType.ShortTitle = ManProc.p_shortname

            Return JsonConvert.SerializeObject(teamTab)
        End Function

        Public Sub TabReady() Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).TabReady
            Parent.SetTabReady("manProcTeam")
        End Sub

        Public Function AddNewManProcTeam() As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).AddNewManProcTeam
            ' Guid.Empty as the team id opens the properties dialog for a new record;
            ' EditManProcTeam passes the existing id instead.
            Using dialog = New ProcedureTeamPropsForm(ManProc.manproc_id, Guid.Empty)
                Dim screenName = "Свойства привлеченного специалиста — Новый"
                OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(screenName)
                Dim teamItem = New ManProcTeamItem()
                dialog.ShowDialog()

                If dialog.DialogResult = DialogResult.OK Then

                    ' After OK, only the first row of the dialog's saved dataset is read, and it
                    ' is mapped like the rows in GetContentForTab.
                    Dim teamRow = dialog._savedTeamData.ManagerProcedureTeam(0)

                    Return JsonConvert.SerializeObject(ToTeamItem(teamRow))
                Else
                    ' An empty string tells the caller that the dialog was cancelled and there is
                    ' no item to insert.
                    Return ""
                End If
            End Using
        End Function

        Public Function EditManProcTeam(teamId As String) As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).EditManProcTeam
            ' New Guid throws FormatException for text that is not a GUID, and this method has no
            ' handler, so the exception reaches the caller.
            Using dialog = New ProcedureTeamPropsForm(ManProc.manproc_id, New Guid(teamId))

                Dim teamItem = New ManProcTeamItem()

                dialog.ShowDialog()

                If dialog.DialogResult = DialogResult.OK Then

                    Dim teamRow = dialog._savedTeamData.ManagerProcedureTeam(0)

                    Return JsonConvert.SerializeObject(ToTeamItem(teamRow))
                Else
                    Return ""
                End If
            End Using

        End Function

        Public Function DeleteManProcTeam(teamId As String) As Boolean Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).DeleteManProcTeam
            Try
                Dim teamRow = _
                    BO.ManagerProcedureTeamBO.GetById(New Guid(teamId)).
                    ManagerProcedureTeam.FirstOrDefault()
                ' If the row is no longer found, the method returns False without prompting the
                ' user.
                If teamRow Is Nothing Then
                    Return False
                End If

                ' Linked claims are loaded before the delete so that the warning and the later
                ' cleanup use the same result.
                Dim claims As CreditorRegistryDS = BO.CreditorClaimBO.GetByManProcTeamId(New Guid(teamId))
                ' The longer warning appears when the row is flagged is_create_cur_claim or when
                ' linked claims exist; in both cases the claims themselves are kept.
                If teamRow.is_create_cur_claim OrElse claims.CreditorClaim.Any() Then
                    Dim message As String
                    message = String.Format("По привлеченному специалисту имеются связанные текущие требования, " &
                            "они удалены не будут.{0}" &
                            "При необходимости вручную удалите связанные записи о текущих требованиях в разделе Денежные операции.{0}{0}" &
                            "Вы уверены, что хотите удалить специалиста из списка?", vbCrLf)
                    If Not Alert.YesNo(, message) Then
                        Return False
                    End If
                Else
                    If Not Alert.YesNo(, "Вы уверены, что хотите удалить специалиста из списка?") Then
                        Return False
                    End If
                End If

                ' Claim references are cleared only after a successful delete, and only when
                ' claims were found; a row that is flagged but has no claims skips the clearing
                ' call.
                If BO.ManagerProcedureTeamBO.Delete(teamRow.team_id) Then
                    If claims.CreditorClaim.Any() Then
                        BO.CreditorClaimBO.CleareManagerProcedureTeamIdByTeamId(teamRow.team_id)
                    End If
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception

                Alert.Error("Произошла ошибка при удалении записи о привлеченном специалисте", ex)
                _log.ErrorFormat("Произошла ошибка при удалении записи о привлеченном специалисте: {0}", ex)
                Return False
            End Try
        End Function

        Public Function CloneManProcTeam(sourceId As String) As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).CloneManProcTeam
            Dim sourceTeam As ManagerProcedureTeamDS = BO.ManagerProcedureTeamBO.GetById(New Guid(sourceId))
            Dim newTeam = New ManagerProcedureTeamDS
            Dim newRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow = BO.ManagerProcedureTeamBO.NewManagerProcedureTeamRow(newTeam)
            ' The new row is created before the source is checked; when the source is missing, the
            ' new row is simply discarded.
            Dim _tmr As ManagerProcedureTeamDS.ManagerProcedureTeamRow = sourceTeam.ManagerProcedureTeam.FirstOrDefault
            If _tmr Is Nothing Then
                Alert.Warning(, "Ошибка при получении записи привлеченного специалиста")
                Return String.Empty
            End If

            ' The BO copies the source fields into newRow and returns the row to use from here on.
            newRow = BO.ManagerProcedureTeamBO.CloneManProcTeam(_tmr, newRow)

            newTeam.ManagerProcedureTeam.AddManagerProcedureTeamRow(newRow)
            ' The returned JSON is built from the in-memory row, not re-read after Create.
            BO.ManagerProcedureTeamBO.Create(newTeam)
            Return JsonConvert.SerializeObject(ToTeamItem(newRow))
        End Function

        Public Sub OpenInstructions() Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).OpenInstructions
            ' Opens the help page with the system's default handler.
            System.Diagnostics.Process.Start("https://help.example/ama.php?id=28")
        End Sub

        Public Function GetTeamItems() As List(Of ManProcTeamItem)
            ' Every team row of the current procedure is mapped in dataset order; an empty result
            ' gives an empty list, not Nothing.
            Dim teamData = BO.ManagerProcedureTeamBO.GetAll(ManProc.manproc_id)

            Dim items = New List(Of ManProcTeamItem)()

            For Each teamRow In teamData.ManagerProcedureTeam

                Dim item = New ManProcTeamItem()
                ' The item created on the line above is replaced by the mapped one.
                item = ToTeamItem(teamRow)
                items.Add(item)
            Next

            Return items
        End Function

        ''' <summary>
        ''' Builds the display record; any column that is null leaves the matching property at its
        ''' default.
        ''' </summary>
        Public Function ToTeamItem(tmr As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As ManProcTeamItem
            Dim item = New ManProcTeamItem
            item.Id = tmr.team_id
            item.ContactName = tmr.fullname

            If Not tmr.Isstarting_dateNull Then
                ' Dates use the current culture's short date pattern.
                item.DateOfConclusionOfTheContract = tmr.starting_date.ToShortDateString
            End If


            ' Grouped thousands with two decimals, so 12345.5 shows as "12,345.50" under en-US
            ' separators; other cultures use their own separators.
            Dim numberFormat = "#,0.00"

            If Not tmr.Ispayment_typeNull Then
                ' Type 0 shows the amount, type 1 adds a per-hour suffix, and types 2 and 3 show
                ' fixed text whatever the amount; any other value leaves Payment unset.
                Select Case tmr.payment_type
                    Case 0 'Фиксированная
                        If Not tmr.IsamountNull Then
                            item.Payment = Format(Convert.ToDouble(tmr.amount), numberFormat)
                        End If
                    Case 1 'Почасовая
                        If Not tmr.IsamountNull Then
                            item.Payment = Format(Convert.ToDouble(tmr.amount), numberFormat) & " руб./час"
                        End If
                    Case 2 'По выполненным работам 
                        item.Payment = "В зависимости от выполненных работ, согласно актам"
                    Case 3 'По оказанным услугам
                        item.Payment = "В зависимости от оказанных услуг, согласно актам"
                End Select
            Else 'для старых записей без заполненных новых полей
                'создаются фиксированные выплаты
                If Not tmr.IsamountNull Then
                    item.Payment = Format(Convert.ToDouble(tmr.amount), numberFormat)
                End If
            End If

            ' An explicit expiration date takes precedence; the free-text description is used only
            ' when the date is null.
            If Not tmr.Isexpiration_dateNull Then
                item.EndOfTheContract = tmr.expiration_date.ToShortDateString
            ElseIf Not tmr.Isexpiration_descNull Then
                item.EndOfTheContract = tmr.expiration_desc
            End If

            ' Any non-empty additional_contract text, even whitespace, marks the contract as
            ' extended.
            If Not tmr.Isadditional_contractNull AndAlso Not String.IsNullOrEmpty(tmr.additional_contract) Then
                item.ContractExtended = True
            Else
                item.ContractExtended = False
            End If

            Return item
        End Function
    End Class
End Namespace
