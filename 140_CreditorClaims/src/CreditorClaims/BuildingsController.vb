' Drives a building list whose commands create, edit and delete buildings. Each command is first
' allowed or refused by EnabledCommand, and only then run by DoCommand. Whether commands are
' allowed depends on the current selection, the builder flag on AMAState, and a procedure-access
' flag fixed in the constructor. Deleting a building first looks for creditor claims and builders'
' assemblies that refer to it, and only deletes buildings with no such link. For each building it
' keeps, it writes the reasons to a temporary file and then shows that file to the user.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports UIBase = OBVEVO.UIBase

Namespace CreditorClaims
Public Class BuildingsController
    Inherits RegistryBuildingsController

    ''' <summary>
    ''' Set once in the constructor: outside enterprise mode it is always True, otherwise it holds
    ''' the result of the user-procedure check for the current ManProcID. EnabledCommand ANDs it
    ''' into every command this class handles.
    ''' </summary>
    Private m_canCRUD As Boolean
    ''' <summary>
    ''' Shared slot that holds the most recently constructed controller. Both the constructor and
    ''' CreateInstance assign it, so the last one built replaces any earlier one.
    ''' </summary>
    Private Shared m_RegistryObjectBuildingsControllerInstance As BuildingsController = Nothing

    Public Sub New(ByVal view As UIBase.IView)
        MyBase.New(view)
        m_canCRUD = True

        m_RegistryObjectBuildingsControllerInstance = Me

        ' This overwrites the True set above, so only this expression decides the final value.
        m_canCRUD = Not Common.g_IsEnterprise OrElse UserProcedureBO.CheckUserProcedure(AccessInspector.Instance.User_Id, Me.AMAState.ManProcID)
    End Sub

    Public Shared Property RegistryObjectBuildingsControllerInstance() As BuildingsController
        Get
            Return m_RegistryObjectBuildingsControllerInstance
        End Get
        Set(ByVal value As BuildingsController)
            m_RegistryObjectBuildingsControllerInstance = value
        End Set
    End Property

    Public Shared Sub CreateInstance(ByVal view As UIBase.IView)
        m_RegistryObjectBuildingsControllerInstance = New BuildingsController(view)
    End Sub

    Public Overrides Function EnabledCommand(ByVal CommandName As String) As Boolean
        ' Every command handled here needs IsBuilderDeptor and procedure access; the Case Else
        ' branch leaves the decision to the base.
        Dim lRes As Boolean = Me.AMAState.IsBuilderDeptor AndAlso m_canCRUD
        Select Case CommandName
            Case "ShowRegistryBuildingProps", "BEnter"
                ' Opening the properties form needs exactly one row selected, because the edit
                ' reads a single current row.
                lRes = lRes AndAlso Me.AMAState.IsSingle
            Case "DeleteRegistryBuilding", "BDelete"
                ' Deleting needs at least one selected row; the delete loop then walks every
                ' selected row.
                lRes = lRes AndAlso Me.AMAState.IsHasSelection
            Case "NewRegistryBuilding", "BInsert"
                Return lRes
            Case Else
                ' This branch returns the base result directly and skips lRes, so commands such as
                ' "Refresh" do not depend on the builder flag or procedure access.
                Return MyBase.EnabledCommand(CommandName)
        End Select
        Return lRes
    End Function

    ''' <summary>
    ''' "DClick" is not listed in EnabledCommand, so the base class decides whether it is enabled,
    ''' yet it still leads to the edit here.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal CommandName As String)
        ' Running the check again here means a disabled command called directly is silently
        ' ignored.
        If Not Me.EnabledCommand(CommandName) Then Return

        ' The Finally block restores the cursor even when a command throws. The exception is shown
        ' in an error box and not rethrown.
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case CommandName

                Case "NewRegistryBuilding", "BInsert"
                    RegistryBuildingAdd()

                Case "ShowRegistryBuildingProps", "DClick", "BEnter"
                    RegistryBuildingEdit()

                Case "DeleteRegistryBuilding", "BDelete"
                    RegistryBuildingDelete()

                Case Else
                    MyBase.DoCommand(CommandName)

            End Select

        Catch ex As Exception
            Alert.ShowErrorBox(ex)

        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub


    Public Overrides ReadOnly Property ToolbarActions() As UIBase.Action()
        Get
            Return New UIBase.Action() { _
                RegistryBuildingsController.RegistryActions.NewBuilding, _
                RegistryBuildingsController.RegistryActions.PrintBuildings, _
                RegistryBuildingsController.RegistryActions.DeleteBuilding _
            }
        End Get
    End Property

    ''' <summary>
    ''' Unlike the toolbar, the popup menu offers "show properties" in place of "new".
    ''' </summary>
    Public Overrides ReadOnly Property PopupActions() As UIBase.Action()
        Get
            Return New UIBase.Action() { _
                RegistryBuildingsController.RegistryActions.ShowBuildingProps, _
                RegistryBuildingsController.RegistryActions.PrintBuildings, _
                RegistryBuildingsController.RegistryActions.DeleteBuilding _
            }
        End Get
    End Property

    Private Sub RegistryBuildingAdd()
        ' Passing Nothing gives Guid.Empty, which RegistryBuildingOpen treats as a new building
        ' when it checks permissions.
        RegistryBuildingOpen(Nothing)
    End Sub


    Private Sub RegistryBuildingEdit()
        ' The current row must be a BuildingDS.BuildingRow, otherwise the cast throws and
        ' DoCommand shows the error.
        RegistryBuildingOpen(CType(AMAState.CurrentRow, BuildingDS.BuildingRow).building_id)
    End Sub

    Private Sub RegistryBuildingOpen(Optional ByVal building_id As Guid = Nothing)
        Try
            ' In enterprise mode only creation, meaning an empty id, requires the Create
            ' permission; opening an existing building skips this check. If the check itself
            ' fails, the error is shown and nothing opens.
            If Common.g_IsEnterprise AndAlso _
                (IsNothing(building_id) Or building_id = Guid.Empty) AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable( _
                    WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        Dim lform As New BuildingPropertiesForm(AMAState.ManProcId, building_id)

        ' The list is refreshed only when the form closes with OK.
        If lform.ShowDialog(Me.AMAState.MainForm) = DialogResult.OK Then
            Me.DoCommand("Refresh")
        End If
    End Sub

    Private Sub RegistryBuildingDelete()
        Try
            ' The Delete permission is checked once for the whole selection, before the
            ' confirmation prompt.
            If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable( _
                    WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try


        If Alert.YesNo(AMAState.MainForm, "Вы уверены, что хотите удалить выбранные объекты?") Then

            Dim lit_was_deleted As Boolean = False
            Dim lit_not_deleted As Integer = 0

            ' The temporary file collects one block of text for each building that cannot be
            ' deleted; Finally deletes the file.
            Dim lpath As String = IO.Path.GetTempFileName
            Dim lsw_ras As New IO.StreamWriter(lpath)
            Try

            ' Builders' assemblies for this procedure. Each assembly's JSON may name a building
            ' under a key, and the building ids found this way go into lguidList for the lookup
            ' below.
            Dim m_assembly As AssemblyDS = BO.AssemblyBO.GetByManProcIDByType(AMAState.ManProcID, AssemblyType.Builders)
            Dim lguidList As List(Of Guid) = New List(Of Guid)

            ' Claims that have a building id are loaded once, before the loop, and reused for
            ' every selected building.
            Dim lCreditosClaimList As System.Collections.Generic.IEnumerable(Of OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow) = BO.CreditorClaimBO.GetAllByManProcId(AMAState.ManProcId, False).CreditorClaim.Where(Function(claim) (Not claim.Isbuilding_idNull))

            For Each lrow_aseembly As AssemblyDS.AssemblyRow In m_assembly.Assembly
                Dim lsproso As Dictionary(Of String, Object) = CType(New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(lrow_aseembly.json), Dictionary(Of String, Object))
                If lsproso.ContainsKey("объектСтроительства") Then
                    Dim building As Object = lsproso("объектСтроительства")
                    lguidList.Add(New Guid(building("building_id").ToString))
                End If
            Next

            For Each m_building_row As BuildingDS.BuildingRow In AMAState.SelectedRows
                Dim lownerShipers As List(Of String) = New List(Of String)

                ' A _queue value of 100 marks claims that go to the first reason line, and any
                ' other value goes to the second. For example, a building with claims at queue 100
                ' and queue 3 gets both lines.
                Dim LHas_RegCreditors As Boolean = lCreditosClaimList.Any(Function(claim) claim.building_id = m_building_row.building_id AndAlso claim._queue = 100)
                If LHas_RegCreditors Then lownerShipers.Add("-  требования в реестре жилых помещений")

                Dim LHas_RegCreditorsClaim As Boolean = lCreditosClaimList.Any(Function(claim) claim.building_id = m_building_row.building_id AndAlso Not claim._queue = 100)
                If LHas_RegCreditorsClaim Then lownerShipers.Add("-  требования в реестре требований кредиторов")


                Dim lindex_assembly As Integer = lguidList.IndexOf(m_building_row.building_id)
                Dim lassembly_has As Boolean = lindex_assembly <> -1
                If lassembly_has Then lownerShipers.Add("-  собрания участников строительства")

                ' Any one of the three links is enough to keep the building. Buildings with no
                ' links are deleted one at a time inside the loop, so those deleted before an
                ' exception stay deleted.
                If LHas_RegCreditors OrElse LHas_RegCreditorsClaim OrElse lassembly_has Then
                    lit_not_deleted += 1
                    lsw_ras.WriteLine("По объекту строительства '{0}' зарегистрированы:", m_building_row.name)
                    lsw_ras.WriteLine()
                    ' The reasons are joined by ";" plus a line break, and the text ends with a
                    ' period.
                    lsw_ras.WriteLine(String.Concat(String.Join(";" + vbNewLine, lownerShipers), "."))
                    lsw_ras.WriteLine()
                    lsw_ras.WriteLine()
                Else
                    BO.BuildingBO.Delete(m_building_row.building_id)
                    lit_was_deleted = True
                End If
            Next

            ' Closing the writer here flushes the text before the file is read back below.
            lsw_ras.Close()

            ' The list is refreshed only once, after the loop, and only if something was deleted.
            If lit_was_deleted Then DoCommand("Refresh")

            ' If one building was kept, its text appears in a warning box; if two or more were
            ' kept, the whole file opens in a log form.
            If lit_not_deleted > 0 Then
                If lit_not_deleted > 1 Then
                    Dim lyu As New _
                        FormViewLog("Удаление объектов строительства", lpath, False)
                    lyu.ShowDialog()
                Else
                    Dim sr As New System.IO.StreamReader(lpath)
                    Alert.Warning(AMAState.MainForm, sr.ReadToEnd.Trim)
                    sr.Close()
                End If
            End If
            Finally
                lsw_ras.Close()
                IO.File.Delete(lpath)
            End Try
        End If
    End Sub

End Class
End Namespace
