' Handles sorting of the team grid, the procedure-card command that opens a packet request, and
' loading and editing of the manager's appeals. Sorting goes from a header caption through
' SortGridByHeader into SetTableSort, which changes the Sort of the DataView bound to the grid,
' and CheckSortMenuItems later reads that same Sort to tick the matching popup item. The
' procedure-card handler checks access, reads the general tab from the embedded browser, may ask
' for and save a missing declaration date, and can save the form before opening one of two packet
' request dialogs. Appeals are deserialized from JSON into _appeals and edited through list
' selection or toolbar buttons.
Imports System.Web.Script.Serialization
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.FM
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces
Imports GARTARO.AutomationEFRSB.Controllers
Imports log4net
Imports GARTARO.Domain
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission.PermissionChecker

Namespace ManagerProcedureForms


    Partial Public Class ManagerProcedureForm
        Inherits Form
        Implements IManagerProcedurePropsExternal, IManagerProcedureForm



#Region " Member Definitions "

#End Region

#Region " Event Handlers "


#Region "Group / Sort in teamgrid"
        ''' <summary>
        ''' Runs before the sort popup shows so its check marks reflect the grid's current sort;
        ''' errors are only logged.
        ''' </summary>
        Private Sub OnSortPopupClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Call CheckSortMenuItems(mnuSortPopup, ctlTeamGrid)
            Catch exc As Exception
                _log.Error("Error", exc)
            End Try
        End Sub
        ''' <summary>
        ''' DataView.Sort works on column names, so the header caption is first mapped to its column
        ''' style's MappingName.
        ''' </summary>
        Private Sub SortGridByHeader(ByVal ctlTeamGrid As SingleClickDataGrid, ByVal columnname As String)
            Dim tblStyle As DataGridTableStyle = ctlTeamGrid.TableStyles(0)
            For Each tcolstyle As DataGridColumnStyle In tblStyle.GridColumnStyles
                If tcolstyle.HeaderText = columnname Then
                    SetTableSort(CType(ctlTeamGrid.DataSource, DataTable), tcolstyle.MappingName)
                    Exit Sub
                End If
            Next
            ' Reached only when no header matched; an empty caption then requests the default sort
            ' handled in SetTableSort.
            If String.IsNullOrEmpty(columnname) Then SetTableSort(CType(ctlTeamGrid.DataSource, DataTable), String.Empty)
        End Sub
        Private Sub SetTableSort(ByVal dtSource As DataTable,
            ByVal column As String,
            Optional ByVal bReverseOrder As Boolean = True)

            ' The view is taken from the form's BindingContext so the sort lands on the same view
            ' the grid displays.
            Dim dv As DataView = CType(CType(Me.BindingContext(dtSource), CurrencyManager).List, DataView)

            If String.IsNullOrEmpty(column) Then
                If String.IsNullOrEmpty(dv.Sort) Then
                    ' With no column and no existing sort, the first column is used ascending; an
                    ' existing sort is left alone.
                    dv.Sort = dtSource.Columns(0).ColumnName
                End If
            Else
                ' Repeated clicks toggle the order: "Name" becomes "[Name] DESC", and the next
                ' click sees "[Name] DESC" differ from "Name" and goes back to "Name".
                If dv.Sort = column Then
                    If bReverseOrder Then
                        dv.Sort = String.Format("[{0}] DESC", column)
                        Exit Sub
                    End If
                End If
                dv.Sort = column
            End If
        End Sub
        Private Sub CheckSortMenuItems(ByVal mnu As ContextMenu, ByVal ctlTeamGrid As DataGrid)
            Dim currentSort As String = CType(CType(Me.BindingContext(ctlTeamGrid.DataSource), CurrencyManager).List, DataView).Sort
            ' A descending sort is stored as "[Name] DESC", so the name between the brackets is
            ' taken out to compare with MappingName.
            If currentSort.StartsWith("[") Then
                currentSort = currentSort.Substring(1, currentSort.IndexOf("]"c) - 1)
            End If

            If ctlTeamGrid.TableStyles(0) Is Nothing Then Exit Sub
            Dim tblStyle As DataGridTableStyle = ctlTeamGrid.TableStyles(0)
            Dim colStyle As DataGridColumnStyle
            For Each colStyle In tblStyle.GridColumnStyles
                If colStyle.MappingName = currentSort Then
                    Dim item As MenuItem = New MenuItem
                    For Each item In mnu.MenuItems
                        ' Checks only the item whose text equals the sorted column's caption and
                        ' unchecks every other item.
                        item.Checked = item.Text = colStyle.HeaderText
                    Next
                    Exit Sub
                End If
            Next
        End Sub
