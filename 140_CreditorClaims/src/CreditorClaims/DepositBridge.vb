' Connects JSON view models of procedures with deposits to the WinForms dialogs and the
' ManagerProcedure rows of a caller-supplied dataset. Each entry point takes the caller's model or
' JSON, finds rows whose manproc_id equals the model's ManProcId, and reads or rewrites the row's
' info_about_deposit JSON column. The JSON-based methods return the model re-serialized, so the
' caller can redraw its list. The PDF path checks the target folder through AskAndCreateDirectory
' before building the selected rows and handing them to PetitionGenerator.
Imports System.Windows
Imports Newtonsoft
Imports GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model
Imports OBVEVO.Data
Namespace CreditorClaims
Public Class DepositBridge
    Implements IDepositBridge

    ''' <summary>
    ''' Sum carries a serialized ProcedureDepositInfoModel, not an amount; the result is that model
    ''' as JSON, changed only when the dialog closes with OK.
    ''' </summary>
    Public Function OpenInfoAboutDeposit(Sum As String, troller As IWin32Window, selectedRow As ManagerProcedureDS) As String Implements IDepositBridge.OpenInfoAboutDeposit
        Dim model = Json.JsonConvert.DeserializeObject(Of ProcedureDepositInfoModel)(Sum)
        Dim infoAboutDeposit As New OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit()


        Dim curRow As ManagerProcedureDS.ManagerProcedureRow = selectedRow.ManagerProcedure.Where(Function(x) x.manproc_id = model.ManProcId).FirstOrDefault

        ' With an empty column the dialog opens on a new default object, and the list's IsReceived
        ' flag is not applied; it is overlaid only on stored JSON.
        If Not String.IsNullOrEmpty(curRow.info_about_deposit) Then
            infoAboutDeposit = Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit)(curRow.info_about_deposit)
            infoAboutDeposit.IsReceived = model.IsReceived
        End If

        Dim dlg = New DepositInfoForm(infoAboutDeposit, curRow.manproc_id, curRow.procedure_id, troller)
        dlg.ShowDialog(troller)

        ' On OK the row is updated in memory only; nothing here writes it to the database, unlike
        ' UpdateReceivedInList.
        If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
            model.IsReceived = dlg._depositInfo.IsReceived
            model.SumOnDeposit = dlg._depositInfo.TransferredToDeposit
            ' A received deposit is hidden: IsReceived True gives IsShow False.
            model.IsShow = Not model.IsReceived
            curRow.info_about_deposit = Json.JsonConvert.SerializeObject(dlg._depositInfo)
            Return Json.JsonConvert.SerializeObject(model)
        Else
            Return Json.JsonConvert.SerializeObject(model)
        End If

    End Function

    Public Function UpdateReceivedInList(linqList As String, dsProcedure As ManagerProcedureDS, troller As IWin32Window) As String

        ' The statistic is sent before any parsing, so it is recorded even when the user then
        ' cancels.
        CType(CObj(OBVEVO.UIBase.AMABaseController.Instance), MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.СontrollerPreparationOfBankruptcyDocuments_DKQ, Nothing)

        Dim model = Json.JsonConvert.DeserializeObject(Of ProcedureWithDeposit)(linqList)
        Dim selectedList = model.procedureList.Where(Function(x) x.IsSelected = True).ToList()

        ' The confirmation appears only when two or more rows are selected; declining returns the
        ' input JSON unchanged, so no row is touched.
        If selectedList.Count > 1 Then
            If Not OBVEVO.Common.Alert.YesNo(troller, "Вы уверены, что хотите подтвердить получение средств с депозита по всем процедурам?") Then
                Return linqList
            End If
        End If

        For Each item In model.procedureList
            If item.IsSelected = True Then
                If item.IsReceived Then

                    ' An already received entry is only deselected, with no row update or database
                    ' write.
                    item.IsSelected = False

                Else
                    item.IsReceived = True
                    item.IsSelected = False
                    ' IsReceived was just set True, so IsShow always ends up False here.
                    item.IsShow = If(item.IsReceived, False, True)


                    For Each row In dsProcedure.ManagerProcedure
                        If row.manproc_id = item.ManProcId Then
                            Dim infoAboutDeposit = Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit)(row.info_about_deposit)
                            ' A column that deserializes to Nothing gets a fresh object, so the
                            ' flag can still be stored.
                            If infoAboutDeposit Is Nothing Then
                                infoAboutDeposit = New OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit()
                            End If
                            infoAboutDeposit.IsReceived = True
                            row.info_about_deposit = Json.JsonConvert.SerializeObject(infoAboutDeposit)

                            ' Unlike OpenInfoAboutDeposit, each changed row is also persisted
                            ' through ManagerProcedureBO, one call per matching row.
                            OBVEVO.Data.BO.ManagerProcedureBO.UpdateInfoAboutDeposit(row.manproc_id, row.info_about_deposit, Nothing)
                        End If
                    Next
                End If
            End If
        Next

        Return Json.JsonConvert.SerializeObject(model)
    End Function

    Public Sub OpenDocumentInWORD(listProcedureWithDeposit As ProcedureWithDeposit, troller As IWin32Window, dsProcedure As ManagerProcedureDS) Implements IDepositBridge.OpenDocumentInWORD
        Dim selectedListRows As New List(Of ManagerProcedureDS.ManagerProcedureRow)
        For Each item In listProcedureWithDeposit.procedureList
            If item.IsSelected = True Then
                ' A selected ManProcId with no matching row adds Nothing to the list passed to the
                ' generator.
                Dim curRow = dsProcedure.ManagerProcedure.Where(Function(x) x.manproc_id = item.ManProcId).FirstOrDefault
                selectedListRows.Add(curRow)
            End If
        Next
        Dim w As New PetitionGenerator
        ' Compared with the PDF path, this call passes fixed flags and an empty path.
        w.GeneratePetitions(selectedListRows, DateTime.Now, String.Empty, True, False, False, "")
    End Sub

    Public Function OpenFolderDialog(troller As IWin32Window, cal_group_title As String, path As String) As String Implements IDepositBridge.OpenFolderDialog
        Dim folderPath As String = String.Empty
        Dim dlg As New OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx()
        dlg.ShowEditbox = True
        dlg.Title = "Выбор папки"
        dlg.RootFolder = Environment.SpecialFolder.MyComputer

        ' The cal_group_title folder is preferred as the starting point; the path argument is used
        ' only when that folder does not exist.
        If IO.Directory.Exists(cal_group_title) Then
            dlg.SelectedPath = cal_group_title
        Else
            dlg.SelectedPath = path
        End If

        dlg.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        ' Cancelling or confirming an empty selection leaves folderPath empty, which is what the
        ' caller receives.
        If dlg.ShowDialog(troller) = System.Windows.Forms.DialogResult.OK AndAlso Not String.IsNullOrEmpty(dlg.SelectedPath) Then

            folderPath = dlg.SelectedPath

        End If

        Return folderPath
    End Function

    Public Function AskAndCreateDirectory(cal_group_title As String, troller As IWin32Window) As Boolean Implements IDepositBridge.AskAndCreateDirectory
        ' The prompt shows the full requested path.
        If OBVEVO.Common.Alert.OkCancel(troller, String.Format("Папки с названием {0} не существует. Создать и продолжить?", cal_group_title)) Then
            Try
                IO.Directory.CreateDirectory(cal_group_title)
            Catch ex As Exception
                Dim errorMsg = String.Format("Не удалось создать путь {0}", cal_group_title)
                OBVEVO.Common.Alert.ErrorMessage(troller, ex)
            End Try

            ' The result reflects the folder's actual existence, so a failed creation returns
            ' False after the error is shown.
            Return IO.Directory.Exists(cal_group_title)
        Else
            Return False
        End If
    End Function

    Public Sub GenerateDocumentInPdf(listProcedureWithDeposit As ProcedureWithDeposit, troller As IWin32Window, dsProcedure As ManagerProcedureDS, path As String, ueInfoText As Boolean, cal_group_title As Boolean) Implements IDepositBridge.GenerateDocumentInPdf

        ' Despite its name, isError True means "continue"; it turns False only when the folder is
        ' missing and the user declines or creation fails.
        Dim isError As Boolean = True

        If Not IO.Directory.Exists(path) Then
            If Not AskAndCreateDirectory(path, troller) Then
                isError = False
            End If
        End If

        If Not isError Then Return

        Dim selectedListRows As New List(Of ManagerProcedureDS.ManagerProcedureRow)
        For Each item In listProcedureWithDeposit.procedureList
            If item.IsSelected = True Then
                Dim curRow = dsProcedure.ManagerProcedure.Where(Function(x) x.manproc_id = item.ManProcId).FirstOrDefault

                    selectedListRows.Add(curRow)

            End If
        Next

        Dim w As New PetitionGenerator

        ' The caller's flags and the confirmed path are passed through, with the fifth argument
        ' fixed to True.
        w.GeneratePetitions(selectedListRows, DateTime.Now, String.Empty, ueInfoText, True, cal_group_title, path)

    End Sub
End Class
End Namespace
