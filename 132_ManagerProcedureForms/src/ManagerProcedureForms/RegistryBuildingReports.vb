' Produces reports on claims for transfer of residential premises in Word format.
' ExportRegistryBuilding asks the user for parameters and then either routes to the fund extract
' or generates the registry or an extract for one creditor. It writes the document into the file
' manager or into the temp folder. ExportFundExtract builds the fund-form extract by converting an
' HTML template to a Word document through a progress helper.
Imports GARTARO.Data.CS.BuildingDeveloper.Document
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO

Namespace ManagerProcedureForms
Public Class RegistryBuildingReports

    Private Shared ReadOnly Logger As ILog = LogManager.GetLogger("RegistryBuildingMethods")

    Public Shared Sub ExportFundExtract(ByVal creditorId As Guid, ByVal procedureId As Guid, ByVal saveInFm As Boolean, Optional owner As IWin32Window = Nothing)

        Dim controller As New ExtractFundController(creditorId, procedureId, saveInFm, ".doc")

        ' The user is only informed; generation still continues, and the monetary-claim data must
        ' be entered by hand.
        If controller.HasNotRecognizedMonetaryClaims Then
            Alert.Info(owner, "Данные о денежных требованиях не заполнены, укажите их вручную.")
        End If

        ' The HTML template is converted to Word by the first callback, and the second callback
        ' opens the resulting file. saveInFm is passed through so the helper decides where the
        ' document is stored.
        HtmlToDocProgress.GenerateDoc(
            controller,
            HtmlDocPathHelper.ExtractFundBuilding,
            Function(source) ComBO.HtmlToWord(source, True, False),
            ".doc",
            "Выписка из РТК по форме Фонда развития территорий",
            0,
            saveInFm,
            True,
            Function(source) ComBO.OpenWordDocument(source, False, False, False, False, False, "")
            )

    End Sub


    Public Shared Sub ExportRegistryBuilding(ByVal procedureId As Guid, ByVal ownerId As Guid, ByVal parentId As Guid, ByVal folderId As Guid, Optional owner As IWin32Window = Nothing)

        Dim dialog As New RegistryBuildingsParamsDialog(procedureId)

        If dialog.ShowDialog(owner) <> DialogResult.OK Then
            Return
        End If
        ' The fund option skips the registry builder entirely; in the LITE edition it stops with a
        ' warning and produces nothing.
        If dialog.cbIsFund.Checked Then
            If Common.g_IsLite Then
                Alert.Warning(owner, "Печать Выписки из РТК для Фонда Развития Территорий для редакции LITE не доступна")
                Return
            End If
            ExportFundExtract(dialog.CreditorID, procedureId, dialog.SaveInFM, owner)
            Return
        End If

        Dim builder As New RegistryBuildingsContext(procedureId, dialog.RegistryDate, dialog.IsOldHolder, dialog.OldHolderName, dialog.CreditorID)

        If dialog.SaveInFM Then
            ' An extract for a creditor gets a name built from the creditor name; otherwise a
            ' fixed registry name is used.
            Dim fileName As String =
                    IIf(builder.IsExtract,
                        Documents.GetBuildingRegistryExtractFileName(builder.CreditorName, True),
                        "Реестр требований о передаче жилых помещений.doc")
            ' ".doc" is stripped because the extension is passed separately to SelectFileName; the
            ' random suffix keeps repeated exports from colliding on the same name.
            fileName = Util.NormalizeFileName(fileName).Replace(".doc", "")
            Dim filePath As String = Nothing
            ' Generation happens only when the user confirms a location in the file manager;
            ' otherwise nothing is written.
            If OBVEVO.FM.CommonFM.SelectFileName(ownerId, parentId, folderId, Guid.Empty, fileName & "_" & IO.Path.GetRandomFileName(), filePath, String.Empty, "doc") Then
                Try
                    Documents.TheInstance.GenerateRegistryBuilding(builder, filePath)
                Catch ex As ApplicationException
                    Logger.Error(ex)
                    Alert.Warning(Nothing, ex.Message)
                End Try
            End If
        Else
            Dim fileName As String =
                    IIf(builder.IsExtract,
                        Documents.GetBuildingRegistryExtractFileName(builder.CreditorName, False),
                        "Реестр требований о передаче жилых помещений")
            fileName = Util.NormalizeFileName(fileName)
            ' The file goes to the temp folder under the normalized name plus a random suffix, and
            ' ".doc" is appended here.
            Dim filePath As String = IO.Path.Combine(Settings.Instance.TempFolder, fileName & "_" & IO.Path.GetRandomFileName() & ".doc")
            Try
                Documents.TheInstance.GenerateRegistryBuilding(builder, filePath)

            Catch ex As ApplicationException
                Logger.Error(ex)
                Alert.Warning(Nothing, ex.Message)
            End Try
        End If

    End Sub

End Class

End Namespace
