' Connects deposit-related callers to data access, background services and dialogs, implementing
' IDepositBridge without keeping any state of its own. Both document methods turn each procedure
' id into its first ManagerProcedure row through ManagerProcedureBO. They then pass the collected
' list, with the current time, to a new PetitionGenerator, and differ only in the flags and folder
' they pass. GenerateDocumentInPdf calls AskAndCreateDirectory first when the target folder is
' missing, so generation goes ahead only into a folder that exists. The remaining members forward
' to the shared connection, the deposit info service and alert dialogs.
Imports GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.UI.Dialogs
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace ManagerProcedureForms

    Public Class DepositBridge
        Implements IDepositBridge

        ''' <summary>
        ''' Exposes DB.g_Connection as it stands; no connection is created or opened here.
        ''' </summary>
        Public ReadOnly Property Connection As IDbConnection Implements IDepositBridge.Connection
            Get
                Return DB.g_Connection
            End Get
        End Property

        Public Function OpenInfoAboutDeposit(manProcId As Guid, owner As IWin32Window) As OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit Implements IDepositBridge.OpenInfoAboutDeposit
            ' Forwards straight to DepositInfoService.ShowDepositInfo and returns its result
            ' unchanged.
            Return Global.BackgroundTasks.DepositInfoService.ShowDepositInfo(manProcId, owner)
        End Function

        ''' <summary>
        ''' Ids with no procedure row are skipped silently, and only the first row per id is used.
        ''' Nothing is written to a chosen folder here.
        ''' </summary>
        Public Sub OpenDocumentInWORD(manProcIds As IEnumerable(Of Guid), owner As IWin32Window) Implements IDepositBridge.OpenDocumentInWORD
            ' Rows accumulate in the order of manProcIds, so a duplicate id is loaded again and
            ' its row is added twice.
            Dim procedures As New List(Of ManagerProcedureDS.ManagerProcedureRow)()
            For Each manProcId As Guid In manProcIds
                Dim procedureData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
                If procedureData.ManagerProcedure.Count > 0 Then
                    procedures.Add(procedureData.ManagerProcedure(0))
                End If
            Next
            Dim generator As New PetitionGenerator()
            ' The literal arguments True, False, False and an empty folder string are what set
            ' this call apart from the PDF call. That call passes showResult, True, singleFile and
            ' folderPath in the same positions.
            generator.GeneratePetitions(procedures, Date.Now, String.Empty, True, False, False, "")
        End Sub

        ''' <summary>
        ''' Starts at folderPath when it exists, otherwise at defaultPath. Returns String.Empty on
        ''' cancel or an empty selection.
        ''' </summary>
        Public Function OpenFolderDialog(owner As IWin32Window, folderPath As String, defaultPath As String) As String Implements IDepositBridge.OpenFolderDialog
            Dim result As String = String.Empty
            Dim dialog As New FolderBrowserDialogEx()
            dialog.ShowEditbox = True
            dialog.Title = "Выбор папки"
            ' Rooting the tree at My Computer lets the user browse every drive.
            dialog.RootFolder = Environment.SpecialFolder.MyComputer
            ' A null or empty folderPath makes Directory.Exists return False, so defaultPath is
            ' used; defaultPath itself is not checked.
            If IO.Directory.Exists(folderPath) Then
                dialog.SelectedPath = folderPath
            Else
                dialog.SelectedPath = defaultPath
            End If
            dialog.StartPosition = FormStartPosition.CenterParent
            ' The emptiness check covers an OK press with no folder chosen, which leaves the
            ' result as String.Empty.
            If dialog.ShowDialog(owner) = DialogResult.OK AndAlso Not String.IsNullOrEmpty(dialog.SelectedPath) Then
                result = dialog.SelectedPath
            End If
            Return result
        End Function

        Public Function AskAndCreateDirectory(folderPath As String, owner As IWin32Window) As Boolean Implements IDepositBridge.AskAndCreateDirectory
            ' Creation is attempted only when Alert.OkCancel returns True. Otherwise the folder is
            ' left untouched and False is returned without an error message.
            If Alert.OkCancel(owner, String.Format("Папки с названием {0} не существует. Создать и продолжить?", folderPath)) Then
                Try
                    ' CreateDirectory also makes any missing parent folders, so a nested path
                    ' under a new folder is created in one call.
                    IO.Directory.CreateDirectory(folderPath)
                Catch ex As Exception
                    Alert.Error(String.Format("Не удалось создать путь {0}", folderPath), ex, owner)
                End Try
                ' The result is decided by whether the folder exists after the attempt, so a
                ' creation error is shown and then yields False.
                Return IO.Directory.Exists(folderPath)
            Else
                Return False
            End If
        End Function

        Public Sub GenerateDocumentInPdf(manProcIds As IEnumerable(Of Guid), owner As IWin32Window, folderPath As String, showResult As Boolean, singleFile As Boolean) Implements IDepositBridge.GenerateDocumentInPdf
            Dim canGenerate As Boolean = True
            ' When the folder is missing and the user declines or creation fails, generation is
            ' skipped with no further message.
            If Not IO.Directory.Exists(folderPath) AndAlso Not AskAndCreateDirectory(folderPath, owner) Then
                canGenerate = False
            End If
            If canGenerate Then
                Dim procedures As New List(Of ManagerProcedureDS.ManagerProcedureRow)()
                For Each manProcId As Guid In manProcIds
                    ' Each id costs one lookup, and ids without a row are skipped, the same rule
                    ' as in OpenDocumentInWORD.
                    Dim procedureData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
                    If procedureData.ManagerProcedure.Count > 0 Then
                        procedures.Add(procedureData.ManagerProcedure(0))
                    End If
                Next
                Dim generator As New PetitionGenerator()
                generator.GeneratePetitions(procedures, Date.Now, String.Empty, showResult, True, singleFile, folderPath)
            End If
        End Sub

        Public Sub ShowError(message As String, ex As Exception, owner As IWin32Window) Implements IDepositBridge.ShowError
            ' Passes the arguments to Alert.Error in the same order AskAndCreateDirectory uses.
            Alert.Error(message, ex, owner)
        End Sub

    End Class
End Namespace