#End Region


        Private Sub OnProcedureCardClick(sender As System.Object, e As System.EventArgs)
            Try
                ' In enterprise mode the user needs the create-employer right for the project
                ' group; if the check itself throws, the handler treats it as a denial.
                If g_IsEnterprise AndAlso Not IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.Warning(Me, NotEnoughEmplAccessLevel())
                Exit Sub
            End Try
            Try
                ' Exit Sub leaves the whole handler, so until all tabs are ready nothing below
                ' runs.
                If Me._isAllTabsReady = False Then Exit Sub
                ' The page script returns the general tab's content as JSON, which becomes the
                ' ManProcGeneralTab model.
                Dim result As String = CStr(wbMainInfo.InvokeScript("return window.getContentFromTab();"))
                _generalTab = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ManProcGeneralTab)(result)

                Dim caseNumber As String = _generalTab.CourtCaseNumber
                Dim beginFoundationDate As String = _generalTab.BeginFoundation.DocDate 'Дата поступления заявления в суд
                Dim declarationDate As String = _generalTab.DeclarationDate 'Дата вынесения опр. о принятии
                ' A missing declaration date is asked for; on OK it is written to the tab model,
                ' the dataset and the database, then pushed back to the browser so both agree.
                If String.IsNullOrEmpty(declarationDate) Then
                    Dim fltDate As New DeclarationDateDialog(caseNumber, beginFoundationDate, declarationDate, True)
                    If fltDate.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        Try
                            _generalTab.DeclarationDate = fltDate.txtDate.Text
                            DBCommon.SetDbValue(_managerProcedureData.ManagerProcedure(0), "declaration_date", fltDate.txtDate.Text, DBCommon.DBTypeEnum.DateTime)
                            BO.ManagerProcedureBO.Update(_managerProcedureData, Nothing)
                            wbMainInfo.InvokeVoidScript("window.setContentForTab", Newtonsoft.Json.JsonConvert.SerializeObject(_generalTab))
                        Catch ex As Exception
                            _log.ErrorFormat("Ошибка при установке даты приёма заявления о банкротстве")
                        End Try
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация'")
            End Try
            ' Validation is taken before the dialogs; a valid form is saved first when
            ' ShouldOpenMeasures is set, and an invalid one is closed after the dialog.
            Dim isValidated As Boolean = IsFormValidated()
            If isValidated AndAlso ShouldOpenMeasures Then
                Me.SaveClick(Me, Nothing)
            End If

            Dim du As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
            ' Procedures for a physical person use the union packet request unless the settings
            ' ask for the old request.
            If DBCommon.ProcedureForPhysical(_procedureId) AndAlso Not Settings.Instance.UseOldPacketRequest Then
                Dim rp As New PacketRequestBridge(_managerId, _deptorId, _manProcId, _procedureId, Me)
                Dim exp As GARTARO.PacketRequest.Forms.UnionPacketRequestExternal = GARTARO.PacketRequest.Factory.PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(DB.g_Connection, rp, Nothing, False)
                du.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.UnionPacketRequest, Nothing)
                Using frm As New GARTARO.PacketRequest.Forms.UnionPacketRequestForm(exp, OBVEVO.WebForms.Helpers.PathHelper.FormsPath, OBVEVO.Domain.PacketRequest.PacketRequestKind.KO)
                    ' The bridge is given the dialog as its owner window before the dialog is
                    ' shown.
                    rp.SetOwnerWindow(frm)
                    frm.ShowDialog(Me)
                End Using
            Else
                du.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PacketRequest, Nothing)
                If HasExtendedStatistics Then
                    du.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.LetterOfGuaranteesBankruptcyFoundation, Nothing)
                End If

                Dim frm As New PacketRequestForm(_manProcId, _managerId, _deptorId, _procedureId, PartyKind.Debtor, Nothing)
                ' Only OK marks the procedure as changed and closes this form.
                If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    LastAction = ProcedureChange.PacketRequest 'ставим отметку, что изменения были
                    Me.Close()
                End If
            End If
            If Not isValidated Then Me.Close()
        End Sub
#End Region

#Region " Methods "
        Private Sub LoadAppealsJson(miserialized As String)
            ' Null or empty input leaves _appeals and the list unchanged.
            If miserialized Is Nothing Or String.IsNullOrEmpty(miserialized) Then
                Exit Sub
            End If
            Try
                Dim js As New JavaScriptSerializer()
                _appeals = js.Deserialize(Of List(Of AppealItem))(miserialized)
                RefreshAppealsList()
            Catch ex As Exception
                ' Any parse or refresh error is rethrown as a BOException that keeps the original
                ' as inner exception.
                Throw New BOException("Ошибка при получении жалоб АУ", ex)
            End Try
        End Sub
        Private Sub OnAppealsSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' SelectedIndex is -1 when nothing is selected, so editing starts only for a real row.
            If lstAppeals.SelectedIndex <> -1 Then
                EditAppealAt(lstAppeals.SelectedIndex)
            End If
        End Sub
#End Region

#Region "toolbar in teamgrid"
        Private Sub OnAppealsToolbarClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
            ' Each toolbar button's Tag holds the command name handed to ExecuteAppealCommand.
            ExecuteAppealCommand(CStr(e.Button.Tag))
        End Sub
#End Region

    End Class
End Namespace
